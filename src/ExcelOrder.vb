' Imports sales orders from an Excel sheet. Import asks for the customer, the file layout, the PO
' number and the price list. It then defines the columns the Excel import form must map, loads the
' customer's delivery addresses, and groups the mapped rows into one OrderTemplate per delivery
' address. CreateSalesOrder turns each template into a new SalesOrder record and saves and
' allocates it only when filling succeeds. Import sets the class-level progress form and the order
' counters before that loop, and the progress callback reads them during it. Option Compare Text
' makes every string comparison here case-insensitive, including the layout checks and the
' ExternalID matching.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports ControlLib = RKbaseControlLib
Public Class ExcelOrder
    ''' <summary>
    ''' Import shows and closes this form, and ImportOrderProgressCallback updates its value and
    ''' message while each order's lines are filled.
    ''' </summary>
    Dim frmProgress As New ControlLib.frmProgressForm

    Public Sub Import()
        Dim pr As New ControlLib.ParamPrompt
        Dim partner As New Parameter(Of Integer?)
        partner.Prompt = "Клиент"
        partner.RowMember = "!Customers"
        partner.Mandatory = True
        partner.PromptType = PromptType.SelectList
        pr.Parameters.Add(partner)
        Dim dpart As New Parameter(Of String)
        dpart.Prompt = "Вид на файла"
        dpart.PromptType = PromptType.DropDown
        dpart.DropDownItems.Add(New DropDownItem("none", "Без обекти"))
        dpart.DropDownItems.Add(New DropDownItem("columns", "Обекти по колони"))
        dpart.DropDownItems.Add(New DropDownItem("rows", "Обекти по редове"))
        dpart.Value = "none"
        pr.Parameters.Add(dpart)
        Dim dponot As New Parameter(Of String)
        dponot.Prompt = "PO No"
        dponot.PromptType = PromptType.StringBox
        pr.Parameters.Add(dponot)
        Dim pricelist As New Parameter(Of Integer?)
        pricelist.Prompt = "Ценова листа"
        pricelist.PromptType = PromptType.SelectList
        pricelist.RowMember = "!PriceList"
        pr.Parameters.Add(pricelist)
        ' Cancelling the prompt ends the import before any query runs or the Excel form opens.
        If pr.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim orders As New List(Of ExcelOrder.OrderTemplate)
        Dim components As New List(Of String)
        Dim partnersID As Integer = partner.GetValue()
        Dim priceListID As Integer = pricelist.GetValue()
        Dim frmImportExcel As New ControlLib.frmImportExcel
        Dim rwoIndex As Integer = 1
        Dim OrderColumn = New ControlLib.ColumnDefinition("ComponentID", ControlLib.MappingColumnType.String, "Продуктов код", True)
        ' A positive price list ID validates product codes against that price list. Zero or no
        ' price list uses a PartnerEntity key with the customer ID instead.
        If priceListID > 0 Then
            OrderColumn.Validation = String.Format("PriceListPartnerComponentID;{0}", priceListID)
        Else
            OrderColumn.Validation = String.Format("PartnerEntity;{0}", partner.GetValue())
        End If
        Dim QtyColumn = New ControlLib.ColumnDefinition("Qty", ControlLib.MappingColumnType.Number, "Количество", True)
        Dim NotesColumn = New ControlLib.ColumnDefinition("Notes", ControlLib.MappingColumnType.String, "Бележки", False)
        Dim UnitPriceColumn = New ControlLib.ColumnDefinition("UnitPrice", ControlLib.MappingColumnType.Number, "Ед. Цена", False)
        Dim ObekticaColumn = New ControlLib.ColumnDefinition("ExternalID", ControlLib.MappingColumnType.String, "Обект", True)
        ' In the "rows" layout each Excel row names its delivery object, so a mandatory ExternalID
        ' column is mapped first.
        If dpart.GetValue = "rows" Then
            frmImportExcel.ColumnDefinitions.Add(ObekticaColumn)
        End If
        frmImportExcel.ColumnDefinitions.Add(OrderColumn)
        frmImportExcel.ColumnDefinitions.Add(NotesColumn)
        frmImportExcel.ColumnDefinitions.Add(UnitPriceColumn)

        ' The "columns" layout has no single Qty column, because each delivery address gets its
        ' own quantity column.
        If dpart.GetValue <> "columns" Then frmImportExcel.ColumnDefinitions.Add(QtyColumn)

        Dim Objekts As DataTable
        If dpart.GetValue = "columns" Then
            Dim sql As String
            sql = "SELECT DeliveryAddressID, City, Address, ExternalID FROM DeliveryAddress 
