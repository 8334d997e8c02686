' Stand-in for the ERP's shared "please wait" window (RKbaseControlLib.frmStaticProgressForm): a message
' shown while a long job runs on the same thread, and closed after it.
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class frmStaticProgressForm
        Inherits Form

        Public Enum ProgressImage
            Image1
            Image10
        End Enum

        Private Shared mForm As frmStaticProgressForm
        Private ReadOnly mLabel As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter}

        Public Shared Property Message As String = ""
        ''' <summary>The animation the ERP shows; the window here shows only the message.</summary>
        Public Shared Property Animation As ProgressImage

        Private Sub New()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Drawing.Size(320, 80)
            Controls.Add(mLabel)
        End Sub

        Public Shared Sub ShowProgress()
            If mForm Is Nothing OrElse mForm.IsDisposed Then mForm = New frmStaticProgressForm()
            mForm.mLabel.Text = Message
            mForm.Show()
            Application.DoEvents()
        End Sub

        Public Shared Sub CloseProgress()
            If mForm IsNot Nothing AndAlso Not mForm.IsDisposed Then mForm.Close()
            mForm = Nothing
        End Sub

    End Class

End Namespace
