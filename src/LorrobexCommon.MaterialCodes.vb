' Posts and reverses quantity allocations against purchase-order requests, supplier invoices and
' warehouse lots. It also builds material codes and readable descriptions from dimensions and
' options, and sends raw-material issues to a FoxPro inventory. Each allocation is written as a
' TRANSACT row keyed by transaction type and master ID. UndoTrans reads those rows back, subtracts
' the same amounts and deletes them, so reposting a document first cancels its earlier effect.
' Instance members share mConn, mTrans, mdaTrans and mtbTrans, while Shared members work through
' GlobalMSSqlHelper and its connection and transaction. Option Compare Text makes the = and <>
' string tests here case-insensitive, so "tube" matches "Tube".
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon.CommonRes
Imports RKbaseCommon.ErrHandler
Imports RKbaseCommon.ExternalFunc
Imports RKbaseCommon.MessageHandler
Imports RKbaseCommon.MSSqlHelper

Partial Public Class LorrobexCommon

    ''' <summary>
    ''' Reverses every TRANSACT row for MasterID under the given type: it reloads the rows into
    ''' mtbTrans, subtracts each row's Quantity from the target record named by SourceID, then
    ''' deletes the rows. For "WareH", mg(0) must be supplied, because the lot records are loaded
    ''' and saved through it.
    ''' </summary>
    Protected Sub UndoTrans(ByVal TranID As String, ByVal MasterID As String, Optional ByRef mg() As RKbaseCommon.RKbaseDSManager = Nothing)
        Dim cmd As New SqlCommand("", mConn, mTrans)
        Select Case TranID
            Case "POReq"
                mtbTrans.Rows.Clear()
                ' mtbTrans is refilled here, so any unsaved rows it held are discarded before the
                ' reversal.
                Dim sQuery As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='POReq'"
                mdaTrans.SelectCommand.CommandText = sQuery
                mdaTrans.SelectCommand.Parameters.Clear()
                mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
                mtbTrans.Clear()
                mdaTrans.Fill(mtbTrans)
                Dim bSkipPost As Boolean = True
                ' isnull on both sides treats a missing ReceivedQty or Quantity as 0, so the
                ' subtraction never yields NULL.
                sQuery = "UPDATE PORequestDetail SET ReceivedQty=isnull(ReceivedQty,0) - isnull(@PARAM0,0) WHERE PORequestDetailID=@PARAM1"

                Dim drTrans As DataRow
                For i As Integer = 0 To mtbTrans.Rows.Count - 1
                    drTrans = mtbTrans.Rows(i)
                    ' Example: a TRANSACT row with Quantity 4 and SourceID 17 lowers ReceivedQty
                    ' of PORequestDetail 17 by 4, undoing one allocation made by
                    ' ReceiptToPORequestPost.
                    GlobalMSSqlHelper.ExecuteNonQuery(sQuery, GetDbl(drTrans("Quantity")), GetInt(drTrans("SourceID")))
                    bSkipPost = False
                Next
                cmd.Parameters.AddWithValue("@PARAM1", MasterID)
                ' The delete runs only after all reversals, so each recorded amount is subtracted
                ' exactly once before its row disappears.
                cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='POReq'"
                cmd.ExecuteNonQuery()
            Case "SIPay"
                Dim sQuery As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='SIPay'"
                mdaTrans.SelectCommand.CommandText = sQuery
                mdaTrans.SelectCommand.Parameters.Clear()
                mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
                mtbTrans.Clear()
                mdaTrans.Fill(mtbTrans)
                Dim bSkipPost As Boolean = True
                ' This branch undoes direct payments on supplier invoice headers, and the amount
                ' is stored in the Quantity column.
                sQuery = "UPDATE SupplierInvoiceMaster SET DirectPaidAmt=isnull(DirectPaidAmt,0) - isnull(@PARAM0,0) WHERE SupplierInvoiceID=@PARAM1"

                Dim drTrans As DataRow
                For i As Integer = 0 To mtbTrans.Rows.Count - 1
                    drTrans = mtbTrans.Rows(i)
                    GlobalMSSqlHelper.ExecuteNonQuery(sQuery, GetDbl(drTrans("Quantity")), GetInt(drTrans("SourceID")))
                    bSkipPost = False
                Next
                cmd.Parameters.AddWithValue("@PARAM1", MasterID)
                cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='SIPay'"
                cmd.ExecuteNonQuery()
            Case "RecSI"
                Dim sQuery As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='RecSI'"
                mdaTrans.SelectCommand.CommandText = sQuery
                mdaTrans.SelectCommand.Parameters.Clear()
                mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
                mtbTrans.Clear()
                mdaTrans.Fill(mtbTrans)
                Dim bSkipPost As Boolean = True
                ' This branch undoes direct receipt amounts on invoice detail lines, keyed by
                ' SupplierInvoiceDetailID.
                sQuery = "UPDATE SupplierInvoiceDetail SET DirectRecvAmt=isnull(DirectRecvAmt,0) - isnull(@PARAM0,0) WHERE SupplierInvoiceDetailID=@PARAM1"

                Dim drTrans As DataRow
                For i As Integer = 0 To mtbTrans.Rows.Count - 1
                    drTrans = mtbTrans.Rows(i)
                    GlobalMSSqlHelper.ExecuteNonQuery(sQuery, GetDbl(drTrans("Quantity")), GetInt(drTrans("SourceID")))
                    bSkipPost = False
                Next
                cmd.Parameters.AddWithValue("@PARAM1", MasterID)
                cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='RecSI'"
                cmd.ExecuteNonQuery()
            Case "WareH"
                Dim sQuery As String = "SELECT * FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='WareH'"
                mdaTrans.SelectCommand.CommandText = sQuery
                mdaTrans.SelectCommand.Parameters.Clear()
                mdaTrans.SelectCommand.Parameters.AddWithValue("@PARAM1", MasterID)
                mtbTrans.Clear()
                mdaTrans.Fill(mtbTrans)
                Dim bSkipPost As Boolean = True

                Dim drTrans As DataRow
                For i As Integer = 0 To mtbTrans.Rows.Count - 1
                    drTrans = mtbTrans.Rows(i)
                    ' The first LoadRecord call gets bSkipPost = True, and every later call in the
                    ' loop gets False.
                    mg(0).LoadRecord(GetInt(drTrans("SourceID")), bSkipPost)
                    ' A Quantity2 of 1 marks rows that changed the lot quantity. Only those rows
                    ' have Quantity taken back out of LotMaster.Qty, but every row's record is
                    ' still saved.
                    If GetStr(drTrans("Quantity2")) = 1 Then
                        mg(0).DS.SafeSet(mg(0).DS.SafeGet("LotMaster", "Qty", 0) - GetDbl(drTrans("Quantity")), "LotMaster", "Qty", 0)
                    End If
                    mg(0).Save()
                    bSkipPost = False
                Next
                cmd.Parameters.Add("@PARAM1", MasterID)
                cmd.CommandText = "DELETE FROM TRANSACT WHERE [MasterID]=@PARAM1 AND [Tran ID]='WareH'"
                cmd.ExecuteNonQuery()
        End Select
    End Sub

    ''' <summary>
    ''' Allocates each accepted receipt release line across the open purchase-order request lines
    ''' for the same entity, and records every allocation in TRANSACT so a repost can reverse it.
    ''' Any error is shown and the function returns False.
    ''' </summary>
    Function ReceiptToPORequestPost(ByVal ds As RKbaseCommon.RKbaseDataSet) As Boolean
        Dim sQuery As String
        Dim cmd As New SqlCommand, drRelease, drPORequest, drTrans As DataRow
        Dim dRemainingQtytoIssue, dPORequestRemainingQty, dIssued As Double
        Dim dtPORequest As New DataTable
        cmd.Connection = mConn
        cmd.Transaction = mTrans

        Try
            ' InitTrans must run before UndoTrans and AddTrans, which both rely on the shared
            ' TRANSACT adapter and table.
            InitTrans()

            ' Undoing the earlier "POReq" allocations for this receipt first makes a repost
            ' idempotent rather than cumulative.
            UndoTrans("POReq", ds.SafeGet("Receipt", "ReceiptID", 0))

            For Each drRelease In ds.Tables("ReceiptToRelease").Rows
                ' Deleted rows cannot be read, and rejected lines allocate nothing.
                If drRelease.RowState = DataRowState.Deleted Then Continue For
                If GetBool(drRelease("Rejected")) Then Continue For
                dtPORequest.Rows.Clear()
                ' Only approved request lines with Status N or Y and unreceived quantity are
                ' candidates. Ordering by Status DESC puts 'Y' lines before 'N' lines. Rounding to
                ' 5 places keeps floating-point residue from treating a fully received line as
                ' open.
                sQuery = "SELECT pd.* FROM PORequestDetail  as pd JOIN PORequestMaster as pm ON pd.PORequestMasterID=pm.PORequestMasterID WHERE EntityID=@PARAM0 and not pm.ApprovedOn is null and (pd.Status='N' or pd.Status='Y') and round(isnull(pd.ReceivedQty,0),5)<round(pd.Qty,5) ORDER BY pd.Status DESC"
                GlobalMSSqlHelper.FillDataTable(dtPORequest, sQuery, False, ds.SafeGet("EntityID", drRelease))
                dRemainingQtytoIssue = ds.SafeGet("Qty", drRelease)
                For Each drPORequest In dtPORequest.Rows
                    dPORequestRemainingQty = GetDbl(drPORequest("Qty")) - GetDbl(drPORequest("ReceivedQty"))
                    ' This is a greedy fill. Example: a receipt qty of 10 against lines with 4 and
                    ' 8 remaining gives 4 to the first line and 6 to the second, leaving 0.
                    dIssued = Math.Min(dPORequestRemainingQty, dRemainingQtytoIssue)
                    sQuery = "UPDATE PORequestDetail SET ReceivedQty=isnull(ReceivedQty,0) + @PARAM0 WHERE PORequestDetailID=@PARAM1"
                    GlobalMSSqlHelper.ExecuteNonQuery(sQuery, dIssued, GetInt(drPORequest("PORequestDetailID")))

                    ' Each allocation becomes a TRANSACT row (type, receipt ID, amount, request
                    ' line ID), which is exactly what UndoTrans reads to reverse it.
                    drTrans = mtbTrans.NewRow
                    drTrans("Tran ID") = "POReq"
                    drTrans("MasterID") = ds.SafeGet("Receipt", "ReceiptID", 0)
                    drTrans("Quantity") = dIssued
                    drTrans("SourceID") = GetInt(drPORequest("PORequestDetailID"))
                    drTrans("Process Date") = Date.Now
                    AddTrans(drTrans)
                    dRemainingQtytoIssue -= dIssued
                    ' The rounded check stops the loop once the receipt is used up, even when
                    ' float subtraction leaves a tiny non-zero value.
                    If afRound(dRemainingQtytoIssue, 5) <= 0 Then Exit For
                Next
            Next
        Catch ex As Exception
            Call ShowErr(ex, "")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Replaces the raw-material lines of one operation detail with the defaults defined for its
    ''' operation in the component's route, then saves and reposts the detail.
    ''' </summary>
    Public Shared Sub UpdateOperationDetailRawMaterials(ByVal operationDetailID As Int64)
        Dim sQuery As String = "select l.ComponentFinish, od.OperationID from OperationDetail od join MfgLot l on l.MfgLotID=od.MfgLotID where od.ID=@PARAM0"
        Dim dtComponent As DataTable = GlobalMSSqlHelper.LoadDataTable(sQuery, False, operationDetailID)
        ' The method needs exactly one matching detail-and-lot row. Zero or several rows make it
        ' do nothing.
        If dtComponent.Rows.Count <> 1 Then
            Exit Sub
        End If
        Dim rm As New RouteMap(CStr(dtComponent.Rows(0)("ComponentFinish")), 1)
        If rm.Routes.Count = 0 Then
            Exit Sub
        End If
        Dim dtOperations, dtRawMaterials As DataTable
        Dim dr As DataRow
        For i As Integer = 0 To rm.Routes.Count - 1
            dtOperations = rm.Operations(rm.Routes.Item(i))
            If dtOperations.Rows.Count = 0 Then Continue For
            ' Only routes whose first operation is this detail's operation are used.
            If dtComponent.Rows(0)("OperationID") <> dtOperations.Rows(0)("OperationID") Then
                Continue For
            End If
            dtRawMaterials = rm.RawMaterials(rm.Routes.Item(i))
            Dim foundRows() As DataRow
            foundRows = dtRawMaterials.Select("OperationDefID=" & dtComponent.Rows(0)("OperationID"))
            If foundRows.Length = 0 Then
                ' When a matching route defines no materials for the operation, the whole method
                ' stops and no later routes are checked.
                Exit Sub
            End If
            Dim ds As New RKbaseCommon.RKbaseDSManager(GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
            ds.Init("Manufacturing", "OperDetail", New CommonCalcs)
            ds.LoadRecord(operationDetailID, True)
            Dim ii As Integer
            ' Loaded rows are marked Deleted rather than removed, so the row count does not shrink
            ' and indexing by ii stays valid during the loop.
            For ii = 0 To ds.DS.Tables("OperationDetailToMatl").Rows.Count - 1
                ds.DS.Tables("OperationDetailToMatl").Rows(ii).Delete()
            Next

            For Each rmDefault As DataRow In foundRows
                dr = ds.DS.Tables("OperationDetailToMatl").NewRow
                dr("MaterialCode") = rmDefault("MaterialCode")
                dr("ExpenseRate") = rmDefault("ExpenseRate")
                ds.DS.Tables("OperationDetailToMatl").Rows.Add(dr)
            Next
            ' If more than one route matches, each pass reloads and overwrites the materials, so
            ' the last matching route's defaults remain.
            ds.Save()
            CommonDAL.OperDetailPosting(ds.DS, False, False)
        Next
    End Sub

    ''' <summary>
    ''' Builds a compact material code from type, dimensions, tolerance, shape, grade, spec and the
    ''' options flagged for inclusion. Numbers use the en-US format, so the decimal separator is
    ''' always a dot.
    ''' </summary>
    Public Shared Function GenerateMaterialCode(ByVal type As String, ByVal grade As String, ByVal shape As String,
                                                ByVal spec As String, ByVal dimA As Decimal, ByVal dimB As Decimal,
                                                ByVal dimC As Decimal, ByVal tolerance As Decimal, ByVal dtOptions As DataTable)

        Dim MaterialCode As String
        Dim usCulture = New Globalization.CultureInfo("en-US")

        ' MaterialCode starts as Nothing, which VB's &= treats as an empty string.
        MaterialCode &= type & "-" & dimA.ToString("0.0000", usCulture.NumberFormat)

        If tolerance > 0 Then
            ' A tolerance large relative to dimA is written as a range with "-", and a small one
            ' with "±". Example: dimA 1.5 with tolerance 0.5 gives 3, so the result is "-0.5000".
            ' With tolerance 0.005 the ratio is 300, so the result is "±0.0050".
            If dimA / tolerance < 10 Then
                MaterialCode &= "-" & tolerance.ToString("0.0000", usCulture.NumberFormat)
            Else
                MaterialCode &= "±" & tolerance.ToString("0.0000", usCulture.NumberFormat)
            End If
        End If

        ' For shapes "Tb" and "Pi", dimB is written as a wall value with the "Wl" prefix, even
        ' when it is 0. Other shapes add "x" and dimB only when dimB is positive.
        If shape = "Tb" OrElse shape = "Pi" Then
            MaterialCode &= "-Wl" & dimB.ToString("0.0000", usCulture.NumberFormat)
        Else
            If dimB > 0 Then
                MaterialCode &= "x" & dimB.ToString("0.0000", usCulture.NumberFormat)
            End If
        End If
        MaterialCode &= "-" & shape & "-"
        MaterialCode &= grade

        ' Spaces and slashes in the spec become dashes. Example: type ST, dimA 2, dimB 0.25, shape
        ' Tb, grade 304, spec "A 269" gives "ST-2.0000-Wl0.2500-Tb-304-A-269".
        spec = spec.Replace(" ", "-")
        spec = spec.Replace("/", "-")
        spec = spec.Replace("\", "-")
        If Not String.IsNullOrEmpty(spec) Then MaterialCode &= "-" & spec

        For Each row As DataRow In dtOptions.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            ' Only options whose IncudeInCode flag is true add their OptionID, in table row order.
            If GetBool(row("IncudeInCode")) Then MaterialCode &= "-" & row("OptionID")
        Next

        Return MaterialCode
    End Function

    ''' <summary>
    ''' Regenerates the description of every StandartMaterialMaster row, then writes the changed
    ''' rows back in one Update call.
    ''' </summary>
    Public Shared Function UpdateMaterialsDescription()
        Dim sQuery As String = "SELECT * FROM StandartMaterialMaster"
        Dim dtMaterials = GlobalMSSqlHelper.LoadDataTable(sQuery, True)
        For Each material As DataRow In dtMaterials.Rows
            UpdateMaterialDescription(material)
        Next
        GlobalMSSqlHelper.Update(dtMaterials)
    End Function


    ''' <summary>
    ''' Resolves the material's type, subtype, assortment and specification IDs to names and builds
    ''' the description from them. The description is stored on the row, which the caller persists,
    ''' and is also written straight to Materials.Description.
    ''' </summary>
    Public Shared Sub UpdateMaterialDescription(ByVal material As DataRow)
        Dim sQuery As String = "SELECT * FROM StandartMaterialOptions smm JOIN StandartMaterialTypeOptions smto ON smm.OptionKey=smto.OptionKey WHERE smm.StandartMaterialMasterID=@PARAM0"
        Dim dtOptions As DataTable = GlobalMSSqlHelper.LoadDataTable(sQuery, False, material("ID"))

        ' The names are passed positionally: subtype goes in as grade and assortment as shape, so
        ' the shape tests for "Tube" and "Pipe" in GenerateMaterialDescription run against the
        ' assortment name.
        material("MaterialDescription") = GenerateMaterialDescription(
            GetMaterialTypeDescription(material("TypeID").ToString()),
            GetMaterialSubTypeDescription(material("SubTypeID").ToString()),
            GetMaterialAssortmentDescription(material("AssortmentID").ToString()),
            GetMaterialSpecificationDescription(material("SpecificationID").ToString()),
            GetDecimal(material("DimA")),
            GetDecimal(material("DimB")),
            GetDecimal(material("DimC")),
            GetDecimal(material("Tolerance")), dtOptions)

        ' The parameters are positional: @PARAM0 receives MaterialID and @PARAM1 receives the new
        ' description.
        GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Materials SET Description = @PARAM1 WHERE MaterialCode=@PARAM0", material("MaterialID"), material("MaterialDescription"))
    End Sub

    Private Shared Function GetMaterialTypeDescription(ByVal typeID As String) As String
        Dim sQuery As String = "SELECT smt.Name FROM StandartMaterialType smt WHERE smt.ID=@PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(sQuery, typeID)
    End Function

    Private Shared Function GetMaterialSubTypeDescription(ByVal subTypeID As String) As String
        Dim sQuery As String = "SELECT smst.Name FROM StandartMaterialSubType smst WHERE smst.SubTypeID=@PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(sQuery, subTypeID)
    End Function

    Private Shared Function GetMaterialAssortmentDescription(ByVal assortmentID As String) As String
        Dim sQuery As String = "SELECT sma.Name FROM StandartMaterialAssortment sma WHERE sma.ID=@PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(sQuery, assortmentID)
    End Function

    Private Shared Function GetMaterialSpecificationDescription(ByVal specificationID As String) As String
        Dim sQuery As String = "SELECT sms.Name FROM StandartMaterialSpecification sms WHERE sms.ID=@PARAM0"
        Return GlobalMSSqlHelper.ExecuteScalar(sQuery, specificationID)
    End Function

    ''' <summary>
    ''' Builds a readable description: fractional dimensions, tolerance, tube or pipe wall and I.D.,
    ''' then shape, grade, type, every non-deleted option's Name and the spec. Unlike the code
    ''' builder, the fixed-point numbers here use the current culture's format.
    ''' </summary>
    Public Shared Function GenerateMaterialDescription(ByVal type As String, ByVal grade As String, ByVal shape As String,
                                                ByVal spec As String, ByVal dimA As Decimal, ByVal dimB As Decimal,
                                                ByVal dimC As Decimal, ByVal tolerance As Decimal, ByVal dtOptions As DataTable)
        Dim MaterialDescription As String
        MaterialDescription &= ToFraction(dimA)
        ' Tube and pipe skip the "x dimB" part because their dimB is reported below as wall
        ' thickness.
        If shape <> "Tube" AndAlso shape <> "Pipe" Then
            If dimB > 0 Then
                MaterialDescription &= " x " & ToFraction(dimB)
            End If
        End If

        If tolerance > 0 Then
            ' This uses the same ratio rule as the code builder, but the range form is shown as a
            ' fraction, for example a tolerance of 0.5 becomes "-1/2\"".
            If dimA / tolerance < 10 Then
                MaterialDescription &= "-" & ToFraction(tolerance)
            Else
                MaterialDescription &= " ±" & tolerance.ToString("0.0000")
            End If
        End If

        If shape = "Tube" OrElse shape = "Pipe" Then
            MaterialDescription &= ", " & dimB.ToString("0.0000") & " Wall Thickness"
            MaterialDescription &= ", " & dimC.ToString("0.0000") & " I.D."
        End If

        MaterialDescription &= " " & shape & " " & grade & " " & type

        For Each row As DataRow In dtOptions.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            MaterialDescription &= ", " & row("Name").ToString()
        Next

        If Not String.IsNullOrEmpty(spec) Then MaterialDescription &= ", " & spec
        Return MaterialDescription
    End Function

    ''' <summary>
    ''' Writes a decimal as inches with a binary fraction of denominator 2 to 64, to 4 decimal
    ''' places. Example: 2.375 gives whole 2 and remainder 0.375, and 3/8 is the first match, so the
    ''' result is 2 3/8".
    ''' </summary>
    Public Shared Function ToFraction(ByVal value As Decimal) As String
        Dim Whole As Integer = Math.Floor(value)
        value = value - Whole

        ' Scanning numerators from 1 upward finds the smallest matching numerator, so the fraction
        ' comes out in lowest terms (0.5 gives 1/2, not 2/4).
        For x As Integer = 1 To 63
            For k As Integer = 1 To 6
                Dim z As Double = x / (2 ^ k)
                ' Rounding each candidate to 4 places lets inputs stored with 4 decimals match.
                ' For example, 1/64 = 0.015625 becomes 0.0156, so 0.0156 returns 1/64".
                z = Math.Round(z, 4, MidpointRounding.AwayFromZero)
                If value = CDec(z) Then
                    If Whole > 0 Then
                        Return String.Format("{2} {0}/{1}""", x, 2 ^ k, Whole)
                    Else
                        Return String.Format("{0}/{1}""", x, 2 ^ k)
                    End If
                End If
            Next
        Next
        ' When no fraction matches, including a zero remainder, the value is returned as a plain
        ' decimal with an inch mark.
        Return String.Format("{0}""", (Whole + value).ToString())
    End Function

    ''' <summary>
    ''' Removes one warehouse operation in a single transaction and recalculates the request
    ''' quantity. On any error the transaction is rolled back and the error is shown.
    ''' </summary>
    Public Shared Sub RemoveWHOperationFromRequest(ByVal id As Integer)
        Try
            Dim sQuery As String = "select wo.SignQty, wo.OperationCode, wo.SourceID, lm.LotMasterID, lm.Closed from WarehouseOperations wo join LotMaster lm on lm.LotMasterID=wo.LotMasterID where wo.WarehouseOperationID=@PARAM0"
            Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(sQuery, False, id)
            ' The method needs exactly one operation joined to its lot. Otherwise it returns
            ' before any transaction starts.
            If dt.Rows.Count <> 1 Then Exit Sub

            sQuery = "delete from WarehouseOperations where WarehouseOperationID=@PARAM0"
            GlobalMSSqlHelper.BeginTransaction()
            GlobalMSSqlHelper.ExecuteNonQuery(sQuery, id)

            ' On a closed lot, a "Balance" row with the opposite SignQty is inserted so the lot's
            ' net quantity does not change. Example: removing SignQty -5 adds a row with Qty and
            ' SignQty of 5.
            If GetBool(dt.Rows(0)("Closed")) Then
                ' The new ID is taken from the table counter inside the same transaction as the
                ' insert.
                Dim WarehouseOperationID As Integer = GetTableCounter("WarehouseOperations", GlobalMSSqlHelper.Connection, GlobalMSSqlHelper.Transaction)
                sQuery = "insert into WarehouseOperations(WarehouseOperationID, LotMasterID, Qty, SignQty, Status, StatusChangedBy, StatusChangedDate, Date, OperationCode) VALUES(@PARAM5,@PARAM0,@PARAM1,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM4,'Balance')"
                GlobalMSSqlHelper.ExecuteNonQuery(sQuery, dt.Rows(0)("LotMasterID"), GetDbl(dt.Rows(0)("SignQty")) * -1.0, 1, CurrentUser.EmployeeID, Date.Now, WarehouseOperationID)
            End If

            ' The request detail quantity is rebuilt as the sum of the remaining WHRequest SignQty
            ' values for the same SourceID. No remaining rows give 0 through GetDbl.
            sQuery = "select sum(SignQty) from WarehouseOperations where SourceID=@PARAM0 and OperationCode='WHRequest'"
            Dim qty As Object = GetDbl(GlobalMSSqlHelper.ExecuteScalar(sQuery, dt.Rows(0)("SourceID")))
            sQuery = "update WarehouseRequestDetail set Qty=@PARAM1 where WarehouseRequestDetailID=@PARAM0"
            GlobalMSSqlHelper.ExecuteNonQuery(sQuery, dt.Rows(0)("SourceID"), qty)
            GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            GlobalMSSqlHelper.RollbackTransaction()
            ShowErr(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors a raw-material issue into the FoxPro inventory when the IssueInM2M setting is on.
    ''' The lot's Location is used as the bin, and the matching "RM" on-hand row is adjusted by qty.
    ''' </summary>
    Public Shared Sub IssueInM2M(ByVal materialID As String, ByVal qty As Double, ByVal lotMasterID As Integer, ByVal operationID As Int64)
        If Not SettingBool("IssueInM2M") Then Exit Sub

        Dim fp As New RKbaseCommon.FoxProHelper(SettingStr("M2M"))
        Dim sQuery As String
        Dim defLocation As String
        Dim dtOperationDetail As DataTable = GlobalMSSqlHelper.LoadDataTable("select EstWorkUnitsID, MfgOrderID from vOperationDetail where ID=@PARAM0", False, operationID)
        Dim EstWorkUnitsID As Integer
        Dim MfgOrderID As Integer
        ' If the operation detail is not found, the order and work-unit IDs stay 0.
        If dtOperationDetail.Rows.Count > 0 Then
            EstWorkUnitsID = GetInt(dtOperationDetail.Rows(0)("EstWorkUnitsID"))
            MfgOrderID = GetInt(dtOperationDetail.Rows(0)("MfgOrderID"))
        End If
        defLocation = GlobalMSSqlHelper.ExecuteScalar("SELECT Location FROM LotMaster WHERE LotMasterID=@PARAM0", lotMasterID)
        ' The part number is upper-cased for the lookup. With no on-hand row for this part, bin
        ' and location, the method writes nothing.
        Dim dtInonhd As DataTable = fp.LoadDataTable("SELECT * FROM inonhd WHERE fpartno=? and fbinno=? and flocation='RM'", True, materialID.ToUpper(), defLocation)
        If dtInonhd.Rows.Count = 0 Then Exit Sub
        dtInonhd.Rows(0)("fonhand") = GetDbl(dtInonhd.Rows(0)("fonhand")) + qty

        ' The transaction comment joins the order and work units. Example: order 120 with units 7
        ' gives "x120-7".
        Dim fPartNo As String = String.Format("x{0}-{1}", MfgOrderID, EstWorkUnitsID)
        Dim NewOnHand As Integer = &H2F032

        ' The ? placeholders are positional, so the argument order in the next call must follow
        ' the placeholder order in this statement.
        sQuery = "insert into intran(fdate, fpartno, fcpartrev, ftype, fcomment, ffrombin, ffromloc, fqty, faccno, fcode,fcost, ffromexpdt, ftoexpdt, ffromjob,ffromlot, finspect,flabor,fmatl, fovrhd, ftobin, ftojob, ftoloc, ftolot,ftoso, fctime_ts, fnnewonhd, fnumber) values(?, ?, ?, 'A', ?, ?, 'RM', ?, '','', 0, DATE(1899,12,30), DATE(1899,12,30), '','','', 0, 0, 0,'', '', '', '', '',?, 0, ?)"
        fp.ExecuteNonQuery(sQuery, Date.Now, materialID, "", fPartNo, defLocation, qty, Date.Now, NewOnHand)
        ' A positive new on-hand value is written back. Zero or negative removes the on-hand row.
        If GetDbl(dtInonhd.Rows(0)("fonhand")) > 0 Then
            sQuery = "update inonhd set fonhand=? where fpartno=? and fbinno=? and flocation='RM'"
            fp.ExecuteNonQuery(sQuery, GetDbl(dtInonhd.Rows(0)("fonhand")), dtInonhd.Rows(0)("fpartno").ToString(), dtInonhd.Rows(0)("fbinno").ToString())
        Else
            sQuery = "delete from inonhd where fpartno=? and fbinno=? and flocation='RM'"
            fp.ExecuteNonQuery(sQuery, dtInonhd.Rows(0)("fpartno").ToString(), dtInonhd.Rows(0)("fbinno").ToString())
        End If
    End Sub
End Class
