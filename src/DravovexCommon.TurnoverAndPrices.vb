' Builds a turnover report and provides a set of price and document maintenance actions for
' selected grid rows. OborotDetail loads sales rows from the database, then adds cost, margin and
' loss to each row using price-profile lookups, with an accounting value as the fallback. The
' action handlers prompt the user, confirm, and write changes through the shared global SQL
' helper, which holds any open transaction. FindComponentPriceInGroup resolves a sale price
' through the price group's headers and can borrow the price of a substitute component. Option
' Compare Text makes every string comparison below case-insensitive, including the unit codes
' "kg", "m" and "бр".
Option Compare Text

Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports CsvHelper
Imports CsvHelper.Configuration.Attributes
Imports RKbaseCommon
Imports RKbaseControlLib
Imports RKbaseFiscDev


Partial Public Class DravovexCommon
    Inherits AlrenorCommon

    ''' <summary>
    ''' Returns the sales detail table with cost columns added and filled in one pass over its rows.
    ''' Period_To must have a value, because the cost fallback reads Period_To.Value.
    ''' </summary>
    Public Shared Function OborotDetail(WarehouseMasterID As Integer?, Period_From As Date?, Period_To As Date?, CompanyID As Integer?, PartnersID As Integer?, IncludeProtocols As Integer, IsInternal As Integer?, ComponentID As String, ComponentFolderID As Integer?, ProductCategoryID As Integer?, EntityGroupID As Integer?, costPriceProfileID As Integer?, salesPriceProfileID As Integer?, classID As String, distributorID As Integer?)
        Dim sql = "SELECT v.*,
