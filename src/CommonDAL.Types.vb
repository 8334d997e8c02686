Partial Public Class CommonDAL

    ''' <summary>
    ''' Kinds of tree node, stored as Component.Type and ComponentFolder.Type. The six folder kinds are
    ''' the negative codes that GetAllChildFolders orders; GroupClassFolder is the component folder
    ''' (Type=6) and Group the component group of ComponentTypeENUM.
    ''' </summary>
    Public Enum NodeType
        FolderMaesurementInstruments = -6
        FolderInstruments = -5
        FolderServices = -4
        FolderMaterial = -3
        FolderDef = -2
        FolderProd = -1
        Detail = 1
        Node = 2
        Group = 3
        Pack = 4
        GroupClassRoot = 5
        GroupClassFolder = 6
        NodeDef = 7
        DetailDef = 8
        PriceGroup = 9
        Material = 10
        Service = 11
        Instrument = 12
        MeasurementInstrument = 13
    End Enum

End Class
