Namespace EnumGalleries

    Public Enum GroupReleasesEnum
        ByDate
    End Enum

    Public Module GroupReleasesModule
        ''' <summary>
        ''' May two releases go into one group? ByDate: when their dates fall on the same day. The
        ''' other arguments (the two IDs and the quantities) are not compared by this rule.
        ''' </summary>
        Public Function GroupReleases(ByVal rule As GroupReleasesEnum, ByVal id1 As Integer, ByVal id2 As Integer, ByVal date1 As Date, ByVal date2 As Date,
                                      ByVal ParamArray quantities() As Double) As Boolean
            Select Case rule
                Case GroupReleasesEnum.ByDate
                    Return date1.Date = date2.Date
            End Select
            Return False
        End Function
    End Module

End Namespace
