Option Compare Text

''' <summary>
''' Clients of this library that the host's client list (RKbaseCommon.CommonRes.RKBaseClients) does
''' not name. The code compares them with CommonRes.CurrentClient.Client, so each value is the
''' number the host's setting Client must hold for that client (the host reads a name of its own
''' list or a number). The values lie above the host's list, so no host client is taken for them.
''' </summary>
Public Enum Clients
    ''' <summary>Ixtetro: copies its supplier payments into the consolidation company.</summary>
    Ixtetro = 2097152
End Enum

''' <summary>
''' The full client list of this library, for clients the host's list does not name (see
''' <see cref="Clients"/>).
''' </summary>
Public Enum AllClientsEnum
    ''' <summary>JALTETIA: a cash order without a client account is an error, and its KAO payments are mirrored into the consolidation company.</summary>
    JALTETIA = 4194304
End Enum
