' Stand-in for the enumerations of the ERP's control library (RKbaseControlLib): look-up modes, hot-link
' kinds and the several caption placements the designers assign (every control types TitlePlacement as
' Integer, so any of them fits).
Namespace RKbaseControlLib

    ''' <summary>How a look-up takes and shows its values. The stand-in look-ups fill the same way in every mode.</summary>
    Public Enum LookupModes
        uselistdatatable = 0
        sqllist = 1
        sqlquery = 2
        IDsIDs = 3
        IDsNames = 4
        NamesIDs = 5
        Validation = 6
        ValueList = 7
        BindingID = 8
        Caption = 9
    End Enum

    Public Enum HotLinkTypeEnum
        None = 0
        ToolTip = 1
        Dialog = 2
    End Enum

    Public Enum TitlePlacementEnum
        placLeft = 0
        placTop = 1
    End Enum

    Public Enum TitlePlacements
        Left = 0
        Top = 1
    End Enum

    Public Enum TitlePlaceTypes
        ptpLeft = 0
        ptpTop = 1
        ptpNone = 2
    End Enum

    Public Enum LabelAreaStyle
        Left = 0
        Top = 1
    End Enum

End Namespace
