Imports RKWinApp.RKStandardDialogEs


Partial Public Class frmFolderProperties
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form

    Private mInstrument As New DataTable
    Private mMesurment As New DataTable
    Private mMaterial As New DataTable
    Private mComponent As New DataTable

    Public Sub New()
        InitializeComponent()
    End Sub

    'Dialog esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Skipped during finalization, and components stays Nothing when the designer added no
        ' components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in both cases so the base form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub
End Class
