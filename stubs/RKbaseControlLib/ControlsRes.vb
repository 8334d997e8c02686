' Stand-in for the ERP's control-library resources module (RKbaseControlLib.ControlsRes). The project only
' imports it; it names the library's own messages.
Namespace RKbaseControlLib

    Public Module ControlsRes
        Public Const MandatoryEntryMsg As String = "A value is required."
    End Module

End Namespace