c.CompanyName,
p.PartnerName,
p.Country,
CASE WHEN ISNULL(p.CompanyID, 0)>0 THEN 1 ELSE 0 END AS IsInternal,
wm.WarehouseName,
pc.DescriptionBG AS ProductCategoryDescription,
e.ClassID,
e.PROF_TYPE_ValueDescription, 
e.PROF_TYPE_Value,
--обединени са pvc-ата, бял, бял K CO-EX и бял S CO-EX
CASE WHEN e.COVER_Value IN ('W', 'WKCOEX', 'WSCOEX') THEN 'W' ELSE e.COVER_Value END AS COVER_Value,
CASE WHEN e.COVER_Value IN ('W', 'WKCOEX', 'WSCOEX') THEN 'Бял' ELSE e.COVER_Description END AS COVER_Description,
e.COLOR_Description,
e.COLOR_Value
FROM exact.fSalesOborotDetail(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5) v
JOIN vComponentWithAttributes e on e.ID=v.EntityID
JOIN Company c ON c.CompanyID=v.CompanyID
LEFT JOIN ProductCategory pc on pc.ID=e.ProductCategoryID
JOIN Partners p on p.PartnersID=v.PartnersID
JOIN WarehouseMaster wm ON wm.WarehouseMasterID=v.WarehouseMasterID
WHERE
(ISNULL(@PARAM6, 0)=0 OR ISNULL(p.CompanyID, 0)=0) 
AND (@PARAM7 IS NULL OR exact.ContainedInFolder(@PARAM7, e.ID)=1)
AND (@PARAM8 IS NULL OR e.ProductCategoryID=@PARAM8)
AND (@PARAM9 IS NULL OR dbo.IsComponentInEntityGroup(e.ID, @PARAM9, NULL)=1)
AND (@PARAM10 IS NULL OR e.ID=@PARAM10)
AND (@PARAM11 IS NULL OR e.ClassID = @PARAM11)
AND (@PARAM12 IS NULL OR p.DistributorID=@PARAM12)"

        ' The arguments bind by position to PARAM0 through PARAM12, so ComponentID comes after
        ' EntityGroupID as PARAM10, not in its place in the signature. A null filter argument
        ' turns off its WHERE condition.
        Dim dtData = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, WarehouseMasterID, Period_From, Period_To, CompanyID, PartnersID, IncludeProtocols, IsInternal, ComponentFolderID, ProductCategoryID, EntityGroupID, ComponentID, classID, distributorID)

        ' These columns start as DBNull for each row, and the loop below fills them. CostAmount,
        ' Margin, MarginPct and Loss can stay DBNull.
        dtData.Columns.Add("UnitCost", GetType(Decimal))
        dtData.Columns.Add("UnitCostKg", GetType(Decimal))
        dtData.Columns.Add("UnitCostM", GetType(Decimal))
        dtData.Columns.Add("CostAmount", GetType(Decimal))
        dtData.Columns.Add("Margin", GetType(Decimal))
        dtData.Columns.Add("MarginPct", GetType(Decimal))
        dtData.Columns.Add("Loss", GetType(Decimal))

        Dim KeyNo = 1
        For Each DataRow As DataRow In dtData.Rows

            ' KeyNo starts at 1, so the progress shows rows as 1 to Count.
            ShowProgress("Изчисляване на себестойност", dtData.Rows.Count, KeyNo)
            KeyNo += 1

            Dim dtSalePrice As DataTable = Nothing
            Dim dtCostPrice As DataTable = Nothing
            Dim DtPriceRow As DataRow = Nothing
            Dim BaseUnitCode As String

            If salesPriceProfileID.HasValue Then
                ' This runs only when a sales profile is given. It replaces the queried UnitPrice
                ' and Amount with the profile price in BGN as of Period_To for the row's entity
                ' and unit. With no price found, the queried values stay as they were.
                dtSalePrice = MSSqlHelper.GlobalMSSqlHelper.LoadDataTableFromCache("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", 600, salesPriceProfileID.Value, Nothing, Nothing, DataRow("EntityID"), "BGN", Period_To, Nothing, DataRow("UnitCode"), CompanyID)
                If dtSalePrice.Rows.Count > 0 Then
                    DataRow("UnitPrice") = CommonRes.GetDbl(dtSalePrice.Rows(0)("Price"))
                    DataRow("Amount") = CommonRes.GetDbl(DataRow("UnitPrice")) * CommonRes.GetDbl(DataRow("Qty"))
                    ' The 0.001 threshold avoids dividing by a zero or near-zero weight. For
                    ' example, UnitPrice 12 with NetWeight 3 gives UnitPriceKg 4.
                    If CommonRes.GetDbl(DataRow("NetWeight")) > 0.001 Then
                        DataRow("UnitPriceKg") = CommonRes.GetDbl(DataRow("UnitPrice")) / CommonRes.GetDbl(DataRow("NetWeight"))
                    Else
                        DataRow("UnitPriceKg") = DBNull.Value
                    End If
                    If CommonRes.GetDbl(DataRow("Length")) > 0.001 Then
                        DataRow("UnitPriceM") = CommonRes.GetDbl(DataRow("UnitPrice")) / CommonRes.GetDbl(DataRow("Length"))
                    Else
                        DataRow("UnitPriceM") = DBNull.Value
                    End If
                Else
                    DtPriceRow = Nothing
                End If
            End If

            ' The cost price uses the same lookup function. When costPriceProfileID is empty it
            ' falls back to profile 10, and it always runs, whatever the sales profile.
            dtCostPrice = MSSqlHelper.GlobalMSSqlHelper.LoadDataTableFromCache("SELECT * FROM dbo.FindSalePrice(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6, @PARAM7, @PARAM8)", 600, If(costPriceProfileID.HasValue, costPriceProfileID, 10), Nothing, Nothing, DataRow("EntityID"), "BGN", Period_To, Nothing, DataRow("UnitCode"), CompanyID)
            If dtCostPrice.Rows.Count > 0 Then
                DtPriceRow = dtCostPrice.Rows(0)
            Else
                DtPriceRow = Nothing
            End If


            ' A missing price or a zero price falls back to the accounting value over the month
            ' ending Period_To. In that case BaseUnitCode is the row's own unit.
            If DtPriceRow Is Nothing OrElse CommonRes.GetDbl(DtPriceRow("Price")) = 0 Then
                BaseUnitCode = CommonRes.GetStr(DataRow("UnitCode"))
                DataRow("UnitCost") = CommonRes.GetDbl(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT exact.fAccValueForPeriod(@PARAM0, @PARAM1, @PARAM2, @PARAM3)", DataRow("EntityID"), Period_To.Value.AddMonths(-1), Period_To, CompanyID))
            Else
                DataRow("UnitCost") = CommonRes.GetDbl(DtPriceRow("Price"))
                BaseUnitCode = CommonRes.GetStr(DtPriceRow("BaseUnitCode"))
            End If


            ' The per-kg cost divides by NetWeightAttr, and the per-m cost divides by Length. A
            ' zero or negative divisor gives 0 instead of an error.
            DataRow("UnitCostKg") = If(CommonRes.GetDecimal(DataRow("NetWeightAttr")) > 0, CommonRes.GetDecimal(DataRow("UnitCost")) / CommonRes.GetDecimal(DataRow("NetWeightAttr")), 0)
            DataRow("UnitCostM") = If(CommonRes.GetDecimal(DataRow("Length")) > 0, CommonRes.GetDecimal(DataRow("UnitCost")) / CommonRes.GetDecimal(DataRow("Length")), 0)

            ' Cost is UnitCost*Qty only when the price row's base unit equals its own unit.
            ' Otherwise it goes through kg or m. With no price row, any other unit uses UnitCost*Qty.
            ' Any other unit with a price row leaves CostAmount empty, so
            ' Margin, MarginPct and Loss stay empty too.
            If DtPriceRow IsNot Nothing AndAlso BaseUnitCode = CommonRes.GetStr(DtPriceRow("UnitCode")) Then
                DataRow("CostAmount") = CommonRes.GetDecimal(DataRow("UnitCost")) * CommonRes.GetDecimal(DataRow("Qty"))
            ElseIf BaseUnitCode = "kg" Then
                ' For example, NetWeight 4, UnitCostKg 5 and Qty 10 give a CostAmount of 200.
                DataRow("CostAmount") = CommonRes.GetDecimal(DataRow("NetWeight")) * CommonRes.GetDecimal(DataRow("UnitCostKg")) * CommonRes.GetDecimal(DataRow("Qty"))
            ElseIf BaseUnitCode = "m" Then
                DataRow("CostAmount") = CommonRes.GetDecimal(DataRow("Length")) * CommonRes.GetDecimal(DataRow("UnitCostM")) * CommonRes.GetDecimal(DataRow("Qty"))
            ElseIf DtPriceRow Is Nothing Then
                DataRow("CostAmount") = CommonRes.GetDecimal(DataRow("UnitCost")) * CommonRes.GetDecimal(DataRow("Qty"))
            End If
            ' Margins are set only for a positive cost, which also keeps the division safe. For
            ' example, Amount 150 and CostAmount 120 give Margin 30, MarginPct 0.25 (a fraction,
            ' not a percent) and Loss 0.
            If CommonRes.GetDecimal(DataRow("CostAmount")) > 0 Then
                DataRow("Margin") = CommonRes.GetDecimal(DataRow("Amount")) - CommonRes.GetDecimal(DataRow("CostAmount"))
                DataRow("MarginPct") = CommonRes.GetDecimal(DataRow("Amount")) / CommonRes.GetDecimal(DataRow("CostAmount")) - 1.0
                DataRow("Loss") = If(CommonRes.GetDecimal(DataRow("Margin")) < 0, 1, 0)
            End If
        Next

        Return dtData
    End Function

    ''' <summary>
    ''' Replaces the Notes of the selected cash orders with one text the user enters, and returns
    ''' True only after a commit.
    ''' </summary>
    Public Shared Function UpdateCashOrderNotes(data As ActionData) As Boolean
        Try
            Dim List As New List(Of Integer)
            ' Only rows whose DocType is CashOrder count, and other selected documents are
            ' ignored.
            For Each DataRowView In data.SelectedRows
                If CommonRes.GetStr(DataRowView("DocType")) = "CashOrder" Then
                    List.Add(CommonRes.GetInt(DataRowView("DocID")))
                End If
            Next
            Dim o As New ParamPrompt()
            Dim newNotes As New Parameter(Of String)()
            newNotes.Prompt = "Бележки"
            newNotes.PromptType = PromptType.Text
            o.Parameters.Add(newNotes)
            If o.ShowDialog() <> DialogResult.OK Then
                Return False
            End If
            ' When no cash orders were selected, this returns False with no message, even after
            ' the notes were entered.
            If List.Count = 0 OrElse MessageBox.Show($"Сигурни ли сте, че желаете да промените бележките на {List.Count} ордера?", "DraroVo", MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                Return False
            End If
            Dim InClause = CommonDAL.InClauseList(List)
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            ' This copies the current Notes into Notes2 only where Notes2 is still NULL, so the
            ' earliest notes survive repeated edits. It must run before the overwrite below.
            Dim SQL As String = "UPDATE CashOrder SET Notes2=Notes WHERE Notes2 IS NULL AND ID " + InClause
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL)
            SQL = "UPDATE CashOrder SET Notes=@PARAM0 WHERE ID " + InClause
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, newNotes.Value)
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
            Return True
        Catch ex As Exception
            ' A failure in either UPDATE rolls both back, and the error is logged rather than
            ' shown.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes each selected row's UnitPrice into its supplier's price list for the row's currency.
    ''' It warns once for each row that has no price list.
    ''' </summary>
    Public Shared Function UpdatePurchasePrices(data As ActionData) As Boolean
        Dim PriceUpdatedRows = 0
        For Each DataRowView In data.SelectedRows
            ' CStr and CInt throw on DBNull in these columns, and no handler here catches that.
            Dim EntityID = CStr(DataRowView("EntityID"))
            Dim CurrencyID = CStr(DataRowView("CurrencyID"))
            Dim PartnersID = CInt(DataRowView("SupplierID"))
            Dim Price = CommonRes.GetDecimal(DataRowView("UnitPrice"))
            Dim res = UpdatePrurchasePrice(PartnersID, CurrencyID, EntityID, Price, String.Empty, String.Empty)
            ' Both "price_updated" and "price_added" count as a success.
            If res = "no_price_list" Then
                MessageBox.Show($"Не е намерена ценова листа в {CurrencyID} за доставчик {DataRowView("PartnerName")}",
                               "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                PriceUpdatedRows += 1
            End If
        Next
        ' Returns True when at least one price was written. Otherwise it reaches End Function and
        ' returns the default False.
        If PriceUpdatedRows > 0 Then
            MessageBox.Show($"Покупните цени на {PriceUpdatedRows} изделия бяха актуализирани",
                           "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Обновява цената на изделието в ценова листа за доставчик в рамките на конкретна валута
    ''' </summary>
    ''' <param name="partnersID">ID на доставчика</param>
    ''' <param name="currencyID">Валута</param>
    ''' <param name="entityID">ID на изделието</param>
    ''' <param name="price">Цена</param>
    ''' <returns></returns>
    Public Shared Function UpdatePrurchasePrice(partnersID As Integer, currencyID As String, entityID As String, price As Decimal, vendorCode As String, vendorDescription As String) As String
        ' Returns "no_price_list", "price_updated" or "price_added". vendorCode and
        ' vendorDescription are stored only when a new row is inserted.
        Dim SQLUpdate = "UPDATE PriceList2Component SET Price=@PARAM1 WHERE ID=@PARAM0"
        Dim SQLInsert = "INSERT INTO PriceList2Component(ComponentID, EntityType, FolderID, PriceListID, Price, PartnerComponentCode, PartnerComponentDescription)
VALUES(@PARAM0, 'Comp', @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5)"
        ' Looks for an active (Status=1) price list header of type P or C for this supplier and
        ' currency.
        Dim sql = "SELECT TOP 1 h.ID FROM PriceListHeader h
WHERE h.Status=1 
AND h.Type IN ('P', 'C') 
AND h.Currency=@PARAM1
AND h.PartnersID=@PARAM0"
        Dim PriceListID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, partnersID, currencyID))
        ' A non-positive ID means that no matching header was found.
        If PriceListID <= 0 Then
            Return "no_price_list"
        End If

        sql = "
