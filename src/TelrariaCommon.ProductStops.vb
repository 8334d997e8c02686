' Price-list and product-status actions run from report rows. Two of them copy positive unit
' prices, with their DM, DL and VPC values, into the production price list named by the
' ManPriceList setting. One resolves a component's price from a price list, trying its price group
' first and converting currency. Two mark selected products as stopped, either through a stop
' order or by setting Component.Status to '2', and log each change through
' InsertIntoLogChangesInProd. Option Compare Text makes every = and <> string test below
' case-insensitive, so entity types, currencies and flags match regardless of case.
Option Compare Text

Imports System.Windows.Forms
Imports RKbaseCommon

Partial Public Class TelrariaCommon

    ''' <summary>
    ''' Works in two passes over the same rows. The first pass only counts rows with a positive
    ''' price whose EntityID is not yet in the list, so the user can confirm the number. The second
    ''' pass inserts those rows into the root folder. Rows already in the list are skipped silently
    ''' and counted nowhere.
    ''' </summary>
    Public Shared Function AddToManPriceList(actionData As ActionData) As Boolean
        Dim ManPriceListID As Integer = CommonRes.SettingInt("ManPriceList")
        Dim count As Integer = 0

        Dim sql As String =
            "SELECT count(*) FROM PriceList2Component p2c" & vbCrLf &
            "WHERE p2c.ComponentID=@PARAM1 AND p2c.PriceListID=@PARAM0"
        ' If two rows share an EntityID, both are counted here because nothing has been inserted
        ' yet. In the second pass the existence check finds the first insert, so only one row is
        ' added and the prompt's number ends up one higher than the real result.
        For Each row As DataRowView In actionData.Data
            If CommonRes.GetDbl(row("PriceListUnitPrice")) > 0 Then
                If CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, {ManPriceListID, row("EntityID")})) = 0 Then
                    count += 1
                End If
            End If
        Next

        If MessageBox.Show(String.Format("Сигурни ли сте, че желаете да добавите {0} нови изделия към производствената ценова листа?", count),
                           "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return False
        End If

        Dim addCount As Integer = 0
        Dim addedCount As Integer = 0
        Dim failedCount As Integer = 0

        sql = "SELECT ID FROM PriceListFolders WHERE ParentID IS NULL AND PriceListID=@PARAM0"
        ' The root folder is the folder with no parent. Every new entry goes there, and the
        ' Integer result is held as its string form.
        Dim rootFolderID As String = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, {ManPriceListID}))

        sql = "SELECT count(*) FROM PriceList2Component p2c" & vbCrLf &
            "WHERE p2c.ComponentID=@PARAM1 AND p2c.PriceListID=@PARAM0"
        For Each row As DataRowView In actionData.Data
            If CommonRes.GetDbl(row("PriceListUnitPrice")) > 0 Then
                If CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, {ManPriceListID, row("EntityID")})) = 0 Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                        "INSERT INTO PriceList2Component(PriceListID, FolderID, ComponentID, EntityType, Price, DM, DL, VPC)" & vbCrLf &
                        "VALUES(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7)",
                        {ManPriceListID, rootFolderID, row("EntityID"), "Comp", CommonRes.GetDbl(row("PriceListUnitPrice")), CommonRes.GetDbl(row("DM")), CommonRes.GetDbl(row("DL")), CommonRes.GetDbl(row("VPC"))})
                    addedCount += 1
                End If
            Else
                ' Only rows with a zero or negative price reach this counter. Rows skipped because
                ' they already exist in the list are not counted as failed.
                failedCount += 1
            End If
        Next

        MessageBox.Show(String.Format("Добавени цени: {0}" & vbCrLf & "Изделия с нулева или отрицателна цена: {1}", addedCount, failedCount),
                        "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    ''' <summary>
    ''' Combines insert and update in one pass. The confirmation reports every row in
    ''' actionData.Data, including rows that are later skipped for a non-positive price, so the
    ''' prompt's number can exceed the added plus updated counts.
    ''' </summary>
    Public Shared Function UpdateManPriceList(actionData As ActionData) As Boolean
        If MessageBox.Show(String.Format("Сигурни ли сте, че желаете да добавите и актуализирате {0} изделия към производствената ценова листа?", actionData.Data.Count),
                           "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Error) <> DialogResult.Yes Then
            Return False
        End If

        Dim ManPriceListID As Integer = CommonRes.SettingInt("ManPriceList")

        Dim addCount As Integer = 0
        Dim updatedCount As Integer = 0
        Dim failedCount As Integer = 0

        Dim sql As String = "SELECT ID FROM PriceListFolders WHERE ParentID IS NULL AND PriceListID=@PARAM0"
        Dim rootFolderID As String = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, {ManPriceListID}))

        sql = "SELECT count(*) FROM PriceList2Component p2c" & vbCrLf &
            "WHERE p2c.ComponentID=@PARAM1 AND p2c.PriceListID=@PARAM0"
        For Each row As DataRowView In actionData.Data
            If CommonRes.GetDbl(row("PriceListUnitPrice")) > 0 Then
                ' An existing entry is overwritten with the row's price, DM, DL and VPC. Its
                ' FolderID is left unchanged, so entries placed in sub-folders stay where they
                ' are.
                If CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, {ManPriceListID, row("EntityID")})) > 0 Then
                    ' The WHERE clause matches on component and list only, so every matching
                    ' PriceList2Component row for that pair receives the same values.
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE p2c SET p2c.Price=@PARAM2, p2c.DM=@PARAM3, p2c.DL=@PARAM4, p2c.VPC=@PARAM5 FROM PriceList2Component p2c" & vbCrLf &
                        "WHERE p2c.ComponentID=@PARAM1 AND p2c.PriceListID=@PARAM0",
                        {ManPriceListID, row("EntityID"), CommonRes.GetDbl(row("PriceListUnitPrice")), CommonRes.GetDbl(row("DM")), CommonRes.GetDbl(row("DL")), CommonRes.GetDbl(row("VPC"))})
                    updatedCount += 1
                Else
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(
                        "INSERT INTO PriceList2Component(PriceListID, FolderID, ComponentID, EntityType, Price, DM, DL, VPC)" & vbCrLf &
                        "VALUES(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7)",
                        {ManPriceListID, rootFolderID, row("EntityID"), "Comp", CommonRes.GetDbl(row("PriceListUnitPrice")), CommonRes.GetDbl(row("DM")), CommonRes.GetDbl(row("DL")), CommonRes.GetDbl(row("VPC"))})
                    addCount += 1
                End If
            Else
                failedCount += 1
            End If
        Next

        MessageBox.Show(String.Format("Добавени цени: {0}" & vbCrLf & "Акуализирани цени: {1}" & vbCrLf & "Изделия с нулева или отрицателна цена: {2}", addCount, updatedCount, failedCount),
                        "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    ''' <summary>
    ''' Returns the first positive price found, converted to the requested currency. When nothing
    ''' positive is found, the function falls off its end and returns the Double default of 0. The
    ''' direct flag limits recursion to one level, because the call for the price group passes True
    ''' and skips this lookup.
    ''' </summary>
    Public Shared Function FindComponentPriceInPriceList(priceListID As Integer, componentID As String, currency As String, [date] As Date, direct As Boolean) As Double
        If Not direct Then
            ' A component with a price group is priced by the group's Component record first. Its
            ' own price is used only when the group is missing or has no positive price.
            Dim priceGroup As String = CommonDAL.GetComponentPriceGroup(componentID, 300)
            If Not String.IsNullOrEmpty(priceGroup) Then
                Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT ID, UnitCode FROM Component WHERE ID=@PARAM0", False, {priceGroup})
                If dt.Rows.Count > 0 Then
                    Dim value As Double = FindComponentPriceInPriceList(priceListID, CStr(dt.Rows(0)("ID")), currency, [date], True)
                    If value > 0 Then
                        Return value
                    End If
                End If
            End If
        End If

        ' CurrencyRate converts the header currency to BGN, using the header's own BGNRate unless
        ' it is 0 or null, in which case the dated rate is used. It then multiplies by the dated
        ' BGN-to-target rate. For example, an EUR list with BGNRate 1.95583 asked for USD gets
        ' 1.95583 times the BGN-to-USD rate on the given date.
        Dim rows As DataTable =
                MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(
                    "SELECT h.*, " & vbCrLf &
                    "isnull(nullif(h.BGNRate, 0), exact.fCurrencyRate(h.Currency, 'BGN', @PARAM2)) * exact.fCurrencyRate('BGN', @PARAM1, @PARAM2) AS CurrencyRate FROM PriceListHeader h" & vbCrLf &
                    "WHERE h.ID=@PARAM0" & vbCrLf &
                    "ORDER BY CASE WHEN h.Currency=@PARAM1 THEN 0 ELSE 1 END",
                    False, {priceListID, currency, [date]})

        ' A positive price is converted only when the header currency differs from the requested
        ' one. The first row that yields a positive price ends the search.
        For Each row As DataRow In rows.Rows
            Dim cPrice As Double = PriceHelper.FindComponentUnitPrice(MSSqlHelper.GlobalMSSqlHelper, CInt(row("ID")), componentID, [date], False, True, True)
            If cPrice > 0 Then
                If CommonRes.GetStr(row("Currency")) <> currency Then
                    ' For a BGN target, the stored BGNRate is applied directly. A price of 10 in
                    ' an EUR list with BGNRate 1.95583 becomes 19.5583. Any other target, or a
                    ' header without BGNRate, uses the combined CurrencyRate.
                    If CommonRes.GetDbl(row("BGNRate")) > 0 AndAlso currency = "BGN" Then
                        cPrice *= CommonRes.GetDbl(row("BGNRate"))
                    Else
                        cPrice *= CommonRes.GetDbl(row("CurrencyRate"))
                    End If
                End If

                Return cPrice
            End If
        Next

    End Function

#Region "StopProduct"

    ' Спиране на продукти без движение
    Public Shared Function StopProducts(actionData As ActionData) As Boolean
        Dim ds As RKbaseDSManager

        ' Only rows flagged IsRecordSelected=1 are processed. The table is copied, so edits to the
        ' grid's data are not affected by this view.
        Dim dv As New DataView(actionData.Data.ToTable(), "IsRecordSelected=1", "", DataViewRowState.CurrentRows)
        If dv.Count = 0 Then
            MsgBox("Моля изберете един или повече продукти.", MsgBoxStyle.OkOnly, "DraroVo")
            Return False
        Else
            If MsgBox("Ще бъде създадена заповед за спиране на избраните продукти. Сигурни ли сте, че желаете да продължите?",
                      MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "DraroVo") <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        ' first starts False, so the first "Comp" row creates the order and becomes its
        ' ComponentID. Each later "Comp" row is added as a related component of that same order.
        Dim first As Boolean
        Dim tmpRow As DataRow
        Dim count As Integer
        Try
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

            ' The dataset manager is bound to the helper's open connection and transaction, so the
            ' order it saves commits or rolls back together with the status updates.
            ds = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)

            For Each row As DataRowView In dv
                If CommonRes.GetStr(row("EntityType")) = "Comp" Then
                    If Not first Then
                        ' Трябва да създадем заповед само веднъж.
                        ds.Init("DMS", "ComponentOrder", New CommonCalcs())
                        ds.LoadRecord(0, True)
                        ds.AddNew(False)
                        ds.DS.SafeSet("Stop", "ComponentOrder", "Type", 0)
                        ds.DS.SafeSet(row("ClassID"), "ComponentOrder", "ComponentID", 0)
                        ds.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "ComponentOrder", "VerifiedBy", 0)
                        ds.DS.SafeSet("Спиране на продукти без движение от справка", "ComponentOrder", "Notes", 0)
                        ds.DS.SafeSet("N", "ComponentOrder", "ProductionDeptAppr", 0)
                        ds.DS.SafeSet("N", "ComponentOrder", "EconomyDeptAppr", 0)
                        ds.DS.SafeSet("N", "ComponentOrder", "QualityDeptAppr", 0)
                        ds.DS.SafeSet("N", "ComponentOrder", "SalesDeptAppr", 0)

                        first = True
                    Else
                        ' Добавяме суровините към съответната заповед.
                        tmpRow = ds.DS.Tables("CompOrderRelatedComp").NewRow()
                        ' Rows here are identified by ClassID, while StopProductsSimple uses
                        ' EntityID for the same purpose.
                        tmpRow("ComponentID") = row("ClassID")
                        ds.DS.Tables("CompOrderRelatedComp").Rows.Add(tmpRow)
                    End If
                ElseIf CommonRes.GetStr(row("EntityType")) = "Matl" Then
                    ' Materials and the Inst and MIns types are not put in the order. They are
                    ' stopped immediately by setting Status '2' and logged with their own type.
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("ClassID")})
                    InsertIntoLogChangesInProd(row("ClassID"), "Matl", "Stop")
                ElseIf CommonRes.GetStr(row("EntityType")) = "Inst" Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("ClassID")})
                    InsertIntoLogChangesInProd(row("ClassID"), "Inst", "Stop")
                ElseIf CommonRes.GetStr(row("EntityType")) = "MIns" Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("ClassID")})
                    InsertIntoLogChangesInProd(row("ClassID"), "MIns", "Stop")
                End If
                ' The counter runs for every selected row, including rows whose EntityType matches
                ' none of the branches, so the reported total can include rows that were not
                ' stopped.
                count += 1
            Next

            ' When no "Comp" row was selected, no order was created and there is nothing to save.
            If first Then
                ds.Save()
            End If

            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()

            MsgBox("Бяха спряни " & count & " продукта.", MsgBoxStyle.OkOnly, "DraroVo")

            Return True
        Catch ex As Exception
            ' Any failure undoes the status updates, the log inserts and the order, then the error
            ' is logged and False is returned.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops every selected row directly by setting Status '2' and writing a log entry, with no
    ''' stop order. "Comp" rows are handled the same way as the other types, and all updates share
    ''' one transaction.
    ''' </summary>
    Public Shared Function StopProductsSimple(actionData As ActionData) As Boolean
        Dim dv As New DataView(actionData.Data.ToTable(), "IsRecordSelected=1", "", DataViewRowState.CurrentRows)
        Dim ds As RKbaseDSManager
        If dv.Count = 0 Then
            MsgBox("Моля изберете един или повече продукти.", MsgBoxStyle.OkOnly, "DraroVo")
            Return False
        Else
            If MsgBox("Ще бъдат архивирани избраните продукти. Сигурни ли сте, че желаете да продължите?",
                      MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "DraroVo") <> MsgBoxResult.Yes Then
                Return False
            End If
        End If

        Dim count As Integer
        Try
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

            ds = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)

            For Each row As DataRowView In dv
                If CommonRes.GetStr(row("EntityType")) = "Comp" Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("EntityID")})
                    InsertIntoLogChangesInProd(row("EntityID"), "Comp", "Stop")
                ElseIf CommonRes.GetStr(row("EntityType")) = "Matl" Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("EntityID")})
                    InsertIntoLogChangesInProd(row("EntityID"), "Matl", "Stop")
                ElseIf CommonRes.GetStr(row("EntityType")) = "Inst" Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("EntityID")})
                    InsertIntoLogChangesInProd(row("EntityID"), "Inst", "Stop")
                ElseIf CommonRes.GetStr(row("EntityType")) = "MIns" Then
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", {row("EntityID")})
                    InsertIntoLogChangesInProd(row("EntityID"), "MIns", "Stop")
                End If
                count += 1
            Next

            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()

            MsgBox("Бяха спряни " & count & " продукта.", MsgBoxStyle.OkOnly, "DraroVo")

            Return True
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one audit row with the entity type, ID and new status, stamped with the current
    ''' user's EmployeeID and the server's date rather than the client clock. It goes through the
    ''' same global helper as the callers' status updates.
    ''' </summary>
    Public Shared Sub InsertIntoLogChangesInProd(EntityID As String, EntityType As String, CurrStatus As String)
        Dim SQL As String =
            "insert into LogChangesInProd (Type,EntityID,ChangedBy,ChangedOn,CurrentStatus)
        values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4)"

        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, {EntityType, EntityID, CommonRes.CurrentUser.EmployeeID, CommonRes.GetServerDate(), CurrStatus})
    End Sub

#End Region

    ''' <summary>
    ''' Scans the rows for FlagN "Y" whose SKUStatusABCD is empty or anything other than "S".
    ''' Matches only set the local Dsigns and Rname, and with no Return the Boolean result is the
    ''' default False.
    ''' </summary>
    Public Shared Function SKUStatusActualisation(ByVal data As List(Of DataRowView)) As Boolean
        Dim Dsigns As String
        Dim Rname As String

        Dim editMode As String

        Dim newEntry As String

        For Each row As DataRowView In data
            If CommonRes.GetStr(row("FlagN")) = "Y" Then
                ' Comparing a String with Nothing treats Nothing as an empty string, so a blank
                ' status counts as matching too. Under Option Compare Text, a lower-case "s"
                ' counts as "S".
                If (CommonRes.GetStr(row("SKUStatusABCD")) = Nothing) OrElse CommonRes.GetStr(row("SKUStatusABCD")) <> "S" Then
                    Dsigns = "N"
                    Rname = "N"
                End If
            End If
        Next

    End Function

    Public Shared Function SKUStatusActualisationRep(actionData As ActionData) As Boolean
        ' Passes the grid's SelectedRows as they are, with no IsRecordSelected filter as the stop
        ' actions use.
        SKUStatusActualisation(actionData.SelectedRows)

    End Function

End Class
