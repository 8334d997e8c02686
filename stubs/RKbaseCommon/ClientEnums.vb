' Stand-in for the ERP's other client enumerations (RKbaseCommon.Clients, RKbaseCommon.AllClientsEnum), compared
' with CommonRes.CurrentClient.Client: their values are the client's value there (the setting Client gives it,
' by number until RKBaseClients names it).
Namespace RKbaseCommon

    Public Enum Clients
        None = 0
        Ixtetro = 4194304
    End Enum

    Public Enum AllClientsEnum
        None = 0
        JALTETIA = 8388608
    End Enum

End Namespace
