' Builds a month-end packing summary for month mn of year yr and returns it as a one-table
' DataSet, also handing the grouped data back through sglots. It first stops on a closed period
' and otherwise runs DeleteMEPackingCounting for the month. It then loads the month's
' manufacturing lots and the month's inventory rows and attaches each lot's inventory rows as its
' materials. Lots are merged by EntityKey, with quantities summed and account keys looked up once
' per new product or material. The groups are then flattened into rows, one per EntityID. Option
' Compare Text makes string = and <> in this file ignore case.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.Collections.Specialized
Imports RKbaseCommon


Partial Public Class AlrenorCommon
    Inherits TelrariaCommon

#Region "Quarivan's shared function"
    Shared Function MondEndPacking(yr As Integer, mn As Integer, deleteScrap As Boolean, ByRef sglots As List(Of GroupedMfgData),
                                   ByRef ErrLog As String) As DataSet
        Dim strCmd As String
        Dim distinctlots As DataTable
        Dim lots As New List(Of MfgLotData)
        Dim groupedData As New OrderedDictionary
        Dim MData As MfgLotData
        Dim matl As MatlData
        Dim mdinver As DataTable
        Dim drCollection As List(Of DataRow)
        Dim dr1 As DataRow
        Dim dr2 As DataRow
        Dim DataInvSet As New DataSet
        Dim StartDate As DateTime
        Dim EndDate As DateTime
        Dim groupedLots As New Dictionary(Of String, List(Of DataRow))
        Dim accMonth As Integer = 1
        Dim mfgdata1 As GroupedMfgData

        ' sglots is replaced before the closed-period check, so the caller gets an empty list even
        ' when Nothing is returned.
        sglots = New List(Of GroupedMfgData)

        ' The period runs from the first to the last day of the month, so EndDate is day 29 for
        ' February of a leap year.
        StartDate = New DateTime(yr, mn, 1)
        EndDate = New DateTime(yr, mn, DateTime.DaysInMonth(yr, mn))

        ' This shared flag is set before any GroupedMfgData is constructed below.
        GroupedMfgData.IsNewProcedure = True

        ' The early return comes before DeleteMEPackingCounting, so that call never runs for a
        ' closed period.
        If IsYPClosed(StartDate) Then Return Nothing
        DeleteMEPackingCounting(yr, mn)

        ' IsCoop is the max of the flag cast to int, so it is 1 if any operation of the lot is
        ' coop. The left join plus "ca.Value is not null" keeps only lots whose finished component
        ' has an LC_CLIENT value. Lots with rows in MfgLotAddComp are dropped.
        strCmd =
            "select distinct l.*,exact.fMfgLotActQtyForPeriod(l.MfgLotID,@PARAM0,@PARAM1) as ActQty,
            exact.fGetMfgLotCoopCostPeriod(l.MfgLotID,@PARAM0,@PARAM1) as CoopCost,
            exact.fGetMfgLotLabourCostPeriod(l.MfgLotID,@PARAM0,@PARAM1) as LabourCost,
            (select max(cast (d.IsCoop as int)) from OperationDetail o,OperationDef d where d.OperationID=o.OperationID 
            and o.MfgLotID=l.MfgLotID) as IsCoop
            from exact.fGetMfgLotsForPeriod(@PARAM0,@PARAM1) l 
            left join ComponentAttr ca on l.ComponentFinish=ca.ComponentID and ca.AttrID='LC_CLIENT'" &
            "where not exists (select * from MfgLotAddComp ma where ma.MfgLotID=l.MfgLotID) and ca.Value is not null"

        ' The two trailing arguments bind to @PARAM0 and @PARAM1 in order, here StartDate and
        ' EndDate.
        distinctlots = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strCmd, False, StartDate, EndDate)

        strCmd = "select MfglotID,EntityID,EntityType,UnitCode,SumQty from exact.fGetMonthInventory3(@PARAM0,@PARAM1)"
        ' Unlike the lot query, this one is passed month first and year second.
        mdinver = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strCmd, False, mn, yr)
        Dim ii As Integer

        For Each dr1 In mdinver.Rows
            ii += 1
            ShowProgress($"Зареждане ...", mdinver.Rows.Count, ii)
            ' Rows with no EntityID or with lot ID 0 are neither grouped nor checked for a missing
            ' SumQty.
            If CommonRes.GetStr(dr1("EntityID")) = String.Empty Or CommonRes.GetLong(dr1("MfgLotID")) = 0 Then
                Continue For
            End If
            ' Inventory rows are bucketed by lot ID as a string, so the lot loop below can find
            ' them with CStr of its own MfgLotID.
            If Not groupedLots.ContainsKey(CStr(dr1("MfgLotID"))) Then
                drCollection = New List(Of DataRow)
                drCollection.Add(dr1)
                groupedLots.Add(CStr(dr1("MfgLotID")), drCollection)
            Else
                groupedLots(CStr(dr1("MfgLotID"))).Add(dr1)
            End If

            ' The row has already been grouped, so it stays among the lot's materials after the
            ' warning.
            If IsDBNull(dr1("SumQty")) Then
                MsgBox("Не е зададена разходна норма за продукт " & CommonRes.GetStr(dr1("EntityID")) & ", пр. партида #" & dr1("MfgLotID"), MsgBoxStyle.Exclamation, "DraroVo")
            End If
        Next

        ii = 0

        For Each dr2 In distinctlots.Rows
            ii += 1


            ShowProgress($"Обработка I...", distinctlots.Rows.Count, ii)
            ' Lots with zero or negative actual quantity for the period are left out entirely.
            If CommonRes.GetDbl(dr2("ActQty")) <= 0 Then
                Continue For
            End If
            MData = New MfgLotData
            MData.MfgLotID = CLng(dr2("MfgLotID"))
            MData.EntityID = CStr(dr2("ComponentFinish"))
            MData.EntityType = "Comp"
            ' CInt rounds halves to the nearest even number, so an ActQty of 2.5 becomes 2 and 3.5
            ' becomes 4.
            MData.Qty = CInt(CommonRes.GetDbl(dr2("ActQty")))
            MData.IsCoop = CommonRes.GetBool(dr2("IsCoop"))

            ' A lot with no inventory rows is still added, with an empty material list.
            If groupedLots.ContainsKey(CStr(dr2("MfgLotID"))) Then
                drCollection = groupedLots(CStr(dr2("MfgLotID")))

                For Each dr1 In drCollection
                    matl = New MatlData
                    matl.EntityID = CStr(dr1("EntityID"))
                    matl.EntityType = CStr(dr1("EntityType"))
                    matl.Qty = CommonRes.GetDbl(dr1("SumQty"))
                    matl.UnitCode = CStr(dr1("UnitCode"))
                    MData.MData.Add(matl)
                Next
            End If
            lots.Add(MData)
        Next

        ii = 0
        ' Lots that share an EntityKey merge into one GroupedMfgData. For example, lots of 10 and
        ' 5 that use material M at 2.0 and 1.5 give Qty 15 and M 3.5. The OrderedDictionary keeps
        ' groups in the order their first lot appeared.
        For Each MData In lots
            ii += 1
            ShowProgress($"Обработка II...", lots.Count, ii)
            If groupedData.Contains(MData.EntityKey) Then
                mfgdata1 = DirectCast(groupedData(MData.EntityKey), GroupedMfgData)
                mfgdata1.Qty += MData.Qty
                For Each matl In MData.MData
                    ' Materials inside a group are matched by EntityID alone.
                    If mfgdata1.MData.ContainsKey(matl.EntityID) Then
                        mfgdata1.MData(matl.EntityID).Qty += matl.Qty
                    Else
                        ' Account keys are looked up only when a material first enters the group,
                        ' not again on later lots.
                        mfgdata1.MData.Add(matl.EntityID, New GroupedMfgData(matl))
                        mfgdata1.MData(matl.EntityID).MatlAccKey = GetEntityMaterialKey(matl.EntityType, matl.EntityID, 1)
                        mfgdata1.MData(matl.EntityID).ExpMatlAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "ExpMatl")
                        mfgdata1.MData(matl.EntityID).ExpMainAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "ExpMain")
                        mfgdata1.MData(matl.EntityID).ExpSalaryAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "ExpSalary")
                        mfgdata1.MData(matl.EntityID).ExpCoopAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "ExpCoop")
                        mfgdata1.MData(matl.EntityID).ProdAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "Production")
                        mfgdata1.MData(matl.EntityID).CoopDirectAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "ExpCoopDirect")
                        mfgdata1.MData(matl.EntityID).ExpSalesAccKey = CommonDAL.GetEntityAccKey(matl.EntityType, matl.EntityID, "ExpSales")
                    End If

                Next
            Else
                ' The loop below reads mfgdata1.MData already filled, so the constructor brings
                ' this lot's materials in with it.
                mfgdata1 = New GroupedMfgData(MData)
                mfgdata1.MatlAccKey = GetEntityMaterialKey(MData.EntityType, MData.EntityID, 1)
                mfgdata1.ExpMatlAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "ExpMatl")
                mfgdata1.ExpMainAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "ExpMain")
                mfgdata1.ExpSalaryAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "ExpSalary")
                mfgdata1.ExpCoopAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "ExpCoop")
                mfgdata1.ProdAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "Production")
                mfgdata1.CoopDirectAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "ExpCoopDirect")
                mfgdata1.ExpSalesAccKey = CommonDAL.GetEntityAccKey(MData.EntityType, MData.EntityID, "ExpSales")

                ' Setting properties through the indexer does not add or remove entries, so
                ' changing them while enumerating Values is allowed.
                For Each gr As GroupedMfgData In mfgdata1.MData.Values
                    mfgdata1.MData(gr.EntityID).MatlAccKey = GetEntityMaterialKey(gr.EntityType, gr.EntityID, 1)
                    mfgdata1.MData(gr.EntityID).ExpMatlAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "ExpMatl")
                    mfgdata1.MData(gr.EntityID).ExpMainAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "ExpMain")
                    mfgdata1.MData(gr.EntityID).ExpSalaryAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "ExpSalary")
                    mfgdata1.MData(gr.EntityID).ExpCoopAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "ExpCoop")
                    mfgdata1.MData(gr.EntityID).ProdAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "Production")
                    mfgdata1.MData(gr.EntityID).CoopDirectAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "ExpCoopDirect")
                    mfgdata1.MData(gr.EntityID).ExpSalesAccKey = CommonDAL.GetEntityAccKey(gr.EntityType, gr.EntityID, "ExpSales")
                Next
                groupedData.Add(MData.EntityKey, mfgdata1)
            End If
        Next


        ' sglots takes the groups in the same order as groupedData.
        For Each gr1 As GroupedMfgData In groupedData.Values
            sglots.Add(gr1)
        Next

        Dim dtRes As New DataTable
        dtRes.Columns.Add("No", GetType(Integer))
        dtRes.Columns.Add("EntityID", GetType(String))
        dtRes.Columns.Add("EntityType", GetType(String))
        dtRes.Columns.Add("Description", GetType(String))
        dtRes.Columns.Add("QtyIn", GetType(Double))
        dtRes.Columns.Add("QtyOut", GetType(Double))
        dtRes.Columns.Add("Cost", GetType(Double))
        dtRes.Columns.Add("MatlAccKey", GetType(String))
        dtRes.Columns.Add("MatlAccKeyDesc", GetType(String))
        dtRes.Columns.Add("ExpMatlAccKey", GetType(String))
        dtRes.Columns.Add("ExpMatlAccKeyDesc", GetType(String))
        dtRes.Columns.Add("ExpSalesAccKey", GetType(String))
        dtRes.Columns.Add("ExpSalesAccKeyDesc", GetType(String))
        dtRes.Columns.Add("ParentEntityID", GetType(String))
        dtRes.Columns.Add("IsPack", GetType(Boolean))

        ' groupedLots is reused here, now keyed by EntityID and holding the one result row for
        ' that entity. If an entity appears both as a product and as a material, it gets a single
        ' row that carries both QtyIn and QtyOut.
        groupedLots.Clear()
        Dim No As Integer

        ii = 0
        For Each gr As GroupedMfgData In sglots
            ii += 1
            ShowProgress($"Обработка III ...", sglots.Count, ii)

            If Not groupedLots.ContainsKey(gr.EntityID) Then
                dr2 = dtRes.NewRow
                No += 1
                dr2("No") = No
                dr2("EntityID") = gr.EntityID
                dr2("EntityType") = gr.EntityType
                dr2("Description") = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", gr.EntityType, gr.EntityID))
                dr2("MatlAccKey") = gr.MatlAccKey
                ' accMonth stays 1, so every account description is read for the first month of
                ' yr, whatever mn is.
                dr2("MatlAccKeyDesc") = GetAccDescription(gr.MatlAccKey, yr, accMonth)
                dr2("ExpMatlAccKey") = gr.ExpMatlAccKey
                dr2("ExpMatlAccKeyDesc") = GetAccDescription(gr.ExpMatlAccKey, yr, accMonth)
                dr2("ExpSalesAccKey") = gr.ExpSalesAccKey
                dr2("ExpSalesAccKeyDesc") = GetAccDescription(gr.ExpSalesAccKey, yr, accMonth)
                dr2("QtyIn") = gr.Qty


                ' A product row names itself as its parent. A material row names the product that
                ' added it.
                dr2("ParentEntityID") = gr.EntityID
                dtRes.Rows.Add(dr2)
                drCollection = New List(Of DataRow)
                drCollection.Add(dr2)
                groupedLots.Add(gr.EntityID, drCollection)
            Else
                ' A later group with the same EntityID only adds its quantity. For example, groups
                ' of 15 and 4 leave QtyIn 19 on the first row, which keeps its original No.
                dr2 = groupedLots(gr.EntityID)(0)
                dr2("QtyIn") = CommonRes.GetDbl(dr2("QtyIn")) + gr.Qty
            End If
            ' Materials are flattened into the same table right after their product, so row
            ' numbers follow first appearance across products and materials.
            For Each gr1 As GroupedMfgData In gr.MData.Values
                If Not groupedLots.ContainsKey(gr1.EntityID) Then
                    dr2 = dtRes.NewRow
                    No += 1
                    dr2("No") = No
                    dr2("EntityID") = gr1.EntityID
                    dr2("EntityType") = gr1.EntityType
                    dr2("Description") = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.GetEntityDescription(@PARAM0,@PARAM1)", gr1.EntityType, gr1.EntityID))
                    dr2("MatlAccKey") = gr1.MatlAccKey
                    dr2("MatlAccKeyDesc") = GetAccDescription(gr1.MatlAccKey, yr, accMonth)
                    dr2("ExpMatlAccKey") = gr1.ExpMatlAccKey
                    dr2("ExpMatlAccKeyDesc") = GetAccDescription(gr1.ExpMatlAccKey, yr, accMonth)
                    dr2("ExpSalesAccKey") = gr1.ExpSalesAccKey
                    dr2("ExpSalesAccKeyDesc") = GetAccDescription(gr1.ExpSalesAccKey, yr, accMonth)
                    dr2("QtyOut") = gr1.Qty
                    dr2("ParentEntityID") = gr.EntityID
                    dtRes.Rows.Add(dr2)

                    drCollection = New List(Of DataRow)
                    drCollection.Add(dr2)
                    groupedLots.Add(gr1.EntityID, drCollection)
                Else
                    ' A material used by several products gets summed QtyOut. Its ParentEntityID
                    ' is overwritten each time, so it ends up naming the last product processed
                    ' that used it.
                    dr2 = groupedLots(gr1.EntityID)(0)
                    dr2("QtyOut") = CommonRes.GetDbl(dr2("QtyOut")) + gr1.Qty
                    dr2("ParentEntityID") = gr.EntityID
                End If
            Next

        Next
        ' The DataSet holds a copy of dtRes as its only table.
        DataInvSet.Tables.Add(dtRes.Copy)
        Return DataInvSet
    End Function

#End Region

End Class
