' Stand-in for the ERP's progress window (RKbaseControlLib.frmProgressForm): a message and a progress bar.
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class frmProgressForm
        Inherits Form

        Private ReadOnly mLabel As New Label With {.Dock = DockStyle.Top, .Height = 40}
        Private ReadOnly mBar As New ProgressBar With {.Dock = DockStyle.Top}
        Private ReadOnly mCancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}

        ''' <summary>Set when the user presses Cancel.</summary>
        Public Property Cancelled As Boolean

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Drawing.Size(360, 100)
            Controls.Add(mCancel)
            Controls.Add(mBar)
            Controls.Add(mLabel)
            AddHandler mCancel.Click, Sub() Cancelled = True
        End Sub

        Public Property Message As String
            Get
                Return mLabel.Text
            End Get
            Set(value As String)
                mLabel.Text = value
                Application.DoEvents()
            End Set
        End Property

        Public Property Maximum As Integer
            Get
                Return mBar.Maximum
            End Get
            Set(value As Integer)
                mBar.Maximum = Math.Max(value, 0)
            End Set
        End Property

        Public Property Value As Integer
            Get
                Return mBar.Value
            End Get
            Set(value As Integer)
                mBar.Value = Math.Max(mBar.Minimum, Math.Min(value, mBar.Maximum))
                Application.DoEvents()
            End Set
        End Property

        Public Property CancelButtonVisible As Boolean
            Get
                Return mCancel.Visible
            End Get
            Set(value As Boolean)
                mCancel.Visible = value
            End Set
        End Property

    End Class

End Namespace
