' Classifies selected SKUs into ABCD/XYZ status and a lifecycle category, stops selected products,
' and rebuilds attribute-level opening balances in GLYearEntity for a given date.
' SKUStatusInitialisation derives status and category dates per row, then writes them to Component
' and appends a row to SKUStatusLog. UpdateSKUStatusRep runs inside one GlobalMSSqlHelper
' transaction: component rows share a single ComponentOrder, while material and instrument rows
' are updated directly. GenerateDimensionsBegSld collects the attribute keys of each account and
' uses AttrKeyAllSubsets and AfterSep to expand and parse those keys before inserting balances.
' Option Compare Text makes the = and <> string tests in this file case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports System.ServiceModel
Imports Renci.SshNet.Common
Imports RKbaseCommon.CommonRes

Imports RKbaseCommon.DimensionHelper
Imports RKbaseCommon.MSSqlHelper
Imports RKbaseCommon
Imports RKbaseControlLib
Imports System.Data.SqlTypes
Imports RKbaseFiscDev

Partial Public Class TelrariaCommon

    Public Shared Function SKUStatusInitialisation(ByVal actionData As ActionData) As Boolean

        Dim MeasureUnitID As String
        ' ToDate is the reference date for the three-year windows below and is also stored as the
        ' log's ChangeDate.
        Dim ToDate = CDate(actionData.GetParameter("ToDate").GetValue)
        Dim StockQty As Decimal
        Dim StockValLocal As Decimal
        Dim StockValPrime As Decimal
        Dim FirstEntry As DateTime
        Dim SKUStatusABCD As String
        Dim SKUStatusXYZ As String
        Dim SKU As String
        Dim strUpdateSKU As String =
        "UPDATE Component SET SKUStatusABCD=@PARAM1,SKUStatusXYZ=@PARAM2,PLCCategoryID=@PARAM3,
        PLCReasonCode=@PARAM4,PLCCategoryStartDate=@PARAM5,PLCCategoryEndDate=@PARAM6 WHERE ID=@PARAM0"
        Dim strInsertSKUStatusLog As String =
        "INSERT INTO [exact].[SKUStatusLog]
           ([SKUID],[ChangeDate],[OldSKUStatusXYZ],[OldSKUStatusABCD],[OldPLCCategoryID],[OldPLCReasonCode],[OldPLCCategoryStartDate]
            ,[OldPLCCategoryEndDate],[NewSKUStatusABCD],[NewSKUStatusXYZ],[NewPLCCategoryID],[NewPLCReasonCode],[NewPLCCategoryStartDate],
            [NewPLCCategoryEndDate],[CreatedOn],[CreatedBy])
            VALUES (@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5,@PARAM6,@PARAM7,@PARAM8,@PARAM9,@PARAM10,
            @PARAM11,@PARAM12,@PARAM13,@PARAM14,@PARAM15)"

        Dim PLCCategoryID As String
        Dim PLCReasonCode As String
        Dim PLCCategoryDate As DateTime
        Dim PLCCategoryEndDate As DateTime
        Dim MinDateOver3Y As Date

        Try
            ' No transaction wraps this loop, so rows written before an exception stay in the
            ' database.
            For Each Row As DataRowView In actionData.SelectedRows
                ' These values are reset for each row. SKUStatusXYZ and PLCCategoryID need no
                ' reset because every branch assigns them, but the end date and reason code are
                ' only set in some branches.
                SKUStatusABCD = ""
                PLCReasonCode = Nothing
                PLCCategoryEndDate = Date.MinValue

                ' FlagN rows get status N in both dimensions. The category start then comes from
                ' CreatedOn (FlagN0 = 1), FirstReceipt (never consumed) or FirstConsume, and the
                ' end is one year later unless the start is empty.
                If GetStr(Row("FlagN")) = "N" Then
                    SKUStatusABCD = "N"
                    SKUStatusXYZ = "N"
                    If GetInt(Row("FlagN0")) = 1 Then
                        PLCCategoryID = "0201"
                        PLCCategoryDate = GetDate(Row("CreatedOn")).Date
                        PLCCategoryEndDate = If(PLCCategoryDate <> Date.MinValue, PLCCategoryDate.AddYears(1), Date.MinValue)
                    Else
                        If GetDate(Row("FirstConsume")) = Date.MinValue Then
                            PLCCategoryID = "0202"
                            PLCCategoryDate = GetDate(Row("FirstReceipt")).Date
                            PLCCategoryEndDate = If(PLCCategoryDate <> Date.MinValue, PLCCategoryDate.AddYears(1), Date.MinValue)
                        Else
                            PLCCategoryID = "0301"
                            PLCCategoryDate = GetDate(Row("FirstConsume")).Date
                            PLCCategoryEndDate = If(PLCCategoryDate <> Date.MinValue, PLCCategoryDate.AddYears(1), Date.MinValue)
                        End If
                    End If

                ElseIf GetStr(Row("StatisticABCD")) <> "D" Then
                    SKUStatusABCD = GetStr(Row("StatisticABCD"))
                    SKUStatusXYZ = GetStr(Row("StatisticXYZ"))
                    ' A product first consumed within three years of ToDate gets 0302. For
                    ' example, a FirstConsume two years before ToDate gives a start one year after
                    ' FirstConsume and an end four years after it. Older or never-consumed
                    ' products fall to 0303.
                    If GetDate(Row("FirstConsume")) > (ToDate.AddYears(-3)) Then
                        PLCCategoryID = "0302"
                        PLCCategoryDate = GetDate(Row("FirstConsume")).Date.AddYears(1)
                        PLCCategoryEndDate = PLCCategoryDate.AddYears(3)
                    Else
                        PLCCategoryID = "0303"
                        ' A missing FirstConsume keeps the start at Date.MinValue instead of
                        ' shifting the empty date. No end date is set here, so it stays MinValue.
                        PLCCategoryDate = If(GetDate(Row("FirstConsume")) <> Date.MinValue, GetDate(Row("FirstConsume")).Date.AddYears(3), Date.MinValue)
                    End If

                Else
                    ' For D-class rows, consumption within the last three years keeps the
                    ' statistic classes with 0303. Otherwise the ABCD status becomes S with
                    ' category 0401, reason 07 and a start of ToDate.
                    If GetDate(Row("LastConsume")) > ToDate.AddYears(-3) Then
                        SKUStatusABCD = GetStr(Row("StatisticABCD"))
                        SKUStatusXYZ = GetStr(Row("StatisticXYZ"))
                        PLCCategoryID = "0303"
                        PLCCategoryDate = GetDate(Row("FirstConsume")).Date.AddYears(3)
                    Else
                        SKUStatusABCD = "S"
                        SKUStatusXYZ = GetStr(Row("StatisticXYZ"))
                        PLCCategoryID = "0401"
                        PLCReasonCode = "07"
                        PLCCategoryDate = ToDate
                    End If
                End If

                ' With Option Compare Text, Nothing compares equal to an empty string. A row whose
                ' StatisticABCD is blank therefore ends with an empty status and is skipped
                ' without any write.
                If SKUStatusABCD = Nothing Then Continue For

                ' Arguments bind positionally to @PARAM0..@PARAM6, so SKUID must come first to
                ' match the WHERE clause.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strUpdateSKU, Row("SKUID"), SKUStatusABCD, SKUStatusXYZ, PLCCategoryID, PLCReasonCode, PLCCategoryDate, PLCCategoryEndDate)
                ' The Old* columns are written as DBNull, so this log row holds only the newly
                ' assigned values. CreatedOn uses the server clock, not ToDate.
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(strInsertSKUStatusLog, Row("SKUID"), ToDate, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, SKUStatusABCD, SKUStatusXYZ, PLCCategoryID, PLCReasonCode, PLCCategoryDate, PLCCategoryEndDate, GetServerDate, CommonRes.CurrentUser.EmployeeID)

            Next

            ' True is returned only after every selected row has been processed without an
            ' exception.
            Return True

        Catch ex As Exception
            ErrHandler.LogErr(ex)

        End Try

        ' Nothing converts to False for a Boolean result, so callers receive False after an error.
        Return Nothing

    End Function

    Public Shared Function UpdateSKUStatus(ByVal data As List(Of DataRowView)) As Boolean

        Return Nothing

    End Function

    Public Shared Function UpdateSKUStatusRep(ByVal actionData As ActionData) As Boolean

        Dim prompt As ParamPrompt
        Dim param1 As Parameter(Of String)
        Dim param2 As Parameter(Of String)
        Dim param3 As Parameter(Of Date)
        Dim _dsMan As RKbaseDSManager
        Dim _compOrderCreated As Boolean
        Dim rowCompRel As DataRow
        Dim counterChangedSKU As Integer

        ' An empty selection shows a message and returns Nothing, which the Boolean result turns
        ' into False.
        If actionData.SelectedRows.Count = 0 Then
            MsgBox("Моля изберете един или повече продукти.", MsgBoxStyle.OkOnly, "DraroVo")
            Return Nothing
        End If

        prompt = New ParamPrompt
        prompt.Text = "PLC Status update"
        param1 = New Parameter(Of String)("New PLC CategoryID", PromptType.DropDown_List)
        param1.DropDownItems.Add(New DropDownItem("0101", "0101 – Prototype"))
        param1.DropDownItems.Add(New DropDownItem("0201", "0201 – Industrialisation – Defining strategy"))
        param1.DropDownItems.Add(New DropDownItem("0202", "0202 – Industrialisation – Preparation for ramp-up"))
        param1.DropDownItems.Add(New DropDownItem("0301", "0301 – Active – Introduction"))
        param1.DropDownItems.Add(New DropDownItem("0302", "0302 – Active – Ramp-up"))
        param1.DropDownItems.Add(New DropDownItem("0303", "0303 – Active – Mature"))
        param1.DropDownItems.Add(New DropDownItem("0401", "0401 – Discontinued – Transition to phase out"))
        param1.DropDownItems.Add(New DropDownItem("0402", "0402 – Discontinued – Spare part"))
        param1.DropDownItems.Add(New DropDownItem("0403", "0403 – Discontinued – Phase out"))
        param1.DropDownItems.Add(New DropDownItem("0501", "0501 – Obsolete – Fail to meet legal standards"))
        param1.DropDownItems.Add(New DropDownItem("0502", "0502 – Obsolete – Fail to meet environmental standards"))
        param1.DropDownItems.Add(New DropDownItem("0503", "0503 – Obsolete – Fail to meet quality standards"))
        param1.DropDownItems.Add(New DropDownItem("0504", "0504 – Obsolete – Outdated technical standards"))
        param1.DropDownItems.Add(New DropDownItem("0505", "0505 – Obsolete – Require outdated Or inefficient product technology"))
        param1.DropDownItems.Add(New DropDownItem("0506", "0506 – Obsolete – Out of style/fashion"))
        param1.DropDownItems.Add(New DropDownItem("0507", "0507 – Obsolete – Not useable Or sellable due to other reasons"))
        param1.DropDownItems.Add(New DropDownItem("0601", "0601 – Inactive "))
        prompt.Parameters.Add(param1)

        param2 = New Parameter(Of String)("Reason code", PromptType.DropDown_List)
        param2.DropDownItems.Add(New DropDownItem("1", "I"))
        prompt.Parameters.Add(param2)
        param3 = New Parameter(Of Date)("Expected End date", PromptType.DateOnly)
        prompt.Parameters.Add(param3)

        ' Any answer other than Yes aborts before the transaction starts, so nothing is written.
        If MsgBox("Ще бъде създадена заповед за спиране на избраните продукти. Сигурни ли сте, че желаете да продължите?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or vbCritical, "DraroVo") <> vbYes Then
            Return False
        End If

        Try

            ' The transaction opens before the data-set manager is created, because the manager is
            ' handed this same connection and transaction. The order save and the direct UPDATEs
            ' therefore commit or roll back together.
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

            _dsMan = New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)

            For Each Row As DataRowView In actionData.SelectedRows

                If GetStr(Row("EntityType")) = "Comp" Then

                    ' The first Comp row becomes the ComponentOrder header, using its ClassID as
                    ' ComponentID. Each later Comp row adds a CompOrderRelatedComp row to the same
                    ' order. With three Comp rows selected, that gives one header plus two related
                    ' rows.
                    If Not _compOrderCreated Then 'Create one instance of ComponentOrder    

                        _dsMan.Init("DMS", "ComponentOrder", New CommonCalcs)

                        _dsMan.LoadRecord(0, True) 'New Record with KeyVAl = 0
                        _dsMan.AddNew(False) 'Създаваме нов "празен" запис в кеша, изпращаме False, за да не става Post на записа
                        ' Each SafeSet writes a value into row 0 of the ComponentOrder table of
                        ' the cached record created above. The four department approval flags all
                        ' start as N.
                        _dsMan.DS.SafeSet("Stop", "ComponentOrder", "Type", 0)
                        _dsMan.DS.SafeSet(Row("ClassID"), "ComponentOrder", "ComponentID", 0)
                        _dsMan.DS.SafeSet(CommonRes.CurrentUser.EmployeeID, "ComponentOrder", "VerifiedBy", 0)
                        _dsMan.DS.SafeSet("Спиране на продукти без движение от справка", "ComponentOrder", "Notes", 0)
                        _dsMan.DS.SafeSet("N", "ComponentOrder", "ProductionDeptAppr", 0)
                        _dsMan.DS.SafeSet("N", "ComponentOrder", "EconomyDeptAppr", 0)
                        _dsMan.DS.SafeSet("N", "ComponentOrder", "QualityDeptAppr", 0)
                        _dsMan.DS.SafeSet("N", "ComponentOrder", "SalesDeptAppr", 0)
                        _compOrderCreated = True

                    Else 'створяваме нов запис в CompOrderRelatedComp
                        rowCompRel = CType(_dsMan.DS, DataSet).Tables("CompOrderRelatedComp").NewRow
                        rowCompRel("ComponentID") = Row("ClassID")
                        CType(_dsMan.DS, DataSet).Tables("CompOrderRelatedComp").Rows.Add(rowCompRel)

                    End If

                ElseIf GetStr(Row("EntityType")) = "Matl" Then

                    ' Materials, instruments and MIns rows skip the order. They set
                    ' Component.Status to '2' directly and write a change-log entry tagged with
                    ' their entity type.
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", Row("ClassID"))
                    InsertIntoLogChangesInProd(Row("ClassID"), "Matl", "Stop")

                ElseIf GetStr(Row("EntityType")) = "Inst" Then

                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", Row("ClassID"))
                    InsertIntoLogChangesInProd(Row("ClassID"), "Inst", "Stop")

                ElseIf GetStr(Row("EntityType")) = "MIns" Then

                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE Component SET Status='2' WHERE ID=@PARAM0", Row("ClassID"))
                    InsertIntoLogChangesInProd(Row("ClassID"), "MIns", "Stop")

                End If
                ' The counter rises for every selected row, including rows whose EntityType
                ' matches none of the branches, so the final message counts all of them.
                counterChangedSKU += 1
            Next

            ' Saving only when a header exists avoids saving an empty order when no Comp rows were
            ' selected.
            If _compOrderCreated Then _dsMan.Save()

            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()

            MsgBox("Бяха спряни " & counterChangedSKU & " продукта.", MsgBoxStyle.OkOnly, "DraroVo")

            Return True

        Catch ex As Exception
            ' Rolling back undoes both the order save and any direct status updates already
            ' executed in this transaction.
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.LogErr(ex)
            Return False

        End Try

    End Function

    Public Shared Function GenerateDimensionsBegSld(ToDate As Date, parentForm As Form) As Boolean
        Dim strSQL As String
        Dim strsql1 As String
        Dim strSQLIns As String
        Dim tblAccountSums As DataTable
        Dim tblAccountSums1 As DataTable
        Dim accountKey As String
        Dim accountSaldoD As Double
        Dim accountSaldoF As Double
        Dim accountSaldoD0 As Decimal
        Dim accountSaldoF0 As Decimal
        Dim amtD As Decimal
        Dim amtF As Decimal
        Dim amtAttrD As Decimal
        Dim amtAttrF As Decimal
        Dim MatKey As String
        Dim sklad As String
        Dim expland As String
        Dim attrKeyList As List(Of String)
        Dim materialDataRow As DataRow
        Dim attrDataRow As DataRow
        Dim dataRows As Integer
        Dim _allValuesMap As New Dictionary(Of String, String)
        ' Balances stored at this closed-period date are the starting point. Journal lines dated
        ' from the next day through ToDate are then examined for new attribute keys.
        Dim oldPeriodEndDate = CompanyAccInfo.ClosedPeriodDim(1)

        Dim progress As New frmProgressForm
        progress.CancelButtonVisible = False
        ' Maximum stays 0 until the number of accounts to process is known.
        progress.Maximum = 0
        progress.Message = "Обработка на данните моля изчакайте..."
        Try
        progress.Show(parentForm)
        Application.DoEvents()

        Dim CompanyID = 1

        ' Attribute-level rows for ToDate are deleted first so a rerun does not duplicate them.
        ' Rows with a null AttrKey are left untouched.
        GlobalMSSqlHelper.ExecuteNonQuery("delete from GLYearEntity where Date=@PARAM0 and AttrKey is not null and isnull(CompanyID,1)=@PARAM1", ToDate, CompanyID)

        ' The accounts are the union of two sets: accounts that already have attribute balances at
        ' the closed-period date (@PARAM0, @PARAM3), and accounts with attributed, non-rejected
        ' journal lines in the open period (@PARAM1 to @PARAM2).
        strSQL = "select distinct AccountKey from GLYearEntity where Date=@PARAM0 and AttrKey is not null and isnull(CompanyID,1)=@PARAM3
                union select distinct AccountKey from GlJournalDetail d join GlJournalHeader h on h.ID=d.GLJournalHeaderID
                join GLJournalDetailAttr a on d.ID=a.GLJournalDetailID 
                where isnull(h.Rejected,0)=0 and h.Date between @PARAM1 and @PARAM2 order by 1"

        tblAccountSums1 = GlobalMSSqlHelper.LoadDataTable(strSQL, False, oldPeriodEndDate, oldPeriodEndDate.AddDays(1), ToDate, CompanyID)

        strSQL = "select distinct AttrKey from GlYearEntity where Date=@PARAM1 and AccountKey=@PARAM0 and AttrKey is not null and isnull(CompanyID,1)=@PARAM2 order by 1"
        ' Keys come from the journal's attribute function, plus one AD_ENTITY,<EntityID> key for
        ' each line that carries an entity.
        strsql1 = "select distinct exact.fDimensionAttrKey(v.ID) as AttrKey from (select distinct d.ID 
                from GLJournalHeader h join GLJournalDetail d on h.ID=d.GLJournalHeaderID 
                join GLJournalDetailAttr a on d.ID=a.GLJournalDetailID 
                where d.AccountKey=@PARAM0 and h.Date between @PARAM1 and @PARAM2 and isnull(h.Rejected,0)=0) v 
                union
                select distinct 'AD_ENTITY,'+d.EntityID 
                from GLJournalHeader h join GLJournalDetail d on h.ID=d.GLJournalHeaderID 
                join GLJournalDetailAttr a on d.ID=a.GLJournalDetailID 
                where d.AccountKey=@PARAM0 
                and d.EntityID is not null and h.Date between @PARAM1 and @PARAM2 and isnull(h.Rejected,0)=0"

        strSQLIns = "insert into GLYearEntity (Date,AccountKey,EntityID,AmountBal,QtyBal,AttrKey,CompanyID) values(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5,@PARAM6)"

        progress.Maximum = tblAccountSums1.Rows.Count

        Dim isFirstRowOfAccount As Boolean
        Dim calcAttrsStr As String
        Dim addEntity As String


        progress.TopMost = False

        For Each dataRow As DataRow In tblAccountSums1.Rows

            progress.Value += 1
            progress.Message = "Обработка на данните моля изчакайте... " & GetStr(dataRow("AccountKey"))
            Application.DoEvents()

            accountKey = GetStr(dataRow("AccountKey"))

            ' Accounts starting with 6 are skipped except 613 and 6110-080003, and accounts
            ' starting with 7 are skipped except 704 and 751. For example, 6120 is skipped and
            ' 6130 is kept.
            If accountKey.StartsWith("6") _
                 AndAlso Not accountKey.StartsWith("613") _
                 AndAlso Not accountKey.StartsWith("6110-080003") Then
                Continue For
            ElseIf accountKey.StartsWith("7") _
                 AndAlso Not accountKey.StartsWith("704") _
                 AndAlso Not accountKey.StartsWith("751") Then
                Continue For
            End If

            isFirstRowOfAccount = True

            ' The map is cleared for each account and acts as a set, so each attribute key is
            ' balanced only once per account.
            _allValuesMap.Clear()

            tblAccountSums = GlobalMSSqlHelper.LoadDataTable(strSQL, False, dataRow("AccountKey"), oldPeriodEndDate, CompanyID)

            For Each dataRowAttrs As DataRow In tblAccountSums.Rows

                ' Plain Add suffices here because the query returns distinct, non-null keys.
                _allValuesMap.Add(GetStr(dataRowAttrs("AttrKey")), GetStr(dataRowAttrs("AttrKey")))

            Next

            tblAccountSums = GlobalMSSqlHelper.LoadDataTable(strsql1, False, dataRow("AccountKey"), oldPeriodEndDate.AddDays(1), ToDate)

            For Each dataRowAttrs As DataRow In tblAccountSums.Rows

                ' Each journal key is expanded into all of its attribute combinations, so partial
                ' combinations also receive their own balance rows.
                attrKeyList = AttrKeyAllSubsets(CStr(dataRowAttrs("AttrKey")))

                For Each attrKey In attrKeyList

                    If Not _allValuesMap.ContainsKey(attrKey) Then _allValuesMap.Add(attrKey, attrKey)

                Next

            Next


            For Each key In _allValuesMap.Keys

                Application.DoEvents()

                accountSaldoD = 0
                accountSaldoF = 0

                Dim arrAttr() As String = key.Split("|"c)

                ' For 302/303/304 accounts, only single-element AD_ENTITY keys are processed, and
                ' only when the entity's material account equals this account. All other keys
                ' produce nothing.
                If accountKey.StartsWith("302") OrElse accountKey.StartsWith("303") OrElse accountKey.StartsWith("304") Then

                    If arrAttr.Length = 1 AndAlso arrAttr(0).StartsWith("AD_ENTITY") Then
                        addEntity = AfterSep(arrAttr(0), ",")

                        MatKey = GetEntityMaterialKey(CommonDAL.GetEntityType(addEntity), addEntity, 1)

                        If accountKey = MatKey Then
                            'account & AD_ENTITY & Valuta

                            AccountDAL.AccountSaldo(accountKey, addEntity, ToDate, accountSaldoD, accountSaldoF, True, CompanyID)
                            ' A balance is written when the amount's absolute value is at least
                            ' 0.01 or the currency figure's absolute value exceeds 0.001. For
                            ' example, amounts of 0.004 and 0.002 are still written because 0.002
                            ' > 0.001.
                            If ExternalFunc.afABS(accountSaldoD) >= 0.01 OrElse ExternalFunc.afABS(accountSaldoF) > 0.001 Then
                                GlobalMSSqlHelper.ExecuteNonQuery(strSQLIns, ToDate, accountKey, addEntity, accountSaldoD, accountSaldoF, key, CompanyID)
                            End If

                            ' COM is chosen for 3020-12, 3020-13, 3020-15 and 304 accounts other
                            ' than 3041, and MAN for the rest. So 3045 gives COM and 3041 gives
                            ' MAN.
                            If accountKey.StartsWith("3020-12") OrElse accountKey.StartsWith("3020-13") OrElse accountKey.StartsWith("3020-15") _
                            OrElse (accountKey.StartsWith("304") AndAlso Not accountKey.StartsWith("3041")) Then
                                calcAttrsStr = "COM"
                            Else
                                calcAttrsStr = "MAN"
                            End If

                            addEntity = key & "|AD_UNIT," & calcAttrsStr


                            If ExternalFunc.afABS(accountSaldoD) >= 0.01 OrElse ExternalFunc.afABS(accountSaldoF) > 0.001 Then
                                ' This row reuses the entity balance from above but stores no
                                ' EntityID. Instead the key is extended with the AD_UNIT suffix.
                                GlobalMSSqlHelper.ExecuteNonQuery(strSQLIns, ToDate, accountKey, Nothing, accountSaldoD, accountSaldoF, addEntity, CompanyID)
                            End If

                            ' The account-wide AD_UNIT balance, calculated without any entity or
                            ' dimension filter, is inserted once per account, on the first
                            ' matching key.
                            If isFirstRowOfAccount = True Then
                                addEntity = "AD_UNIT," & calcAttrsStr

                                AccountDAL.AccountSaldo(accountKey, ToDate, accountSaldoD, accountSaldoF, True, CompanyID, Nothing)
                                If ExternalFunc.afABS(accountSaldoD) >= 0.01 OrElse ExternalFunc.afABS(accountSaldoF) > 0.001 Then
                                    GlobalMSSqlHelper.ExecuteNonQuery(strSQLIns, ToDate, accountKey, Nothing, accountSaldoD, accountSaldoF, addEntity, CompanyID)
                                End If
                                isFirstRowOfAccount = False
                            End If

                        End If

                    End If

                ElseIf accountKey.StartsWith("4111") Then
                    ' For 4111 accounts, only the first key triggers work: it writes one
                    ' account-wide AD_UNIT,COM row, and later keys do nothing.
                    If isFirstRowOfAccount = True Then
                        addEntity = "AD_UNIT,COM"

                        AccountDAL.AccountSaldo(accountKey, ToDate, accountSaldoD, accountSaldoF, True, CompanyID, Nothing)
                        If ExternalFunc.afABS(accountSaldoD) >= 0.01 OrElse ExternalFunc.afABS(accountSaldoF) > 0.001 Then
                            GlobalMSSqlHelper.ExecuteNonQuery(strSQLIns, ToDate, accountKey, Nothing, accountSaldoD, accountSaldoF, addEntity, CompanyID)
                        End If
                        isFirstRowOfAccount = False
                    End If

                ElseIf accountKey.StartsWith("4114") OrElse accountKey.StartsWith("4014") Then
                    ' 4114 and 4014 accounts are handled like 4111, except that they are tagged
                    ' AD_UNIT,MAN.
                    If isFirstRowOfAccount = True Then
                        addEntity = "AD_UNIT,MAN"

                        AccountDAL.AccountSaldo(accountKey, ToDate, accountSaldoD, accountSaldoF, True, CompanyID, Nothing)
                        If ExternalFunc.afABS(accountSaldoD) >= 0.01 OrElse ExternalFunc.afABS(accountSaldoF) > 0.001 Then
                            GlobalMSSqlHelper.ExecuteNonQuery(strSQLIns, ToDate, accountKey, Nothing, accountSaldoD, accountSaldoF, addEntity, CompanyID)
                        End If
                        isFirstRowOfAccount = False
                    End If

                Else

                    ' All other accounts get one balance per key, filtered by the dimension
                    ' dictionary built from that key.
                    AccountDAL.AccountSaldo(accountKey, ToDate, accountSaldoD, accountSaldoF, True, CompanyID, GetDimensionsDictionary(key))
                    If ExternalFunc.afABS(accountSaldoD) >= 0.01 OrElse ExternalFunc.afABS(accountSaldoF) > 0.001 Then
                        GlobalMSSqlHelper.ExecuteNonQuery(strSQLIns, ToDate, accountKey, Nothing, accountSaldoD, accountSaldoF, key, CompanyID)
                    End If

                End If

            Next

        Next dataRow
        Return True
        Finally
            ' Closing in Finally removes the progress form even when a query throws.
            progress.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the text after the first occurrence of sep, assuming sep is one character. "A,B"
    ''' gives "B", "A," gives an empty string, and a source without sep comes back unchanged.
    ''' </summary>
    Public Shared Function AfterSep(source As String, sep As String) As String
        Dim sepPos As Integer = source.IndexOf(sep)

        If sepPos >= 0 And sepPos < source.Length - 1 Then
            Return source.Substring(sepPos + 1)
        Else
            If sepPos >= 0 Then
                Return ""
            Else
                Return source
            End If
        End If
    End Function

    ' This method assembles all subset strings of AttrKey string (separated by | symbol)
    ' We proceed from the bin number, built of 0 and 1. 
    'This number has as many digits as elements of the original set. 
    'The bin numbers of that length run from 0 through 2^n - 1
    'for each number, the 1st Digit has the meaning, whether we have to take the 1st element
    'if 1st Digit = 0 then we proceed with the next digit
    'if 1st Digit = 1 then we add the 1st element to the subset that we are assembling
    'The same procedures are performed for all the rest digits
    Public Shared Function AttrKeyAllSubsets(ByVal AttrKey As String) As List(Of String)

        ' Example: "A,1|B,2" yields "B,2" (j=1), "A,1" (j=2) and "A,1|B,2" (j=3). The first
        ' element corresponds to the highest bit.
        Dim allSubsets = New List(Of String)
        Dim subset, subset1, subsetVal, subsetAttr As String
        Dim array() As String = AttrKey.Split("|"c)

        Dim binValueCount As Integer = CInt(2 ^ (array.Length) - 1)

        For j As Integer = 0 To binValueCount

            subset = ""
            subset1 = ""

            For i As Integer = 0 To array.Length - 1

                'If the bit at position (array.Length-1-i) is 1 then take the element, else proceed to the next element of the original set.
                If (j And (1 << (array.Length - i - 1))) <> 0 Then
                    ' Empty elements, such as those from a doubled separator, are skipped.
                    If array(i) <> Nothing Then

                        ' The attribute name is the text before the comma. An element whose name
                        ' is already in the subset is not added, so "A,1|A,2" returns "A,2", "A,1"
                        ' and "A,1" again; duplicates are possible.
                        subsetAttr = array(i).Split(","c)(0)
                        If Not subset1.Contains(subsetAttr) Then
                            subset1 = subset1 & subset & array(i)
                            subset = "|" 'To the following values add | symbol
                        Else
                            subset1 = subset1 'If any value with that attribute (Attribute) exists

                        End If


                    End If
                End If


            Next
            ' j = 0 selects nothing and yields an empty string, which is not added, so at most 2^n
            ' - 1 strings are returned.
            If subset1 <> Nothing Then
                allSubsets.Add(subset1)

            End If

        Next

        Return allSubsets

    End Function

End Class
