' Stand-in for the ERP's tab control (RKbaseControlLib.RKbaseTabControl): a plain WinForms TabControl.
Imports System.Windows.Forms

Namespace RKbaseControlLib

    Public Class RKbaseTabControl
        Inherits TabControl
    End Class

End Namespace
