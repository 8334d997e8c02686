' Clones business records (sales orders, measurement items, entity groups, warehouse requests,
' receipts, price profiles) and moves a price list to a new currency. Each clone loads the source
' rows through the global SQL helper and puts them in one DataSet. Where DataRelations link the
' tables, changing a parent key cascades into the child rows. The code then resets status and
' audit fields, passes the DataSet to ChangeRowStatus and writes the tables parent first,
' returning the new key. Option Compare Text makes the string comparisons in this file
' case-insensitive, and only the currency change runs in an explicit transaction.
Option Compare Text

Imports RKbaseCommon
Imports System.Data.SqlClient


Partial Public Class CommonDAL

    ''' <summary>
    ''' Checks run before the transaction starts, so a failed check leaves nothing to roll back. The
    ''' header row is then written through ChangeRowStatus and Update, and phId is read back from
    ''' that row after the write. The original header ID gets Status 2, and today's effective prices
    ''' are inserted under phId, converted by exchangeRate.
    ''' </summary>
    Public Shared Function ChangePriceListHeaderCurrency(priceListHeaderID As Integer, newCurrency As String, exchangeRate As Double) As Integer
        Dim qr As String
        qr = "SELECT * FROM PriceListHeader WHERE ID=@PARAM0"
        ' The header is queried before the arguments are checked, so a missing price list is
        ' reported only after the currency and rate checks pass.
        Dim dtSource = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qr, True, priceListHeaderID)
        If String.IsNullOrEmpty(newCurrency) Then
            Throw New Exception("Валутата е задължителна")
        End If

        If exchangeRate <= 0 Then
            Throw New Exception("Валутният курс е задължителен")
        End If

        If dtSource.Rows.Count = 0 Then
            Throw New Exception("Ценовата листа не съществува")
        End If

        ' With Option Compare Text, a change that differs only in letter case (for example "eur"
        ' to "EUR") is rejected as the same currency.
        If dtSource.Rows(0)("Currency") = newCurrency Then
            Throw New Exception("Новата и текущата валута съвпадат")
        End If

        Try
            ' The header write, the status change, every price insert and the commit all run
            ' inside this one transaction. Any failure rolls all of them back.
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Dim ds As New DataSet
            ds.Tables.Add(dtSource)
            dtSource.Rows(0)("Currency") = newCurrency
            ChangeRowStatus(ds)
            MSSqlHelper.GlobalMSSqlHelper.Update(dtSource)
            ' phId is taken after Update, so it is the value the row holds once written. The
            ' prices below are tied to phId, not to the priceListHeaderID passed in.
            Dim phId As Integer = CommonRes.GetInt(dtSource.Rows(0)("ID"))
            qr = "UPDATE PriceListHeader SET Status=2 WHERE ID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qr, priceListHeaderID)

            qr = "SELECT * FROM exact.fPricesToDate(@PARAM1)" & vbCrLf & "    WHERE PriceListID=@PARAM0"
            ' Parameters bind by position: @PARAM0 is the list ID and @PARAM1 is today's date
            ' passed to fPricesToDate.
            Dim dtPrices As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qr, False, priceListHeaderID, Date.Today)
            qr = "INSERT INTO PriceList2Component(ComponentID, EntityType, PriceListID, Price, PartnerComponentCode, " & vbCrLf &
                "    PartnerComponentDescription, MinQty,  CreatedBy, CreatedOn, [Percent], StartDate)" & vbCrLf &
                "    VALUES (@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8, @PARAM9, @PARAM10)"
            For Each rw As DataRow In dtPrices.Rows
                ' Each price is multiplied by the rate, so 10 at a rate of 1.95583 becomes
                ' 19.5583. StartDate is today, so the converted prices take effect from the day of
                ' the change.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qr, rw("ComponentID"), rw("EntityType"), phId, CommonRes.GetDbl(rw("Price")) * exchangeRate, rw("PartnerComponentCode"), rw("PartnerComponentDescription"), rw("MinQty"), CommonRes.CurrentUser.EmployeeID, DateTime.Now, rw("Percent"), Date.Today)
            Next
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
            Return phId
        Catch ee As Exception
            ' Both the rollback and the rethrow happen, so the caller still sees the original
            ' error.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            Throw ee
        End Try
    End Function

    ''' <summary>
    ''' Rows(0) assumes the header exists; an unknown ID throws before anything is written. No
    ''' transaction is opened here, so a failure in a later Update leaves the tables written before
    ''' it in place.
    ''' </summary>
    Public Shared Function CloneSalesOrder(soHeaderID As Integer) As Integer
        Dim qr As String


        qr = "SELECT * FROM SalesOrderHeader WHERE SalesOrderHeaderID=@PARAM0"
        Dim soTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qr, True, soHeaderID)

        qr = "SELECT * FROM SalesOrderDetail WHERE SalesOrderHeaderID=@PARAM0"
        Dim sodTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qr, True, soHeaderID)
        qr = "SELECT sor.* FROM SalesOrderRelease sor JOIN SalesOrderDetail sod ON sod.SalesOrderDetailID=sor.SalesOrderDetailID WHERE sod.SalesOrderHeaderID = @PARAM0"
        Dim sorTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qr, True, soHeaderID)

        Dim ds As New DataSet
        ds.Tables.Add(soTable)
        ds.Tables.Add(sodTable)
        ds.Tables.Add(sorTable)
        ' Both relations create foreign-key constraints whose default update rule cascades.
        ' Changing a header or detail key therefore rewrites the matching key column in the child
        ' rows.
        ds.Relations.Add("HD", soTable.Columns("SalesOrderHeaderID"), sodTable.Columns("SalesOrderHeaderID"))
        ds.Relations.Add("DR", sodTable.Columns("SalesOrderDetailID"), sorTable.Columns("SalesOrderDetailID"))

        soTable.Rows(0)("OrderDate") = CommonRes.GetServerDatePart
        soTable.Rows(0)("OrderStatus") = "OPEN"
        soTable.Rows(0)("SecurityStatus") = "NEW"
        soTable.Rows(0)("ProductionConfirmDate") = DBNull.Value
        soTable.Rows(0)("SalesConfirmDate") = DBNull.Value
        soTable.Rows(0)("MasterSystemID") = DBNull.Value
        soTable.Rows(0)("PONotes") = DBNull.Value
        soTable.Rows(0)("ProductDate") = DBNull.Value
        soTable.Rows(0)("ProductionEmployeeID") = DBNull.Value
        soTable.Rows(0)("SalesOrderHeaderID") = CommonRes.GetTableCounter("SalesOrderHeader", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        Dim rwPos As Integer = 1
        Dim oldDetailID As String
        For Each rw As DataRow In sodTable.Rows
            oldDetailID = rw("SalesOrderDetailID")
            ' Detail keys are the header key plus a three-digit position in load order, so the
            ' second row of header 1045 becomes "1045-002". The DR cascade carries the new key
            ' into that detail's releases.
            rw("SalesOrderDetailID") = rw("SalesOrderHeaderID") & "-" & String.Format("{0:000}", (rwPos))
            ' Set members point at their set row through SetID. The whole table is rescanned so
            ' that members listed before or after the set row both get the set's new key.
            If CommonRes.GetBool(rw("IsSet")) Then
                For Each rwSet As DataRow In sodTable.Rows
                    If CommonRes.GetStr(rwSet("SetID")) = oldDetailID Then rwSet("SetID") = rw("SalesOrderDetailID")
                Next
            End If
            rw("Status") = "OPEN"
            rwPos += 1
        Next
        Dim dicQtys As New Dictionary(Of String, Integer)
        For Each rw As DataRow In sorTable.Rows
            ' The dictionary counts releases per detail key, numbering each detail's releases from
            ' 01.
            If dicQtys.ContainsKey(rw("SalesOrderDetailID")) Then
                dicQtys(rw("SalesOrderDetailID")) += 1
            Else
                dicQtys.Add(rw("SalesOrderDetailID"), 1)
            End If
            ' Release keys append the two-digit counter to the detail key, giving "1045-002-01"
            ' and "1045-002-02" for two releases of that detail.
            rw("SalesOrderReleaseID") = rw("SalesOrderDetailID") & "-" & String.Format("{0:00}", dicQtys(rw("SalesOrderDetailID")))
            rw("ManufactStatus") = "M"
            rw("ProductDate") = DBNull.Value
        Next

        ChangeRowStatus(ds)
        ' The header is written before the details and the details before the releases, so each
        ' child is saved after the row it refers to.
        MSSqlHelper.GlobalMSSqlHelper.Update(soTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(sodTable)
        ' This branch runs only when the Company setting equals the single name tested here.
        If CommonRes.SettingStr("Company") = "Alrenor" Then
            For Each rw As DataRow In sorTable.Rows
                ' AcceptChanges clears the row's pending change, so the Update below does not
                ' write this non-blanket release.
                If Not CommonRes.GetBool(rw("IsBlanket")) Then
                    rw.AcceptChanges()
                Else
                    ' A blanket release takes the sum of ReleaseQty over all releases of its
                    ' detail, itself included. Releases of 5, 3 and 2 therefore give the blanket
                    ' row 10. Compute still sees the rows accepted just above.
                    rw("ReleaseQty") = sorTable.Compute("SUM(ReleaseQty)", String.Format("SalesOrderDetailID='{0}'", rw("SalesOrderDetailID")))
                End If
            Next
        End If

        MSSqlHelper.GlobalMSSqlHelper.Update(sorTable)

        Return CInt(soTable.Rows(0)("SalesOrderHeaderID"))
    End Function

    ''' <summary>
    ''' Only the first row found for the serial number is copied, and a serial number with no row
    ''' throws on Rows(0).
    ''' </summary>
    Public Shared Function CloneMeasurementInstrItems(serialNumber As String) As String
        Dim qr As String


        qr = "SELECT * FROM MeasurementInstrItems WHERE SerialNumber=@PARAM0"
        Dim mInstrItemsTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qr, True, serialNumber)

        ' The copy's serial is the source serial plus "-COPY", so "A123" becomes "A123-COPY". This
        ' string is also the return value.
        mInstrItemsTable.Rows(0)("SerialNumber") = CommonRes.GetStr(mInstrItemsTable.Rows(0)("SerialNumber")) & "-COPY"
        mInstrItemsTable.Rows(0)("OperatorEmployeeNo") = DBNull.Value
        mInstrItemsTable.Rows(0)("Status") = "A"

        Dim ds As New DataSet
        ds.Tables.Add(mInstrItemsTable)
        ChangeRowStatus(ds)
        MSSqlHelper.GlobalMSSqlHelper.Update(mInstrItemsTable)
        Return mInstrItemsTable.Rows(0)("SerialNumber")
    End Function

    ''' <summary>
    ''' The ID is not reassigned here, so the clone's key comes from ChangeRowStatus or the Update.
    ''' </summary>
    Public Shared Function CloneEntityGroup(entityGroupID As Integer) As Integer
        Dim groupTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ID, Name, Description, DescriptionEn, Status, CreatedBy, CreatedOn, LastEditBy, LastEditOn, Type, ComponentID, Query, ProposedQuery, Code FROM EntityGroup WHERE ID=@PARAM0", True, entityGroupID)
        Dim groupDetailTable As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM EntityGroupDetail WHERE EntityGroupID=@PARAM0", True, entityGroupID)
        Dim ds As New DataSet
        ds.Tables.Add(groupTable)
        ds.Tables.Add(groupDetailTable)
        ds.Relations.Add("HD", groupTable.Columns("ID"), groupDetailTable.Columns("EntityGroupID"))

        ' The name and description get the Bulgarian prefix for "Copy of". The copy starts
        ' INACTIVE, with its code and query fields emptied.
        groupTable.Rows(0)("Name") = "Копие на " & CommonRes.GetStr(groupTable.Rows(0)("Name"))
        groupTable.Rows(0)("Description") = "Копие на " & CommonRes.GetStr(groupTable.Rows(0)("Description"))
        groupTable.Rows(0)("Status") = "INACTIVE"
        groupTable.Rows(0)("Code") = String.Empty
        groupTable.Rows(0)("ComponentID") = String.Empty
        groupTable.Rows(0)("Query") = String.Empty
        groupTable.Rows(0)("ProposedQuery") = String.Empty

        groupTable.Rows(0)("CreatedBy") = CommonRes.CurrentUser.EmployeeID
        groupTable.Rows(0)("CreatedOn") = CommonRes.GetServerDate()
        groupTable.Rows(0)("LastEditBy") = CommonRes.CurrentUser.EmployeeID
        groupTable.Rows(0)("LastEditOn") = CommonRes.GetServerDate()


        ChangeRowStatus(ds)

        MSSqlHelper.GlobalMSSqlHelper.Update(groupTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(groupDetailTable)

        Return groupTable.Rows(0)("ID")

    End Function

    ''' <summary>
    ''' When percent is Nothing, quantities and weights are copied unchanged and only keys, status
    ''' and links are reset.
    ''' </summary>
    Public Shared Function CloneWarehouseRequest(wrhID As Integer, percent As Decimal?) As Integer


        Dim wrhTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM WarehouseRequestHeader wrh WHERE wrh.WarehouseRequestHeaderID=@PARAM0", True, wrhID)
        Dim wrdTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM WarehouseRequestDetail wrd WHERE wrd.WarehouseRequestHeaderID=@PARAM0", True, wrhID)
        ' DISTINCT loads each grouped-quantity row once, even when several details point at it.
        Dim gcqTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT gcq.* FROM GroupedComponentQty gcq" & vbCrLf &
            "JOIN WarehouseRequestDetail wrd ON gcq.ID=wrd.GroupedComponentQtyID" & vbCrLf &
            "WHERE wrd.WarehouseRequestHeaderID=@PARAM0", True, wrhID)
        Dim ds As New DataSet
        ds.Tables.Add(wrhTable)
        ds.Tables.Add(wrdTable)
        ds.Tables.Add(gcqTable)
        ds.Relations.Add("HD", wrhTable.Columns("WarehouseRequestHeaderID"), wrdTable.Columns("WarehouseRequestHeaderID"))
        Dim rowExists As Boolean = False
        ' Each detail whose GroupedComponentQtyID matches no loaded group row is set to null. This
        ' has to happen before the GD relation is added, because that relation's constraint
        ' rejects child values with no parent row.
        For Each rw As DataRow In wrdTable.Rows
            rowExists = False
            For Each rwCg As DataRow In gcqTable.Rows
                If CommonRes.GetInt(rw("GroupedComponentQtyID")) = CommonRes.GetInt(rwCg("ID")) Then
                    rowExists = True
                    Exit For
                End If
            Next
            If Not rowExists Then rw("GroupedComponentQtyID") = DBNull.Value
        Next
        ds.Relations.Add("GD", gcqTable.Columns("ID"), wrdTable.Columns("GroupedComponentQtyID"))

        wrhTable.Rows(0)("Date") = CommonRes.GetServerDatePart
        wrhTable.Rows(0)("RequestFrom") = CommonRes.CurrentUser.EmployeeID

        wrhTable.Rows(0)("ApprovedBy") = DBNull.Value
        wrhTable.Rows(0)("ApprovedOn") = DBNull.Value

        wrhTable.Rows(0)("Status") = "NEW"
        wrhTable.Rows(0)("CreatedBy") = CommonRes.CurrentUser.EmployeeID
        wrhTable.Rows(0)("CreatedOn") = CommonRes.GetServerDate()
        wrhTable.Rows(0)("LastEditBy") = CommonRes.CurrentUser.EmployeeID
        wrhTable.Rows(0)("LastEditOn") = CommonRes.GetServerDate()
        wrhTable.Rows(0)("CashSalesID") = DBNull.Value
        wrhTable.Rows(0)("InvoiceID") = DBNull.Value
        wrhTable.Rows(0)("IsInvoiced") = DBNull.Value
        wrhTable.Rows(0)("ScheduleDescription") = DBNull.Value
        wrhTable.Rows(0)("ScheduleDate") = DBNull.Value
        wrhTable.Rows(0)("SalesOrderHeaderID") = DBNull.Value
        ' Through the HD cascade, every detail row takes this new header key.
        wrhTable.Rows(0)("WarehouseRequestHeaderID") = CommonRes.GetTableCounter("WarehouseRequestHeader", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        For Each rw As DataRow In gcqTable.Rows

            ' Each group row gets a new key, which the GD cascade copies into the
            ' GroupedComponentQtyID of the details that reference it. SourceID then points to the
            ' new request.
            rw("ID") = CommonRes.GetTableCounter("GroupedComponentQty", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            rw("SourceID") = wrhTable.Rows(0)("WarehouseRequestHeaderID")
            ' With a percent other than 100, WeightedQty starts at zero and is refilled from the
            ' scaled details below.
            If percent.HasValue AndAlso percent.Value <> 100D Then rw("WeightedQty") = 0
        Next
        Dim pricePerUnit As Decimal
        For Each rw As DataRow In wrdTable.Rows
            rw("LotMasterID") = DBNull.Value
            If percent.HasValue Then
                ' Weight per unit, needed only when percent is given. A Qty of zero then throws.
                pricePerUnit = CommonRes.GetDecimal(rw("NetWeight")) / CommonRes.GetDecimal(rw("Qty"))
                ' Qty is rounded to a whole number, and Math.Round with no mode rounds halves to
                ' even. For Qty 15, NetWeight 30 and percent 50, the unit weight is 2, Qty becomes
                ' Round(7.5) = 8 and NetWeight becomes 16.
                rw("Qty") = Math.Round(CommonRes.GetDecimal(rw("Qty")) * percent.Value / 100, 0)
                rw("NetWeight") = CommonRes.GetDecimal(rw("Qty")) * pricePerUnit
                For Each rwCg As DataRow In gcqTable.Rows
                    ' WeightedQty is assigned, not added. A group row shared by several details
                    ' therefore holds the NetWeight of the last matching detail in table order.
                    If rwCg("ID") = rw("GroupedComponentQtyID") Then rwCg("WeightedQty") = CommonRes.GetDecimal(rw("NetWeight"))
                Next
            End If
        Next
        ChangeRowStatus(ds)
        ' The header and the group rows are written before the details, because the details refer
        ' to both.
        MSSqlHelper.GlobalMSSqlHelper.Update(wrhTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(gcqTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(wrdTable)
        Return wrhTable.Rows(0)("WarehouseRequestHeaderID")
    End Function


    ''' <summary>
    ''' Applies the same scaling as CloneWarehouseRequest to a DataSet already in memory. Nothing is
    ''' written to the database, and without a Return the caller gets Nothing. Percent is required
    ''' here, so even 100 rounds Qty to a whole number.
    ''' </summary>
    Public Shared Function ReduceWarehouseRequest(ds As RKbaseDataSet, percent As Decimal) As Object
        Dim pricePerUnit As Decimal

        ' A detail with Qty zero fails on the per-unit division, as in CloneWarehouseRequest.
        For Each rw As DataRow In ds.Tables("WarehouseRequestDetail").Rows
            pricePerUnit = CommonRes.GetDecimal(rw("NetWeight")) / CommonRes.GetDecimal(rw("Qty"))
            rw("Qty") = Math.Round(CommonRes.GetDecimal(rw("Qty")) * percent / 100, 0)
            rw("NetWeight") = CommonRes.GetDecimal(rw("Qty")) * pricePerUnit
            For Each rwCg As DataRow In ds.Tables("vGroupComponentToWarehouseRequest").Rows
                If rwCg("ID") = rw("GroupedComponentQtyID") Then rwCg("WeightedQty") = CommonRes.GetDecimal(rw("NetWeight"))
            Next
        Next
    End Function

    ''' <summary>
    ''' Rows(0) assumes the receipt exists. The receipt, its release links and the grouped-quantity
    ''' rows those links reference are copied together.
    ''' </summary>
    Public Shared Function CloneReceipt(receiptID As Integer) As Integer


        Dim rcvTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM Receipt r  WHERE r.ReceiptID=@PARAM0", True, receiptID)
        Dim r2rTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM ReceiptToRelease rtr WHERE rtr.ReceiptID=@PARAM0", True, receiptID)
        Dim gcqTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT DISTINCT gcq.* FROM GroupedComponentQty gcq" & vbCrLf &
            "JOIN ReceiptToRelease rtr ON gcq.ID=rtr.GroupedComponentQtyID" & vbCrLf &
            "WHERE rtr.ReceiptID=@PARAM0", True, receiptID)
        Dim ds As New DataSet
        ds.Tables.Add(rcvTable)
        ds.Tables.Add(r2rTable)
        ds.Tables.Add(gcqTable)
        ds.Relations.Add("HD", rcvTable.Columns("ReceiptID"), r2rTable.Columns("ReceiptID"))

        ' The GD relation is added without the orphan cleanup that CloneWarehouseRequest does
        ' first. Every non-null GroupedComponentQtyID must therefore match a loaded group row.
        ds.Relations.Add("GD", gcqTable.Columns("ID"), r2rTable.Columns("GroupedComponentQtyID"))

        rcvTable.Rows(0)("POHeaderID") = DBNull.Value
        rcvTable.Rows(0)("CreateLot") = DBNull.Value
        rcvTable.Rows(0)("Date") = CommonRes.GetServerDatePart()
        rcvTable.Rows(0)("ReceivedOn") = CommonRes.GetServerDate()
        rcvTable.Rows(0)("ApprovedBy") = CommonRes.CurrentUser.EmployeeID
        rcvTable.Rows(0)("ApprovedOn") = DBNull.Value
        rcvTable.Rows(0)("Status") = "NEW"
        rcvTable.Rows(0)("CreatedBy") = CommonRes.CurrentUser.EmployeeID
        rcvTable.Rows(0)("CreatedOn") = CommonRes.GetServerDate()
        rcvTable.Rows(0)("LastEditBy") = CommonRes.CurrentUser.EmployeeID
        rcvTable.Rows(0)("LastEditOn") = CommonRes.GetServerDate()
        rcvTable.Rows(0)("CashSalesID") = DBNull.Value
        ' The new ReceiptID cascades through HD into every ReceiptToRelease row.
        rcvTable.Rows(0)("ReceiptID") = CommonRes.GetTableCounter("Receipt", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)

        ' New group keys cascade through GD into the link rows, and SourceID is pointed at the new
        ' receipt.
        For Each rw As DataRow In gcqTable.Rows
            rw("ID") = CommonRes.GetTableCounter("GroupedComponentQty", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            rw("SourceID") = rcvTable.Rows(0)("ReceiptID")
        Next


        For Each rw As DataRow In r2rTable.Rows

            rw("LotMasterID") = DBNull.Value
            rw("LotIdentifier") = DBNull.Value
            rw("Rejected") = DBNull.Value

        Next
        ChangeRowStatus(ds)
        ' The receipt and the group rows are written before the link rows that reference them.
        MSSqlHelper.GlobalMSSqlHelper.Update(rcvTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(gcqTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(r2rTable)
        Return rcvTable.Rows(0)("ReceiptID")
    End Function

    ''' <summary>
    ''' The profile's ID is not reassigned here, so the new key comes from ChangeRowStatus or the
    ''' Update.
    ''' </summary>
    Public Shared Function ClonePriceProfile(id As Integer) As Integer
        Dim profileTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM PriceProfile WHERE ID=@PARAM0", True, id)
        Dim profileDetailTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM PriceProfileDetail WHERE PriceProfileID=@PARAM0", True, id)
        Dim p2PriceTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM PriceProfile2PriceList WHERE PriceProfileID=@PARAM0", True, id)


        Dim ds As New DataSet
        ds.Tables.Add(profileTable)
        ds.Tables.Add(profileDetailTable)
        ds.Tables.Add(p2PriceTable)
        ' Both detail tables hang off the profile ID. A key change on the profile row during its
        ' Update cascades into both before they are written.
        ds.Relations.Add("HD", profileTable.Columns("ID"), profileDetailTable.Columns("PriceProfileID"))
        ds.Relations.Add("GD", profileTable.Columns("ID"), p2PriceTable.Columns("PriceProfileID"))

        ' The clone gets the fixed Bulgarian name meaning "New price profile" instead of a name
        ' derived from the source.
        profileTable.Rows(0)("Name") = "Нов ценови профил"
        profileTable.Rows(0)("Notes") = String.Empty
        ChangeRowStatus(ds)
        ' The profile is written first, so its final ID is in place before either child table is
        ' written.
        MSSqlHelper.GlobalMSSqlHelper.Update(profileTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(profileDetailTable)
        MSSqlHelper.GlobalMSSqlHelper.Update(p2PriceTable)
        Return profileTable.Rows(0)("ID")
    End Function


End Class
