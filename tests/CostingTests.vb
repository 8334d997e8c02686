Imports CustCommon

<Collection("db")>
Public Class CostingTests
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
    End Sub

    <Fact>
    Public Sub GroupedMfgDataSumsTheAccountedMaterialsOfALotAndGroupsLikeLots()
        Dim lot As New MfgLotData With {.EntityID = "prod", .EntityType = "Comp", .Qty = 4, .IsCoop = True, .NetWeight = 500, .CoopCost = 3}
        lot.MData.Add(New MatlData With {.EntityID = "M1", .MatlAccKey = "302", .AccCost = 10.004, .Qty = 2})
        lot.MData.Add(New MatlData With {.EntityID = "M2", .MatlAccKey = "302", .AccCost = 5.5})
        lot.MData.Add(New MatlData With {.EntityID = "M3", .AccCost = 100})
        Dim gd As New GroupedMfgData(lot)
        Assert.Equal("PROD-M1-M2-M3 C", gd.EntityKey)
        ' materials without an account don't count; each is rounded to cents
        Assert.Equal(15.5, gd.MaterialCost, 6)
        Assert.Equal(2.0, gd.TotalWeight, 6)
        ' the month-end sum: a copy adds the materials of the lots it groups
        Dim sum As New GroupedMfgData(gd)
        sum.MData("M1").MaterialCost += 2
        sum.MData("M1").CoopCost = 1
        Assert.Equal(18.5, sum.MaterialCost, 6)
        Assert.True(sum.IsSameAs(gd))
        lot.MData.RemoveAt(2)
        Assert.False(New GroupedMfgData(lot).IsSameAs(gd))
        ' the new procedure adds the distributed costs of each material
        GroupedMfgData.IsNewProcedure = True
        Try
            sum.MData("M2").LabourCosts("S1") = 0.5
            Assert.Equal(17.5, sum.MaterialCost, 6)
            Assert.Equal(18.0, sum.MData("M2").MaterialCostFull + sum.MData("M1").MaterialCostFull, 6)
        Finally
            GroupedMfgData.IsNewProcedure = False
        End Try
    End Sub
End Class
