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


    ''' <summary>How many set-ups a route is planned with (stored as the ID of the strategy).</summary>
    Public Enum SetupCountStrategyEnum
        Normal = 0
        Optimistic = 1
        Risky = 2
        Zero = 3
    End Enum

    ''' <summary>What a warning asks of its receiver: to open the record, to read a message, to run a program.</summary>
    Public Enum WarningType
        View = 0
        Message = 1
        Program = 2
    End Enum

    ''' <summary>The state of an operation of a lot (GetOperationDetailStatus); None when no rule applies.</summary>
    Public Enum OperationStatus
        None = 0
        Waiting
        Active
        Running
        SetupRejected
        SetupApp
        SetupStarted
        SetupQC
        Ready
        Closed
    End Enum

    ''' <summary>The quality control an entity's stock gets (exact.GetEntityOTKControl): none, or waiting for approval.</summary>
    Public Enum OTKStatus
        None = 0
        WAIT = 1
    End Enum

End Class

''' <summary>Component.Type codes of the component tree (GetAllFolders reads folders as Type=6).</summary>
Public Enum ComponentTypeENUM
    GROUP = CommonDAL.NodeType.Group
    FOLDER = CommonDAL.NodeType.GroupClassFolder
End Enum

''' <summary>Bits of the position of an operation in its route (exact.fGetOperRoutePosition).</summary>
<Flags>
Public Enum MFGOPERpos
    POS_START = 1
    POS_FIN2ND = 2
    POS_LAST = 4
    POS_FINSEC_LASTTOFIN2ND = 8
End Enum
