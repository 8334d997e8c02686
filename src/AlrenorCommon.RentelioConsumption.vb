Option Compare Text

Imports RKbaseCommon

Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

    ''' <summary>
    ''' Daily material consumption for the company "rentelio" (CommonDAL's production posting calls
    ''' it for that company, and CalcMaterialConsumForDay for "alrenor"): the quantities received on
    ''' the day are spread over the day's production per department and per source container, as
    ''' CalcMaterialConsumForDayCid does.
    ''' </summary>
    Public Shared Sub CalcMaterialConsumForDayRentelio(ByVal day As Date)
        CalcMaterialConsumForDayCid(day)
    End Sub

End Class
