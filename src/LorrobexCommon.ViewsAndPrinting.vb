' Opens record views, dashboards, external documents and printed reports for purchasing,
' warehouse, manufacturing and QC records, each through a shared static entry point. Most Show
' methods pass a view name, module, key column and key value to frmView.OpenView. The dashboard,
' product browser, technology and component entries instead load a program with LoadProgram and
' send it a named action with an argument array. Print methods fill a frmRep's ItemProperties and
' run it on the shared GlobalMSSqlHelper connection. Option Compare Text makes every Select Case
' on carrier and source codes case-insensitive, so "ups" and "UPS" take the same branch.
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseControlLib
Imports System.Data.SqlClient
Imports RKbaseCommon.MSSqlHelper
Imports Made2Manage.AccessDbHelper
Imports System.IO

Partial Public Class LorrobexCommon

    ''' <summary>
    ''' Errors from opening the view are shown to the user through ErrHandler rather than raised, as
    ''' in most Show methods here, so callers cannot tell whether the view opened.
    ''' </summary>
    Public Shared Sub ShowSupplierPayment(id As Integer, Optional state As FormWindowState = FormWindowState.Normal)
        Try
            frmView.OpenView("SupplierPayment", "Purchasing", "SupplierPay.SupplierPayID", id, False, 0, state)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowSupplierInvoice(id As Integer, Optional state As FormWindowState = FormWindowState.Normal)
        Try
            frmView.OpenView("SupplierInvoice", "Purchasing", "SupplierInvoiceMaster.SupplierInvoiceID", id, False, 0, state)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowReceipt(id As Integer)
        Try
            frmView.OpenView("Receipt", "Purchasing", "Receipt.ReceiptID", id)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowCycleCount(id As Integer)
        Try
            frmView.OpenView("CycleCount", "Warehouse", "CycleCount.ID", id)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowPurchaseOrder(id As Integer)
        Try
            frmView.OpenView("POGoods", "Purchasing", "POHeader.POHeaderID", id)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' The overload is chosen by argument type: a String looks the lot up by LotMaster.LotNo, while
    ''' the Integer overload below keys on LotMaster.LotMasterID. ShowLotMaster repeats the same
    ''' pair.
    ''' </summary>
    Public Shared Sub ShowInventoryLot(lotNo As String)
        Try
            frmView.OpenView("LotMaster", "Warehouse", "LotMaster.LotNo", lotNo)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Routes a warehouse operation's source code to the view of the record it came from. Codes
    ''' with an empty branch, and codes not listed at all, open nothing.
    ''' </summary>
    Public Shared Sub ShowWarehouseOperationSource(code As String, id As Long)
        ' Zero or negative ids mean there is no source record, so the method returns before any
        ' view is tried.
        If (id <= 0) Then
            Exit Sub
        End If
        Select Case code
            Case "Balance"
                ' CInt narrows the Long before the callee's Try runs. An id above
                ' Integer.MaxValue, such as 3000000000, therefore raises OverflowException to this
                ' method's caller instead of being shown by ErrHandler.
                ShowCycleCount(CInt(id))
            Case "DeptRecv"
            Case "InProcRecv"
                ShowReceipt(CInt(id))
            Case "Manufac"
                ' Manufacturing sources keep the full Long id because ShowOperationDetail accepts
                ' a Long.
                ShowOperationDetail(id)
            Case "ManufacUsed"
            Case "Receipt"
                ShowReceipt(CInt(id))
            Case "Scrap"
            Case "Ship"
                ' Shipments resolve to the same warehouse request view as WHRequest.
                ShowWarehouseRequest(CInt(id))
            Case "WHRecv"
            Case "WHRequest"
                ShowWarehouseRequest(CInt(id))
            Case "WHSent"
        End Select
    End Sub
    Public Shared Sub ShowInventoryLot(lotID As Integer)
        Try
            frmView.OpenView("LotMaster", "Warehouse", "LotMaster.LotMasterID", lotID)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowWarehouseRequest(warehouseRequestHeaderID As Integer, Optional state As FormWindowState = FormWindowState.Normal)
        Try
            frmView.OpenView("WarehouseRequest", "Warehouse", "WarehouseRequestHeader.WarehouseRequestHeaderID", warehouseRequestHeaderID, True, 0, state)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a carrier tracking address from the ship-via code and opens it with the system's
    ''' default handler. Any code without an address falls back to a message box showing the code
    ''' and the number.
    ''' </summary>
    Public Shared Sub ShowTrackingInfo(shipVia As String, trackingNo As String)
        Dim link As String = Nothing
        Try
            Select Case shipVia
                Case "UPS", "UPR", "UPB", "UOR"
                    link = "http://wwwapps.ups.com/WebTracking/track?track=yes&trackNums=" & trackingNo
                Case "FP", "FI", "FG", "FF", "FEX", "F3"
                    link = "https://www.fedex.com/fedextrack/?tracknumbers=" & trackingNo
                Case "DHL"
                    link = "http://www.dhl.bg/content/bg/en/express/tracking.shtml?brand=DHL&AWB=" & trackingNo
                ' USP has no address, so link stays Nothing and the message branch below runs.
                Case "USP"
            End Select
            If Not String.IsNullOrEmpty(link) Then
                ' Process.Start on a URL hands it to the shell, which opens it in the default
                ' browser.
                Process.Start(link)
            Else
                MessageBox.Show($"{shipVia}: {trackingNo}", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowBillOfLading(billOfLadingID As Integer, Optional state As FormWindowState = FormWindowState.Normal)
        Try
            frmView.OpenView("BillOfLading", "OrderProcessing", "BillOfLading.ID", billOfLadingID, True, 0, state)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowShopOrder(no As Integer)
        Try
            frmView.OpenView("MfgOrder", "Manufacturing", "MfgOrder.MfgOrderID", no)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowStandartMaterial(code As String)
        Try
            frmView.OpenView("StandartMaterialMaster", "BOM", "StandartMaterialMaster.MaterialID", code)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Loads the Manufacturing dashboard program and sends it the shop_order action with the order
    ''' number as its only argument. A failure in either step is reported through ErrHandler.
    ''' </summary>
    Public Shared Sub ShowDashboard_ShopOrder(no As Integer)
        Try
            Dim action As IRKbaseAction = LoadProgram("Dashboard", "Manufacturing")
            action.DoAction("shop_order", New Object() {no})
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowDashboard_Machine(no As String)
        Try
            Dim action As IRKbaseAction = LoadProgram("Dashboard", "Manufacturing")
            action.DoAction("machine", New Object() {no})
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowOperationDetail(no As Long)
        Try
            frmView.OpenView("OperDetail", "Manufacturing", "OperationDetail.ID", no)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowFinalInspectionRun(no As Integer)
        Try
            frmView.OpenView("FinalInspectionRun", "Manufacturing", "FinalInspectionRun.ID", no)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowFirstPiece(no As Integer)
        Try
            frmView.OpenView("FirstPiece", "QC", "FirstPieceInspectionHeader.ID", no)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other Show methods, any exception here is caught and discarded, so no error
    ''' reaches the user or the caller.
    ''' </summary>
    Public Shared Sub ShowAllocations(entityID As String)
        Try
            Dim action As IRKbaseAction = LoadProgram("ProductBrowser", "TechEquipment")
            action.DoAction("inventory", New Object() {entityID})
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Delegates to ShowLot, which opens the TimeCard view keyed by TimeCard.ID.
    ''' </summary>
    Public Shared Sub ShowTimeCard(no As Integer)
        ShowLot(no)
    End Sub
    ''' <summary>
    ''' Opens the TimeCard view, not a LotMaster view; lot records are opened through ShowLotMaster
    ''' or ShowInventoryLot.
    ''' </summary>
    Public Shared Sub ShowLot(no As Integer)
        Try
            frmView.OpenView("TimeCard", "Manufacturing", "TimeCard.ID", no)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowLotMaster(lotMasterID As Integer)
        Try
            frmView.OpenView("LotMaster", "Warehouse", "LotMaster.LotMasterID", lotMasterID)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowLotMaster(lotNo As String)
        Try
            frmView.OpenView("LotMaster", "Warehouse", "LotMaster.LotNo", lotNo)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowOperationDef(no As Integer)
        Try
            Dim action As IRKbaseAction = LoadProgram("TechnologyDefinition", "Technology")
            action.DoAction("edit_oper", New Object() {no})
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    Public Shared Sub ShowComponent(id As String)
        Try
            Dim action As IRKbaseAction = LoadProgram("ComponentDefinition", "BOM")
            action.DoAction("view_component", New Object() {id})
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the customer PO document for a sales order release. Stored documents are tried first,
    ''' and a PDF file named after externalID is used only as the last resort.
    ''' </summary>
    Public Shared Sub ShowPOOrder(externalID As String, salesOrderReleaseID As String)
        Try
            ' The path is built before any check, so an empty externalID yields a bare ".pdf" file
            ' name. The IsNullOrEmpty test further down keeps that path from being opened.
            Dim path As String = $"\\fileserver.example\made2manage\Data01\External\Purchase Orders\{externalID}.pdf"
            If Not String.IsNullOrEmpty(salesOrderReleaseID) Then
                Dim dt As DataTable
                ' First choice is the document linked directly on the release. The IsNull(...)>0
                ' filter drops releases whose DocumentID is null or zero.
                Dim sql = "SELECT DocumentID FROM SalesOrderRelease WHERE SalesOrderReleaseID=@PARAM0 and IsNull(DocumentID,0)>0"
                dt = GlobalMSSqlHelper.LoadDataTable(sql, False, salesOrderReleaseID)
                If dt.Rows.Count = 0 Then
                    ' Fallback: documents attached to the release's sales order header whose Title
                    ' equals the release's CustomerPONo. For example, a release with DocumentID 0
                    ' whose order has two documents titled with its PO number opens both of them.
                    sql = "select d.* from SalesOrderRelease sor join SalesOrderDetail sod on sor.SalesOrderDetailID=sod.SalesOrderDetailID join SalesOrderHeader soh on sod.SalesOrderHeaderID=soh.SalesOrderHeaderID join SODocuments sd on sd.SalesOrderHeaderID=soh.SalesOrderHeaderID join Documents d on d.DocumentID=sd.DocumentID and d.Title=sor.CustomerPONo where sor.SalesOrderReleaseID=@PARAM0"
                    dt = GlobalMSSqlHelper.LoadDataTable(sql, False, salesOrderReleaseID)
                End If
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows
                        Dim docId As Integer = row("DocumentID")
                        FileTransferHelper.ShowDocument(docId, CurrentUser.EmployeeID)
                    Next
                    ' Exit Try skips the file fallback once any stored document has been opened.
                    Exit Try
                End If
            End If
            ' Reached when salesOrderReleaseID is empty or neither query returned rows. The PDF
            ' opens only if externalID is set and the file exists; otherwise the user gets the
            ' not-found message.
            If Not String.IsNullOrEmpty(externalID) AndAlso File.Exists(path) Then
                Process.Start(path)
            Else
                MessageBox.Show("No PO Document found!", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the receiver PDF named after externalID directly. A missing file surfaces as a
    ''' Process.Start exception, which is shown by ErrHandler.
    ''' </summary>
    Public Shared Sub ShowCertificate(externalID As String)
        Try
            Dim path As String = $"\\fileserver.example\made2manage\Data01\External\Receivers\{externalID}.pdf"
            Process.Start(path)
        Catch ex As Exception
            ErrHandler.ShowErr(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Only shows a message containing the employee number; no orders are loaded.
    ''' </summary>
    Public Shared Sub ShowEmployeeSalesOrders(employeeNo As Integer)
        MessageBox.Show($"Employee {employeeNo} sales oreders")
    End Sub
    Public Shared Sub ShowCustomerSalesOrders(partnersID As Integer)
        MessageBox.Show($"Customer {partnersID} sales oreders")
    End Sub
    ''' <summary>
    ''' Runs the OperationTicket report for one operation id. The destination is passed through as
    ''' given (default 0), and Copies is set to 0. There is no Try here, so report errors reach the
    ''' caller.
    ''' </summary>
    Public Shared Sub PrintOperationTicket(id As Long, Optional destination As Integer = 0)
        Dim f As New frmRep()
        f.ItemProperties("Name") = "OperationTicket"
        f.ItemProperties("Title") = "Operation Ticket"
        f.ItemProperties("Copies") = 0
        f.ItemProperties("Destination") = destination
        f.ItemProperties("Parameter1") = id
        f.Connection = GlobalMSSqlHelper.Connection
        f.Execute()
    End Sub
    ''' <summary>
    ''' Follows the same report pattern with Destination fixed at 1, plus a second parameter set to
    ''' True alongside the shipper id.
    ''' </summary>
    Public Shared Sub PrintShipper(id As Integer)
        Dim f As New frmRep()
        f.ItemProperties("Name") = "Shipper"
        f.ItemProperties("Title") = "Shipper"
        f.ItemProperties("Copies") = 0
        f.ItemProperties("Destination") = 1
        f.ItemProperties("Parameter1") = id
        f.ItemProperties("Parameter2") = True
        f.Connection = GlobalMSSqlHelper.Connection
        f.Execute()
    End Sub
    ''' <summary>
    ''' Prints the ShippingCard report keyed by manufacturing order id, with Destination fixed at 1
    ''' as in PrintShipper.
    ''' </summary>
    Public Shared Sub PrintShippingInstructions(mfgOrderID As Integer)
        Dim f As New frmRep()
        f.ItemProperties("Name") = "ShippingCard"
        f.ItemProperties("Title") = "Shipping Instructions"
        f.ItemProperties("Copies") = 0
        f.ItemProperties("Destination") = 1
        f.ItemProperties("Parameter1") = mfgOrderID
        f.Connection = GlobalMSSqlHelper.Connection
        f.Execute()
    End Sub
    ''' <summary>
    ''' Opens the time card's operation documents before printing. Failures there are swallowed so
    ''' the inspection report still runs.
    ''' </summary>
    Public Shared Sub PrintFirstPiece(timeCardID As Integer, Optional destination As Integer = 0)
        Try
            ShowTimeCardDocuments(timeCardID)
        Catch ex As Exception

        End Try
        Dim f As New frmRep()
        f.ItemProperties("Name") = "FirstPieceInspection"
        f.ItemProperties("Title") = "First Piece Inspection"
        f.ItemProperties("Copies") = 0
        f.ItemProperties("Destination") = destination
        f.ItemProperties("Parameter1") = timeCardID
        f.Connection = GlobalMSSqlHelper.Connection
        f.Execute()
    End Sub
    ''' <summary>
    ''' Follows the same sequence as PrintFirstPiece: show the operation documents, ignore their
    ''' errors, then print InProcessRecord for the time card.
    ''' </summary>
    Public Shared Sub PrintInProcessRecord(timeCardID As Integer, Optional destination As Integer = 0)
        Try
            ShowTimeCardDocuments(timeCardID)
        Catch ex As Exception

        End Try
        Dim f As New frmRep()
        f.ItemProperties("Name") = "InProcessRecord"
        f.ItemProperties("Title") = "In Process Inspection Record "
        f.ItemProperties("Copies") = 0
        f.ItemProperties("Destination") = destination
        f.ItemProperties("Parameter1") = timeCardID
        f.Connection = GlobalMSSqlHelper.Connection
        f.Execute()
    End Sub
    ''' <summary>
    ''' Finds the time card's OperationID and opens every document mapped to that operation
    ''' definition, making one ShowDocument call per row. No rows means nothing opens. It has no
    ''' Try, so query or open errors go to the caller, where both print methods discard them.
    ''' </summary>
    Public Shared Sub ShowTimeCardDocuments(timeCardID As Integer)
        Dim sql As String = "SELECT d.DocumentID FROM TimeCard tc
JOIN OperationDefToDocument d ON d.OperationDefID=tc.OperationID
WHERE tc.ID=@PARAM0"
        Dim dt As DataTable = GlobalMSSqlHelper.LoadDataTable(sql, False, {timeCardID})
        For Each row As DataRow In dt.Rows
            Dim docId As Integer = row("DocumentID")
            FileTransferHelper.ShowDocument(docId, CurrentUser.EmployeeID)
        Next
    End Sub

End Class