SELECT TOP 1 p2c.ID FROM PriceList2Component p2c
WHERE p2c.PriceListID=@PARAM0 
AND p2c.ComponentID=@PARAM1"
        Dim Price2ComponentID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, PriceListID, entityID))
        ' When the component already has a row in that list, only its Price changes.
        If Price2ComponentID > 0 Then
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQLUpdate, Price2ComponentID, price)
            Return "price_updated"
        End If
        ' A new row needs a folder within the price list, which the helper picks from the
        ' component and the list.
        Dim FolderID = CommonDAL.FindPriceListFolder_Dravovex(entityID, PriceListID)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQLInsert, entityID, FolderID, PriceListID, price, vendorCode, vendorDescription)
        Return "price_added"
    End Function

    ''' <summary>
    ''' Subtracts the entered value from the discount percent of each selected price rule, all in
    ''' one transaction.
    ''' </summary>
    Public Shared Function UpdatePricesCorrections(data As ActionData) As Boolean
        If data.SelectedRows.Count = 0 Then
            MessageBox.Show("Няма избрани ценови правила.", "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Dim o = New ParamPrompt
        Dim prm = New Parameter(Of Decimal) With {
            .Prompt = "Промяна на отстъпката %",
            .Mandatory = True
        }
        o.Parameters.Add(prm)
        If o.ShowDialog() <> DialogResult.OK Then
            Return False
        End If
        If MessageBox.Show($"Сигурни ли сте, че желаете да промените отстъпката на {data.SelectedRows.Count} ценови правила с {prm.Value}%",
            "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return False
        End If
        Try
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            ' Rows with a NULL CorrectionPerCent are excluded by the WHERE clause, so they stay
            ' NULL. For example, -10 with an entered value of 5 becomes -15.
            Dim SQL As String = "UPDATE d SET CorrectionPerCent=ISNULL(d.CorrectionPerCent, 0)-@PARAM1 FROM PriceProfileDetail d WHERE d.ID=@PARAM0 AND d.CorrectionPerCent IS NOT NULL"
            For Each DataRowView In data.SelectedRows
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(SQL, DataRowView("ID"), prm.Value)
            Next
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
            MessageBox.Show("Отстъпките бяха променени успешно!",
                "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Any failed row undoes every row, and the error is shown to the user.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.ShowErr(ex, "")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the sale price of a component in a price group, converted to the requested currency.
    ''' It returns 0 when no header yields a positive price.
    ''' </summary>
    Public Shared Function FindComponentPriceInGroup(priceGroupID As Integer, componentID As String, currency As String, [date] As Date, direct As Boolean) As Double
        Dim dt As DataTable
        Using MSHH = MSSqlHelper.CreateInstance()
            ' When direct is False, the price of the component's group substitute is tried first.
            ' The recursive call passes True, so substitution goes only one level deep.
            If Not direct Then
                Dim group = CommonDAL.GetComponentPriceGroup(MSHH, componentID, 300)
                If Not String.IsNullOrEmpty(group) Then
                    Dim dtComp = MSHH.LoadDataTable("SELECT ID, UnitCode FROM Component WHERE ID=@PARAM0", False, group)
                    If dtComp.Rows.Count > 0 Then
                        Dim SubPrice = FindComponentPriceInGroup(priceGroupID, CStr(dtComp.Rows(0)("ID")), currency, [date], True)
                        If SubPrice > 0 Then
                            'сетваме цена в зависимост от мерната единица на избраното изделие и тази на подменното
                            Dim dtComp2 = MSHH.LoadDataTable("SELECT LENGTH, NET_WEIGHT, UnitCode FROM vComponentWithAttributes WHERE ID=@PARAM0", False, componentID)
                            If dtComp2.Rows.Count = 1 Then
                                ' The unit codes are compared as text without regard to case. When
                                ' the units match, the substitute's price is used unchanged.
                                If dtComp2.Rows(0)("UnitCode") = dtComp.Rows(0)("UnitCode") Then
                                    Return SubPrice
                                ElseIf dtComp2.Rows(0)("UnitCode") = "бр" Then
                                    'изчисляваме цената
                                    If dtComp.Rows(0)("UnitCode") = "kg" AndAlso CommonRes.GetDbl(dtComp2.Rows(0)("NET_WEIGHT")) > 0 Then
                                        ' A component priced per piece takes a per-kg substitute
                                        ' price times its net weight. For example, 3.5 per kg
                                        ' times a weight of 2 gives 7.
                                        Return SubPrice * CommonRes.GetDbl(dtComp2.Rows(0)("NET_WEIGHT"))
                                    ElseIf dtComp.Rows(0)("UnitCode") = "m" AndAlso CommonRes.GetDbl(dtComp2.Rows(0)("LENGTH")) > 0 Then
                                        Return SubPrice * CommonRes.GetDbl(dtComp2.Rows(0)("LENGTH"))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Loads the active sale headers (type S) of the group, with the requested currency
            ' listed first. A priceGroupID of 0 also matches headers with no group. CurrencyRate
            ' is the header-to-BGN rate, using BGNRate when it is set, times the
            ' BGN-to-requested-currency rate.
            dt = MSHH.LoadDataTableFromCache("SELECT h.*, 
isnull(h.BGNRate, exact.fCurrencyRate(h.Currency, 'BGN', @PARAM2)) * exact.fCurrencyRate('BGN', @PARAM1, @PARAM2) AS CurrencyRate FROM PriceListHeader h
WHERE isnull(PriceGroupID,0)=@PARAM0
AND h.Type='S'
AND h.Status=1
ORDER BY CASE WHEN h.Currency=@PARAM1 THEN 0 ELSE 1 END", 300, priceGroupID, currency, [date])
            Dim v As Double
            ' The first header that gives a positive unit price wins. No other headers are tried
            ' after it.
            For Each hdr As DataRow In dt.Rows
                v = PriceHelper.FindComponentUnitPrice(MSHH, CInt(hdr("ID")), componentID, [date], False, False, False)
                If v > 0 Then
                    If CommonRes.GetStr(hdr("Currency")) <> currency Then
                        ' When converting into BGN, a header's own positive BGNRate takes
                        ' precedence over the computed rate.
                        If CommonRes.GetDbl(hdr("BGNRate")) > 0 AndAlso currency = "BGN" Then
                            v *= CommonRes.GetDbl(hdr("BGNRate"))
                        Else
                            v *= CommonRes.GetDbl(hdr("CurrencyRate"))
                        End If
                    End If
                    Return v
                End If
            Next
        End Using
    End Function

    ''' <summary>
    ''' Returns "ship" or "mfg" only when the user holds exactly one of the two schedule roles. With
    ''' both roles or neither, it returns Nothing.
    ''' </summary>
    Public Shared Function DefaultScheduleType() As String
        Dim isShipOper = CommonRes.CurrentUser.IsInRole("SHIP_SCHEDULE_OPER", False)
        Dim isMfgOper = CommonRes.CurrentUser.IsInRole("MFG_SCHEDULE_OPER", False)
        If isShipOper AndAlso Not isMfgOper Then
            Return "ship"
        ElseIf isMfgOper AndAlso Not isShipOper Then
            Return "mfg"
        Else
            Return Nothing
        End If
    End Function
End Class