WHERE PartnersID=@PARAM0 AND ExternalID IS NOT NULL"
            Objekts = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)
            ' Each customer address with an ExternalID adds an optional column keyed by that
            ' ExternalID and captioned with the city. For example, addresses X1 and X2 add two
            ' quantity columns.
            For Each ObjektRow As DataRow In Objekts.Rows
                Dim ObjektColumn = New ControlLib.ColumnDefinition(GetStr(ObjektRow("ExternalID")), ControlLib.MappingColumnType.String, GetStr(ObjektRow("City")))
                frmImportExcel.ColumnDefinitions.Add(ObjektColumn)
            Next
        End If

        If dpart.GetValue = "rows" Then
            Dim sql As String
            sql = "SELECT DeliveryAddressID, City, Address, ExternalID FROM DeliveryAddress 
WHERE PartnersID=@PARAM0 AND ExternalID IS NOT NULL"
            Objekts = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)
        End If

        ' Only the customer's first address is loaded, whether or not it has an ExternalID, so
        ' every row lands in one order. A customer with no address yields no orders at all.
        If dpart.GetValue = "none" Then
            Dim sql As String
            sql = "SELECT TOP 1 DeliveryAddressID, City, Address, ExternalID FROM DeliveryAddress 
WHERE PartnersID=@PARAM0"
            Objekts = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)
        End If
        Dim importType As String = CStr(dpart.GetValue)
        If frmImportExcel.ShowDialog() = DialogResult.OK Then
                For Each row As DataRow In frmImportExcel.Result.Rows
                For Each obj As DataRow In Objekts.Rows
                    ' A row and address pair gives a line in three cases: in any "none" import, in
                    ' "columns" when that address's column holds a quantity above zero, or in
                    ' "rows" when the row's ExternalID equals the address's. For example, a
                    ' "columns" row with X1=5 and X2=0 gives one line, for X1 only.
                    If importType = "none" _
                        OrElse (
                            (importType = "columns") _
                                AndAlso (row.Table.Columns.Contains(GetStr(obj("ExternalID"))) _
                                    AndAlso GetDbl(row(GetStr(obj("ExternalID")))) > 0)) _
                                OrElse
                                (importType = "rows" AndAlso row.Table.Columns.Contains("ExternalID") AndAlso row("ExternalID") = obj("ExternalID")) Then
                        ' Orders are keyed by delivery address, so lines from many rows for the
                        ' same address collect in one template. The header values are set only
                        ' when the first pair for that address creates it.
                        Dim Order = orders.Where(Function(x) x.DeliveryAddressID = GetStr(obj("DeliveryAddressID"))).FirstOrDefault
                        If Order Is Nothing Then
                            Order = New OrderTemplate
                            Order.DeliveryAddressID = GetStr(obj("DeliveryAddressID"))
                            ' The address's ExternalID becomes the order note that
                            ' CreateSalesOrder writes to the header.
                            Order.Notes = GetStr(obj("ExternalID"))
                            Order.PartnersID = partnersID
                            Order.PriceListID = priceListID
                            Order.PONumber = CStr(dponot.GetValue)
                            orders.Add(Order)
                        End If
                        Dim detail As New OrderDetailTemplate
                        detail.ComponentID = GetStr(row("ComponentID")).Trim
                        ' Quantity comes from the Qty column, or in the "columns" layout from the
                        ' column of the matched address.
                        If importType = "none" OrElse importType = "rows" Then
                            detail.Qty = GetDbl(row("Qty"))
                        Else
                            detail.Qty = GetDbl(row(GetStr(obj("ExternalID"))))
                        End If
                        detail.UnitPrice = GetDbl(row("UnitPrice"))


                        detail.Notes = GetStr(row("Notes"))
                        ' A line without notes uses its product code as its description.
                        If String.IsNullOrEmpty(detail.Notes) Then detail.Notes = detail.ComponentID
                        Order.Items.Add(detail)


                        If Not components.Contains(GetStr(row("ComponentID")).Trim) Then
                            components.Add(GetStr(row("ComponentID")).Trim)
                        End If
                    End If
                Next
            Next
        End If
        frmProgress.Show()
        ' These counters feed the progress message and are 1-based, so the third of five orders
        ' shows as 3 of 5.
        currentOrder = 0
        totalOrders = orders.Count
        For Each order In orders
            currentOrder += 1
            ' The callback's CurrentValue is shown against this maximum, which is the current
            ' order's line count.
            frmProgress.Maximum = order.Items.Count
            CreateSalesOrder(order.PartnersID, order.PriceListID, order.DeliveryAddressID, order.PONumber, order.Notes, order.Items)
        Next
        frmProgress.Close()
        ' The register report opens only if some order was built. It uses the first order's
        ' customer and PO number, which every order from one import shares, and today as the
        ' period.
        If orders.Count = 0 Then Exit Sub
        Dim report As New Dictionary(Of String, Object)
        report.Add("Period", New Tuple(Of DateTime, DateTime)(Date.Today, Date.Today))
        report.Add("PartnersID", orders(0).PartnersID)
        report.Add("CreationType", "IMPORT")
        report.Add("PONotes", orders(0).PONumber)
        ControlLib.UICommandsBase.ShowXMLReportNoPrompt("SalesOrderRegister", report)
    End Sub

    Public Sub CreateSalesOrder(partnersID As Integer, priceListID As Integer, deliveryAddressID As String, poNumber As String, notes As String, items As List(Of OrderDetailTemplate))
        ' The record is built on the global helper's connection and transaction.
        Dim dsm As New RKbaseCommon.RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        dsm.Init("OrderProcessing", "SalesOrder", New CommonCalcs)
        dsm.LoadRecord(0, True)
        dsm.AddNew(True)
        dsm.DS.SafeSet(partnersID, "SalesOrderHeader", "PartnersID", 0)
        ' An empty delivery address ID leaves the header field unset.
        If Not String.IsNullOrEmpty(deliveryAddressID) Then
            dsm.DS.SafeSet(deliveryAddressID, "SalesOrderHeader", "DeliveryAddressID", 0)
        End If
        dsm.DS.SafeSet("NEW", "SalesOrderHeader", "BriteTecStatus", 0)
        dsm.DS.SafeSet(poNumber, "SalesOrderHeader", "CustomerPONo", 0)
        ' The PO number goes to both CustomerPONo and PONotes, and Import's register report
        ' filters on PONotes.
        dsm.DS.SafeSet(poNumber, "SalesOrderHeader", "PONotes", 0)
        dsm.DS.SafeSet(notes, "SalesOrderHeader", "Notes", 0)
        dsm.DS.SafeSet(True, "SalesOrderHeader", "IsImported", 0)

        Dim lines As New List(Of BriteTec.COI.BRITETECOutgoingOrderLine)
        For Each itm In items
            Dim line As New BriteTec.COI.BRITETECOutgoingOrderLine
            line.articlenr = itm.ComponentID
            ' CStr formats numbers with the current culture, so 2.5 may become "2.5" or "2,5".
            line.quantity = CStr(itm.Qty)
            line.description = itm.Notes
            line.unit_price = CStr(itm.UnitPrice)
            ' Line numbers are 1-based and follow the order of the items.
            line.line_no = (lines.Count + 1).ToString
            lines.Add(line)
        Next
        ' Filling reports progress through the callback and resolves every product code through
        ' MapComponent.
        Dim fr = BriteTec.Common.FillSalesOrder(dsm, lines, True, AddressOf ImportOrderProgressCallback, AddressOf MapComponent)
        ' When filling fails the order is not saved or allocated, and the user is told which order was skipped.
        If fr.Success Then
            dsm.Save()
            CommonDAL.MakeSOAllocation(dsm.DS)
        Else
            MessageBox.Show(String.Format("Поръчката за адрес {0} (PO No {1}) не беше създадена.", deliveryAddressID, poNumber))
        End If
    End Sub

    Private currentOrder As Integer
    Private totalOrders As Integer
    ''' <summary>
    ''' Each call sets the bar position and prefixes any message with the order counters that Import
    ''' keeps.
    ''' </summary>
    Public Sub ImportOrderProgressCallback(progress As RKbaseCommon.CommonRes.ProgressFeedBackEventArgs)
        frmProgress.Value = progress.CurrentValue
        If Not String.IsNullOrEmpty(progress.Message) Then
            frmProgress.Message = String.Format("Поръчка {0} от {1}. ", currentOrder, totalOrders) + progress.Message
        End If
        ' Lets the progress form repaint while orders are created synchronously on the UI thread.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Every code gets the same mapping with DoNotMap set, and partnersCode is not read.
    ''' </summary>
    Public Function MapComponent(partnersCode As String) As BriteTec.ComponentMapping
        Return New BriteTec.ComponentMapping With {.DoNotMap = True}
    End Function

    ''' <summary>
    ''' Holds the header values of one order per delivery address, with its lines collected in
    ''' Items.
    ''' </summary>
    Public Class OrderTemplate
        Public Property PartnersID As Integer
        Public Property PriceListID As Integer
        Public Property DeliveryAddressID As String
        Public Property Notes As String
        Public Property PONumber As String
        Public Property Items As New List(Of OrderDetailTemplate)
    End Class

    ''' <summary>
    ''' Holds one imported line: product code, quantity, unit price and a description that falls
    ''' back to the code.
    ''' </summary>
    Public Class OrderDetailTemplate
        Public Property ComponentID As String
        Public Property Qty As Double
        Public Property UnitPrice As Double
        Public Property Notes As String
    End Class

End Class
