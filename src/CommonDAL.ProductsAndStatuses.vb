' Recomputes OPEN/CLOSE statuses of purchase orders, supplier invoices, sales orders and daily
' deliveries from balance quantities and child rows, and wraps scalar database functions that
' return product type, group, category and unit data. Status work runs bottom-up: a release or
' detail is settled first, then its header is recomputed by counting the OPEN children. That order
' matters because each header step reads what the detail step has just written. A status of
' CLOSEUSR is kept by every status UPDATE here. Most methods use the shared global SQL helper; the
' overloads that take an MSSqlHelper run the same steps on the caller's helper.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Math
Imports RKbaseCommon
Imports RKbaseControlLib
Imports RKbaseFiscDev
Imports System.Net.Mail
Imports Itenso.TimePeriod
Imports CsvHelper

Partial Public Class CommonDAL

'*****************************************************************
    Public Shared Function GetFolderFullName(ByVal folderID As Integer, ByVal tableName As String, ByVal idField As String, ByVal parentField As String, ByVal nameField As String) As String
        ' Stays empty when the folder ID is not positive or when any step throws, because the
        ' Catch swallows the exception.
        Dim Ret As String = ""
        Try
            If folderID <= 0 Then Return Ret
            ' The global SelectCommand is shared, so parameters from an earlier call are cleared
            ' before this call's set is added.
            Call MSSqlHelper.GlobalMSSqlHelper.SelectCommand.Parameters.Clear()
            MSSqlHelper.GlobalMSSqlHelper.SelectCommand.CommandType = CommandType.StoredProcedure
            MSSqlHelper.GlobalMSSqlHelper.SelectCommand.CommandText = "GetFolderFullName"
            ' The stored procedure returns the full name through the @fullName output parameter,
            ' which holds at most 500 characters; @RetVal only receives its return code.
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@RetVal", SqlDbType.Int, -1, ParameterDirection.ReturnValue, Nothing)
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@id", SqlDbType.Int, -1, ParameterDirection.Input, folderID)
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@tableName", SqlDbType.VarChar, 501, ParameterDirection.Input, tableName)
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@idField", SqlDbType.VarChar, 501, ParameterDirection.Input, idField)
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@parentField", SqlDbType.VarChar, 501, ParameterDirection.Input, parentField)
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@nameField", SqlDbType.VarChar, 501, ParameterDirection.Input, nameField)
            MSSqlHelper.GlobalMSSqlHelper.AddParameter(MSSqlHelper.GlobalMSSqlHelper.SelectCommand, "@fullName", SqlDbType.VarChar, 500, ParameterDirection.Output, Nothing)
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(MSSqlHelper.GlobalMSSqlHelper.SelectCommand)
            ' Read after ExecuteNonQuery, because an output parameter has its value only once the
            ' procedure has run.
            Ret = MSSqlHelper.GlobalMSSqlHelper.SelectCommand.Parameters("@fullName").Value
        Catch ex As Exception
        End Try
        Return Ret
    End Function

    Public Shared Function GetProductType(ByVal productID As String) As String

        Return GetProductType(MSSqlHelper.GlobalMSSqlHelper, productID)

    End Function

    ''' <summary>
    ''' Asks the exact.fGetProductType database function through the given helper; GetStr turns the
    ''' scalar into a String.
    ''' </summary>
    Public Shared Function GetProductType(ByVal sqlHelper As MSSqlHelper, ByVal productID As String) As String

        Dim sql As String = "SELECT exact.fGetProductType(@PARAM0)"
        Return GetStr(sqlHelper.ExecuteScalar(sql, productID))

    End Function
    ''' <summary>
    ''' The group, category and category-code lookups below each call one exact.* scalar function on
    ''' the global helper and turn its result into an Integer or a String.
    ''' </summary>
    Public Shared Function GetProductGroup(ByVal componentID As String) As Integer
        Dim sql As String = "SELECT exact.fGetProductGroup(@PARAM0)"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, componentID))
    End Function

    Public Shared Function GetProductCategory(ByVal componentID As String) As Integer
        Dim sql As String = "SELECT exact.fGetProductCategory(@PARAM0)"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, componentID))
    End Function

    Public Shared Function GetProductCategoryCode(ByVal componentID As String) As String
        Dim sql As String = "SELECT exact.fGetProductCategoryCode(@PARAM0)"
        Return GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, componentID))
    End Function

    Public Shared Function GetProductGroupName(ByVal id As Integer) As String
        Dim sql As String = "SELECT NameBG FROM ProductGroup WHERE ID=@PARAM0"
        Return GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, id))
    End Function
    Public Shared Function GetProductCategoryName(ByVal id As Integer) As String
        Dim sql As String = "SELECT NameBG FROM ProductCategory WHERE ID=@PARAM0"
        Return GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, id))
    End Function

    Public Shared Function GetProductUnitCode(ByVal productType As String, ByVal productID As String) As String
        Dim sql As String = "select exact.GetEntityUnitCode(@PARAM0,@PARAM1)"
        Return GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, productType, productID))
    End Function

    ''' <summary>
    ''' Sets one supplier invoice detail to OPEN while exact.fGetSIBalQty still reports a balance,
    ''' otherwise to CLOSE.
    ''' </summary>
    Public Shared Sub UpdateSIRecvStatusDetl(ByVal SIDetlID As Integer)
        Dim sql As String = ""
        Dim balQty As Double = 0
        sql = "SELECT exact.fGetSIBalQty(@PARAM0)"
        balQty = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SIDetlID))
        ' Rounding to 5 decimals keeps floating-point leftovers from reopening a line: a balance
        ' of 0.000004 rounds to 0 and the detail closes.
        If Round(balQty, 5) > 0 Then
            sql = "UPDATE SupplierInvoiceDetail SET Status='OPEN' WHERE SupplierInvoiceDetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SIDetlID)
        Else
            sql = "UPDATE SupplierInvoiceDetail SET Status='CLOSE' WHERE SupplierInvoiceDetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SIDetlID)
        End If
    End Sub

    ''' <summary>
    ''' The master's ReceivedStatus follows its details: a single OPEN detail keeps it OPEN, and
    ''' none makes it CLOSE.
    ''' </summary>
    Public Shared Sub UpdateSIRecvStatusMaster(ByVal SIID As Integer)
        Dim sql As String
        Dim openCntr As Integer= 0

        sql = "SELECT count(*) FROM SupplierInvoiceDetail WHERE Status='OPEN' and SupplierInvoiceID=@PARAM0"
        openCntr = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SIID))
        If openCntr > 0 Then
            sql = "UPDATE SupplierInvoiceMaster SET ReceivedStatus='OPEN' WHERE SupplierInvoiceID=@PARAM0 and ReceivedStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SIID)
        Else
            sql = "UPDATE SupplierInvoiceMaster SET ReceivedStatus='CLOSE' WHERE SupplierInvoiceID=@PARAM0 and ReceivedStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SIID)
        End If
    End Sub

    ''' <summary>
    ''' Every detail is recomputed before the master, because the master step counts OPEN details
    ''' and would otherwise read stale statuses.
    ''' </summary>
    Public Shared Sub UpdateSIRecvStatus(ByVal SIID As Integer)
        Dim sql As String
        Dim dt As New DataTable
        sql = "SELECT SupplierInvoiceDetailID FROM SupplierInvoiceDetail WHERE SupplierInvoiceID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.FillDataTable(dt, sql, False, SIID)
        For Each dr As DataRow In dt.Rows
            Call UpdateSIRecvStatusDetl(GetInt(dr("SupplierInvoiceDetailID")))
        Next
        Call UpdateSIRecvStatusMaster(SIID)
    End Sub

    Public Shared Sub UpdatePORecvStatus(ByVal PORelID As String)
        Call UpdatePORecvStatus(MSSqlHelper.GlobalMSSqlHelper, PORelID)
    End Sub

    ''' <summary>
    ''' Walks from the release up to its PO detail and header, then settles the detail from
    ''' exact.fPODetailBalQty, mirrors that status to the daily-delivery links of the release, and
    ''' finally recomputes the header.
    ''' </summary>
    Public Shared Sub UpdatePORecvStatus(ByVal sqlHelper As MSSqlHelper, ByVal PORelID As String)
        Dim sql As String
        Dim PODetlID As String
        Dim openCntr As Integer
        Dim POHeadID As Integer
        Dim balQty As Double

        sql = "SELECT PODetailID FROM PORelease WHERE POReleaseID=@PARAM0"
        PODetlID = GetStr(sqlHelper.ExecuteScalar(sql, PORelID))
        sql = "SELECT POHeaderID FROM PODetail WHERE PODetailID=@PARAM0"
        POHeadID = GetInt(sqlHelper.ExecuteScalar(sql, PODetlID))
        ' The balance belongs to the whole detail, not to the single release that was passed in.
        balQty = GetDbl(sqlHelper.ExecuteScalar("select exact.fPODetailBalQty (@PARAM0)", PODetlID))
        If Round(balQty, 5) > 0 Then
            sql = "UPDATE PODetail SET Status='OPEN' WHERE PODetailID=@PARAM0 and Status<>'CLOSEUSR'"
            sqlHelper.ExecuteNonQuery(sql, PODetlID)
            ' The daily delivery gets the same status the detail was just given.
            Call UpdateDailyDelivery(sqlHelper, PORelID, "OPEN")
        Else
            sql = "UPDATE PODetail SET Status='CLOSE' WHERE PODetailID=@PARAM0 and Status<>'CLOSEUSR'"
            sqlHelper.ExecuteNonQuery(sql, PODetlID)
            Call UpdateDailyDelivery(sqlHelper, PORelID, "CLOSE")
        End If


        ' Counted after the detail update above, so the header sees the detail's new status.
        sql = "SELECT count(*) FROM PODetail WHERE Status='OPEN' and POHeaderID=@PARAM0"
        openCntr = GetInt(sqlHelper.ExecuteScalar(sql, POHeadID))
        If openCntr > 0 Then
            sql = "UPDATE POHeader SET Status='OPEN' WHERE POHeaderID=@PARAM0 and Status<>'CLOSEUSR'"
            sqlHelper.ExecuteNonQuery(sql, POHeadID)
        Else
            sql = "UPDATE POHeader SET Status='CLOSE' WHERE POHeaderID=@PARAM0 and Status<>'CLOSEUSR'"
            sqlHelper.ExecuteNonQuery(sql, POHeadID)
        End If
    End Sub

    ''' <summary>
    ''' Same balance rule as UpdatePORecvStatus for one detail, but with no daily-delivery or header
    ''' update.
    ''' </summary>
    Public Shared Sub UpdatePODetlStatus(ByVal PODetlID As String)
        Dim sql As String
        Dim balQty As Double
        balQty = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fPODetailBalQty (@PARAM0)", PODetlID))
        If Round(balQty, 5) > 0 Then
            sql = "UPDATE PODetail SET Status='OPEN' WHERE PODetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, PODetlID)
        Else
            sql = "UPDATE PODetail SET Status='CLOSE' WHERE PODetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, PODetlID)
        End If
    End Sub

    ''' <summary>
    ''' Header is OPEN while any of its details is OPEN, otherwise CLOSE; details are not recomputed
    ''' first.
    ''' </summary>
    Public Shared Sub UpdatePOHeadStatus(ByVal POHeadID As String)
        Dim sql As String
        Dim openCntr As Integer
        sql = "SELECT count(*) FROM PODetail WHERE Status='OPEN' and POHeaderID=@PARAM0"
        openCntr = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, POHeadID))
        If openCntr > 0 Then
            sql = "UPDATE POHeader SET Status='OPEN' WHERE POHeaderID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, POHeadID)
        Else
            sql = "UPDATE POHeader SET Status='CLOSE' WHERE POHeaderID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, POHeadID)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the detail or its header is not found, an empty string for a set line,
    ''' and otherwise "Open" or "Close" as written to the detail.
    ''' </summary>
    Public Shared Function UpdateSODetl(ByVal SODetlID As String) As String
        Dim sql As String
        Dim balQty As Double
        Dim table As DataTable
        Dim isSet As Boolean
        Dim internalOrder As Boolean
        Dim ret As String = Nothing

        balQty = GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fSODetailBalQty(@PARAM0)", SODetlID))

        ' The join to the header supplies InternalOrder, which decides below whether the balance
        ' or the linked manufacturing orders settle the status.
        sql = "SELECT d.IsSet,h.InternalOrder FROM SalesOrderDetail d,SalesOrderHeader h WHERE d.SalesOrderDetailID=@PARAM0 and d.SalesOrderHeaderID=h.SalesOrderHeaderID"
        table = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, SODetlID)
        If table.Rows.Count = 0 Then Return ret
        isSet = GetBool(table.Rows(0)("IsSet"))
        internalOrder = GetBool(table.Rows(0)("InternalOrder"))

        ' A set line gets a NULL status whatever its balance, which keeps it out of the OPEN and
        ' CLOSE counts in UpdateSOHead.
        If isSet Then
            sql = "UPDATE SalesOrderDetail SET Status=NULL WHERE SalesOrderDetailID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SODetlID)
            Return ""
        End If

        ' Orders that are not internal are settled only by the balance from exact.fSODetailBalQty,
        ' rounded to 5 decimals.
        If Not internalOrder Then
            If Round(balQty, 5) > 0 Then
                sql = "UPDATE SalesOrderDetail SET Status='OPEN' WHERE SalesOrderDetailID=@PARAM0 and Status<>'CLOSEUSR'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SODetlID)
                Return "Open"
            Else
                sql = "UPDATE SalesOrderDetail SET Status='CLOSE' WHERE SalesOrderDetailID=@PARAM0 and Status<>'CLOSEUSR'"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SODetlID)
                Return "Close"
            End If
        End If

        ' For internal orders, any linked manufacturing order that is not Close or CloseUsr keeps
        ' the detail open; ISNULL makes an order with no status count as not closed.
        sql = "select count(*) from MfgOrder m,MfgOrder2Release mr,SalesOrderRelease r where m.MfgOrderID=mr.MfgOrderID and mr.SalesOrderReleaseID=r.SalesOrderReleaseID and r.SalesOrderDetailID=@PARAM0 and isnull(m.OrderStatus,'') not in ('Close','CloseUsr')"
        If MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SODetlID) > 0 Then
            sql = "UPDATE SalesOrderDetail SET Status='OPEN' WHERE SalesOrderDetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SODetlID)
            Return "Open"
        End If

        ' Reached only when no linked manufacturing order is still running: one closed link closes
        ' the detail, and no links at all leave it OPEN.
        sql = "select count(*) from MfgOrder m,MfgOrder2Release mr,SalesOrderRelease r where m.MfgOrderID=mr.MfgOrderID and mr.SalesOrderReleaseID=r.SalesOrderReleaseID and r.SalesOrderDetailID=@PARAM0 and m.OrderStatus in ('Close','CloseUsr')"
        If MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SODetlID) > 0 Then
            sql = "UPDATE SalesOrderDetail SET Status='CLOSE' WHERE SalesOrderDetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SODetlID)
            Return "Close"
        Else
            sql = "UPDATE SalesOrderDetail SET Status='OPEN' WHERE SalesOrderDetailID=@PARAM0 and Status<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SODetlID)
            Return "Open"
        End If
    End Function

    ''' <summary>
    ''' Header status follows its details: OPEN if any detail is OPEN, else CLOSE if any is CLOSE or
    ''' CLOSEUSR; with neither, such as only set lines, OrderStatus is left as it is.
    ''' </summary>
    Public Shared Sub UpdateSOHead(ByVal SOHeadID As Integer)
        Dim sql As String
        Dim openCntr As Integer
        Dim internalCntr As Integer
        sql = "SELECT count(*) FROM SalesOrderDetail WHERE Status=@PARAM1 and SalesOrderHeaderID=@PARAM0"
        ' Arguments map in order, so SOHeadID fills @PARAM0 and "OPEN" fills @PARAM1.
        openCntr = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SOHeadID, "OPEN"))
        sql = "SELECT count(*) FROM SalesOrderDetail WHERE Status IN ('CLOSE', 'CLOSEUSR') and SalesOrderHeaderID=@PARAM0"
        internalCntr = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SOHeadID))

        If openCntr > 0 Then
            sql = "UPDATE SalesOrderHeader SET OrderStatus='OPEN' WHERE SalesOrderHeaderID=@PARAM0 and OrderStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SOHeadID)
        ElseIf internalCntr > 0 Then
            sql = "UPDATE SalesOrderHeader SET OrderStatus='CLOSE' WHERE SalesOrderHeaderID=@PARAM0 and OrderStatus<>'CLOSEUSR'"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SOHeadID)
        End If

        Dim table As DataTable
        ' Read again after the updates so the close stamp matches the status actually stored,
        ' CLOSEUSR included.
        table = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select OrderStatus, CloseBy, CloseDate from SalesOrderHeader where SalesOrderHeaderID=@PARAM0", True, SOHeadID)
        If table.Rows.Count = 1 Then
            If GetStr(table.Rows(0)("OrderStatus")).ToUpper = "CLOSE" OrElse GetStr(table.Rows(0)("OrderStatus")).ToUpper = "CLOSEUSR" Then
                ' The stamp is written only once: a header that already has a CloseDate keeps its
                ' first date and user.
                If table.Rows(0).IsNull("CloseDate") Then
                    sql = "UPDATE SalesOrderHeader set CloseDate=@PARAM1, CloseBy=@PARAM2 WHERE SalesOrderHeaderID=@PARAM0"
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SOHeadID, GetServerDatePart(), CurrentUser.EmployeeID)
                End If
            Else
                ' Any status other than CLOSE or CLOSEUSR clears the close stamp, so reopening an
                ' order erases when and by whom it was closed.
                sql = "UPDATE SalesOrderHeader set CloseDate=null, CloseBy=null WHERE SalesOrderHeaderID=@PARAM0"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SOHeadID)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resettles one sales order release: its detail status is recomputed, its product allocation
    ''' is cleared or rebuilt, and its header is recomputed last.
    ''' </summary>
    Public Shared Sub UpdateSORelStatus(ByVal SORelID As String)
        Dim sql As String
        ' ShipQty comes from exact.fShipQty, with ISNULL turning a missing value into 0 so the
        ' subtractions below have a number.
        sql = "select r.*,d.SalesOrderHeaderID,d.ComponentID,d.EntityType,isnull(exact.fShipQty(SalesOrderReleaseID),0) as ShipQty from SalesOrderRelease r,SalesOrderDetail d where r.SalesOrderDetailID=d.SalesOrderDetailID and r.SalesOrderReleaseID=@PARAM0"
        Dim table As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, SORelID)
        Dim SODetlID As String
        Dim SOHeadID As Integer
        If table.Rows.Count > 0 Then
            With table.Rows(0)
                SODetlID = .Item("SalesOrderDetailID")
                SOHeadID = .Item("SalesOrderHeaderID")
            End With
        Else
            Exit Sub
        End If

        ' Under Option Compare Text the "Close" and "Open" checks below, and the company Select
        ' Case, ignore case.
        Dim retStr As String = UpdateSODetl(SODetlID)

        ' A closed detail frees the allocation of this release; for Nothing or an empty result, as
        ' for set lines, allocations are left untouched.
        If retStr = "Close" Then
            Call CommonDAL.ClearSOReleaseAllocation(SORelID, 0L)
        ElseIf retStr = "Open" Then
            Dim row As DataRow = table.Rows(0)
            Dim allocQty As Double

            ' The company setting picks how much remains allocated after the old allocation is
            ' cleared.
            Select Case CommonRes.SettingStr("Company")
                Case "telraria"
                    Dim allocationQty As Integer
                    sql = "SELECT Qty FROM ProductAllocations WHERE SalesOrderReleaseID=@PARAM0"
                    allocationQty = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, SORelID))
                    Call CommonDAL.ClearSOReleaseAllocation(SORelID, 0L)
                    ' Keeps the earlier allocation minus what has shipped: 10 allocated and 4
                    ' shipped gives a new allocation of 6, and nothing is inserted once shipping
                    ' reaches the allocation.
                    If allocationQty > row("ShipQty") Then
                        sql = "insert into ProductAllocations (SalesOrderReleaseID,Qty,EntityType,EntityID) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3)"
                        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SORelID, allocationQty - row("ShipQty"), row("EntityType"), row("ComponentID"))
                    End If
                Case "sorl"
                    Call CommonDAL.ClearSOReleaseAllocation(SORelID, 0L)
                    ' Allocates the unshipped part of the release: ReleaseQty 10 and ShipQty 4
                    ' gives 6, and the 0.00001 threshold skips leftovers that are only rounding
                    ' noise.
                    allocQty = GetDbl(row("ReleaseQty")) - GetDbl(row("ShipQty"))
                    If allocQty > 0.00001 Then
                        sql = "insert into ProductAllocations (SalesOrderReleaseID,Qty,EntityType,EntityID) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3)"
                        ' The allocation goes to AllocEntityID when the release has one, otherwise
                        ' to the detail's component.
                        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SORelID, allocQty, row("EntityType"), If(String.IsNullOrEmpty(GetStr(row("AllocEntityID"))), row("ComponentID"), GetStr(row("AllocEntityID"))))
                    End If
                Case Else
                    Call CommonDAL.ClearSOReleaseAllocation(SORelID, 0L)
                    allocQty = GetDbl(row("ReleaseQty")) - GetDbl(row("ShipQty"))
                    If allocQty > 0.00001 Then
                        sql = "insert into ProductAllocations (SalesOrderReleaseID,Qty,EntityType,EntityID) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3)"
                        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, SORelID, allocQty, row("EntityType"), row("ComponentID"))
                    End If
            End Select

        End If

        ' Runs whatever the detail result was, so the header is recomputed even when allocations
        ' were left alone.
        Call CommonDAL.UpdateSOHead(SOHeadID)
    End Sub

    Private Shared Sub UpdateDailyDelivery(ByVal RelID As String, ByVal Status As String)
        Call CommonDAL.UpdateDailyDelivery(MSSqlHelper.GlobalMSSqlHelper, RelID, status)
    End Sub

    ''' <summary>
    ''' Sets the status on the delivery links of type 'D' for the PO release, then recomputes their
    ''' daily delivery header from the OPEN links.
    ''' </summary>
    Private Shared Sub UpdateDailyDelivery(ByVal sqlHelper As MSSqlHelper, ByVal RelID As String, ByVal Status As String)
        Dim sql As String
        ' The IS NULL branch lets links without a status be updated too, since a plain <>
        ' comparison with NULL matches no row.
        sql = "UPDATE DailyDelivToRel SET Status=@PARAM0 WHERE Type='D' and POReleaseID=@PARAM1 and  (Status<>'CLOSEUSR' or Status is NULL)"
        sqlHelper.ExecuteNonQuery(sql, status, RelID)

        Dim DailyDelivHeadID As Integer

        sql = "SELECT DailyDelivHeaderID FROM DailyDelivToRel WHERE Type='D' and POReleaseID=@PARAM1 and  (Status<>'CLOSEUSR' or Status is NULL)"
        DailyDelivHeadID = GetInt(sqlHelper.ExecuteScalar(sql, status, RelID))
        ' With no linked daily delivery there is no header to recompute.
        If DailyDelivHeadID = 0 Then Exit Sub

        Dim openCntr As Integer
        sql = "SELECT count(*) FROM DailyDelivToRel WHERE DailyDelivHeaderID=@PARAM0 and Status='OPEN' and Type='D'"
        openCntr = GetInt(sqlHelper.ExecuteScalar(sql, DailyDelivHeadID))
        ' Only headers now OPEN or CLOSE are changed, so any other header status is kept as it is.
        If openCntr > 0 Then
            sql = "UPDATE DailyDelivHeader SET Status='OPEN' WHERE DailyDelivHeaderID=@PARAM0 and (Status='OPEN' or Status='CLOSE')"
            sqlHelper.ExecuteNonQuery(sql, DailyDelivHeadID)
        Else
            sql = "UPDATE DailyDelivHeader SET Status='CLOSE' WHERE DailyDelivHeaderID=@PARAM0 and (Status='OPEN' or Status='CLOSE')"
            sqlHelper.ExecuteNonQuery(sql, DailyDelivHeadID)
        End If
    End Sub

End Class
