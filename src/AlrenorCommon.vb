' Shared helpers for production, sales and purchasing screens. They build melt codes for
' containers from the order of a day's time cards, and let authorised users move a packing note's
' loading date while warning a department's staff. They also push positive unit prices into the
' manufacturing price list, post one-off year-opening adjustment journals, and turn a goods
' receipt into a supplier invoice. All database work goes through the global MSSqlHelper, and the
' record managers here are built on its connection and current transaction. Option Compare Text
' makes string comparisons in this file case-insensitive, so "mt" also matches "MT".
Option Compare Text

Imports RKbaseCommon
Imports RKbaseControlLib

Public Class AlrenorCommon
    Inherits TelrariaCommon

    ''' <summary>
    ''' Returns a melt code only for components whose LOT_CODE attribute is "MT"; every other
    ''' component gets an empty string.
    ''' </summary>
    Public Shared Function GetContainerCode(ByVal ComponentID As String, ByVal OperationDetailID As Long, ByVal TimeCardID As Integer, ByVal EndTime As Date) As String
        Dim rez As String = ""
        Dim lotCode As String, TimeCardID2 As Integer = Integer.MaxValue

        lotCode = CommonRes.GetStr(CommonDAL.GetComponentAttributeValue(ComponentID, "LOT_CODE"))
        If lotCode = "MT" Then
            ' A non-positive time card ID is replaced by Integer.MaxValue, so GetMeltCode counts
            ' every card of that day and operation and yields the next free letter.
            If TimeCardID > 0 Then
                TimeCardID2 = TimeCardID
            End If
            rez = GetMeltCode(EndTime.Date, OperationDetailID, TimeCardID2)
        End If

        Return rez
    End Function

    ''' <summary>
    ''' Builds the code from the day of year plus a letter for the card's position among that day's
    ''' cards. Example: day 45 with two earlier cards gives i = 3, Chr(67) = "C", so the result is
    ''' "45C".
    ''' </summary>
    Public Shared Function GetMeltCode(ByVal mfgDate As Date, ByVal operDetailID As Long, containerID As Integer) As String
        Dim strSql As String
        Dim i As Integer

        ' Only cards with a lower ID count, so the letter depends on ID order, not on end-time
        ' order within the day.
        strSql = "SELECT COUNT(*) FROM TimeCard WHERE CAST(EndTime AS date)=@PARAM0 AND OperationDetailID=@PARAM1 AND ID<@PARAM2"
        i = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper().ExecuteScalar(strSql, mfgDate, operDetailID, containerID)) + 1
        Return mfgDate.DayOfYear.ToString & Chr(64 + i)
    End Function

    ''' <summary>
    ''' Returns False only when the user answers No to the confirmation. Every other path ends at
    ''' Return True, including missing rights, a status outside NEW/APPR, a cancelled prompt and a
    ''' caught save error.
    ''' </summary>
    Public Shared Function ChangePNHDate(PackingNoteHeaderID As Integer, PackDate As Date, Status As String) As Boolean
        If (CommonRes.CurrentUser.IsAdmin() OrElse CommonRes.CurrentUser.IsInRole("CHANGE_PN_DATE", False)) AndAlso CommonRes.InList(Status, "NEW", "APPR") Then
            Dim f As New ParamPrompt
            f.HistoryVisible = False
            f.Text = "Промяна на датата на товарене"
            f.PromptText = "Заявка за заготовка № " & PackingNoteHeaderID & vbCrLf & "Стара дата: " & PackDate.ToString("dd.MM.yyyy")
            Dim dat As New Parameter(Of Date)
            dat.PromptType = PromptType.Date1
            dat.Prompt = "Нова дата:"
            f.Parameters.Add(dat)
            ' dat.Value <> Nothing rejects an unset date, because Nothing for Date is its default
            ' value.
            If f.ShowDialog() = DialogResult.OK And dat.Value <> Nothing Then
                If MsgBox(String.Format("Датата на товарене на Заявка за заготовка № {0} ше бъде сменена на {1}. " & vbCrLf & "Сигурни ли сте че желаете да продължите?", PackingNoteHeaderID, dat.Value.ToString("dd.MM.yyyy")), MsgBoxStyle.Question Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "DraroVo") = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                    ' The record is loaded and changed through the data-set manager, so the change
                    ' description travels with the saved record.
                    Dim dsm As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
                    dsm.Init("OrderProcessing", "PackingNote", New CommonCalcs)
                    dsm.LoadRecord(PackingNoteHeaderID, True)
                    dsm.DS.SafeSet(dat.Value, "PackingNoteHeader", "Date", 0)
                    dsm.DS.ChangeDescription = "PackingNotesReport_ChangePNHDate"

                    Try
                        ' The transaction is opened just before Save and committed right after it,
                        ' so a failed save is rolled back in the Catch.
                        dsm.Trans = MSSqlHelper.GlobalMSSqlHelper().BeginTransaction()
                        dsm.Save()
                        MSSqlHelper.GlobalMSSqlHelper().CommitTransaction()
                        ' Warnings are sent after the commit, to working employees of the
                        ' department whose ID is passed as the parameter. A failure here still
                        ' reaches the rollback call, although the date change is already
                        ' committed.
                        Dim users As DataTable = MSSqlHelper.GlobalMSSqlHelper().LoadDataTable("select d.EmployeeNo FROM DepartmentMOL d JOIN EmployeeMaster e ON d.EmployeeNo=e.EmployeeNo 
                        WHERE d.DepartmentID=@PARAM0 AND e.[Status]='Working'", False, 3002)
                        For Each dr As DataRow In users.Rows
                            WarningHelper.SendWarning(CommonDAL.WarningType.View, "PackingNote", "OrderProcessing", "PackingNoteHeader.ID", CommonRes.GetInt(dr("EmployeeNo")), 0, False, 0, String.Format("Променена е датата на товарене на Заявка за заготовка № {0}.", PackingNoteHeaderID), PackingNoteHeaderID)
                        Next
                    Catch ex As Exception
                        MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
                        ErrHandler.ShowErr(ex, "")
                    End Try
                Else
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Adds or updates prices in the price list named by the ManPriceList setting. With no selected
    ''' rows it returns False without prompting, because the empty branch leaves the default return
    ''' value.
    ''' </summary>
    Public Shared Function UpdateTimeCard(actionData As ActionData) As Boolean
        If actionData.Data.Count <= 0 Then
        ElseIf MessageBox.Show(String.Format("Сигурни ли сте, че желаете да добавите и актуализирате {0} изделия към производствената ценова листа?", actionData.Data.Count), "DraroVo", MessageBoxButtons.YesNo, MessageBoxIcon.Stop) <> Windows.Forms.DialogResult.Yes Then
            Return False
        Else
            Dim priceListID As Integer = CommonRes.SettingInt("ManPriceList"), inserted As Integer, updated As Integer
            Dim strSql As String, folderID As String
            Dim skippedNoPrices As Integer

            inserted = 0
            updated = 0
            skippedNoPrices = 0

            ' New price rows go into the price list's root folder, the one with no parent.
            strSql = "SELECT ID FROM PriceListFolders WHERE ParentID IS NULL AND PriceListID=@PARAM0"
            folderID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper().ExecuteScalar(strSql, priceListID))

            strSql = "SELECT count(*) FROM PriceList2Component p2c
WHERE p2c.ComponentID=@PARAM1 AND p2c.PriceListID=@PARAM0"
            For Each dr As DataRowView In actionData.Data
                ' Rows with a zero or negative PriceListUnitPrice are skipped and only counted.
                If CommonRes.GetDbl(dr("PriceListUnitPrice")) > 0 Then
                    ' An existing component row in this price list is updated in place; otherwise
                    ' a new "Comp" row is inserted, so each component ends up with one row per
                    ' list.
                    If CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper().ExecuteScalar(strSql, priceListID, dr("EntityID"))) > 0 Then
                        MSSqlHelper.GlobalMSSqlHelper().ExecuteNonQuery("UPDATE p2c SET p2c.Price=@PARAM2 FROM PriceList2Component p2c
WHERE p2c.ComponentID=@PARAM1 AND p2c.PriceListID=@PARAM0", priceListID, dr("EntityID"), CommonRes.GetDbl(dr("PriceListUnitPrice")))
                        updated += 1
                    Else
                        MSSqlHelper.GlobalMSSqlHelper().ExecuteNonQuery("INSERT INTO PriceList2Component(PriceListID, FolderID, ComponentID, EntityType, Price)
VALUES(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4)", priceListID, folderID, dr("EntityID"), "Comp", CommonRes.GetDbl(dr("PriceListUnitPrice")))
                        inserted += 1
                    End If
                Else
                    skippedNoPrices += 1
                End If
            Next
            Return True
        End If
    End Function

#Region "Adjustments"
    ''' <summary>
    ''' Posts one adjustment journal per group 1 to 4 from the _saldanew table. The first row of a
    ''' group credits its account, and each later row spreads its F7 amount over that account's
    ''' entity balances.
    ''' </summary>
    Public Shared Sub Adj2019_1()
        Dim dtAcc As DataTable, dtComp As DataTable
        Dim strSql As String
        Dim cnt As Integer
        Dim cnt2 As Integer
        Dim jh As JournalHeader
        Dim jd As JournalDetail
        Dim dat As Date = New Date(2019, 1, 2)
        strSql = "select * from GLYearEntity where AccountKey=@PARAM0 and Date='2018-12-31'"
        For j As Integer = 1 To 4
            cnt = 0
            ' Rows are read in No order because the first row of each group must create the
            ' journal header that later rows add to.
            dtAcc = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from dbo._saldanew where F8=@PARAM0 order by No", False, j)
            For Each dr As DataRow In dtAcc.Rows
                cnt += 1
                cnt2 = 0
                If cnt = 1 Then
                    jh = New JournalHeader("", Nothing, dat, "Изравняване 2019", "ADJ2019", "1")
                    jh.AddDetail(AccountHelper.CreditStr, dr("F2"), -dr("F7"), -dr("F6"), "", 0, "", Nothing)
                Else
                    Dim accKey As String = CommonRes.GetStr(dr("F2"))
                    dtComp = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, accKey)
                    If dtComp.Rows.Count > 0 Then
                        ' Each entity gets its share of F7 in proportion to its AmountBal, rounded
                        ' to 2 decimals. The last entity gets what is left, so the shares add up
                        ' to F7 exactly. Example: F7 = 100 over three equal balances gives 33.33,
                        ' 33.33 and 33.34.
                        Dim sum As Double = dtComp.Compute("sum([AmountBal])", ""), sumCur As Double = CommonRes.GetDbl(dr("F7")), val As Double
                        For Each dr1 As DataRow In dtComp.Rows
                            cnt2 += 1
                            If cnt2 < dtComp.Rows.Count Then
                                val = afRound(CommonRes.GetDbl(dr1("AmountBal")) / sum * CommonRes.GetDbl(dr("F7")), 2)
                                sumCur -= val
                                jh.AddDetail(AccountHelper.DebitStr, dr1("AccountKey"), -val, 0, "", 0, dr1("EntityID"), Nothing)
                            Else
                                jh.AddDetail(AccountHelper.DebitStr, dr1("AccountKey"), -sumCur, 0, "", 0, dr1("EntityID"), Nothing)
                            End If
                        Next
                    Else
                        ' Accounts with no entity balances are shown in a message box and add no
                        ' lines to the journal.
                        MsgBox(CommonRes.GetStr(dr("F2")))
                    End If
                End If
            Next
            ' Saves one journal per group after all of the group's rows are added.
            jh.Save()
        Next
    End Sub

    ''' <summary>
    ''' Runs in two passes inside one transaction. The first posts a journal per listed invoice. The
    ''' second moves stock value between product and material accounts for the same invoices'
    ''' components.
    ''' </summary>
    Public Shared Sub Adj2019_2()
        Dim strSql As String
        Dim jh As JournalHeader
        Dim dat As Date = New Date(2019, 1, 2)
        Dim accKey As String
        Dim sumUSD, qty, amount, price As Double

        Dim InvoiceIDs() As Long = {5000007443, 5000007368, 5000007322, 5000007323, 5000007327, 5000007400, 5000007382, 5000007388, 5000007328, 5000007319, 5000007321, 5000007320,
        5000007387, 5000007324, 5000007325, 5000007343, 5000007351, 5000007355, 5000007378, 5000007329, 5000007349, 5000007367, 5000007326, 5000007330, 5000007331, 5000007332, 5000007337, 5000007336,
        5000007344, 5000007348, 5000007347, 5000007353, 5000007360, 5000007361, 5000007352, 5000007371, 5000007357, 5000007362}
        Dim str As String = String.Join(",", InvoiceIDs)


        MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
        Try
            strSql = "select  i.CurrencyRate,d.* from InvoiceDetail d,InvoiceMaster i where i.InvoiceID=d.InvoiceID and d.InvoiceID=@PARAM0"

            ' For each invoice, every detail line credits its product account with AmountBGN, and
            ' the total is debited to the partner's client account.
            For Each InvID As Long In InvoiceIDs
                jh = New JournalHeader("", Nothing, dat, "Изравняване 2019_2", "ADJ2019_2", "1")
                Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False, InvID)
                accKey = CStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select ClientAccKey from Partners p,InvoiceMaster i 
                where i.PartnersID=p.PartnersID and i.InvoiceID=@PARAM0", InvID))
                sumUSD = 0
                For Each dr As DataRow In dt.Rows
                    jh.AddDetail(AccountHelper.CreditStr, CommonRes.GetStr(dr("ProdAccKey")), -CommonRes.GetDbl(dr("AmountBGN")), -CommonRes.GetDbl(dr("Qty")), Nothing, 0, CommonRes.GetStr(dr("EntityID")), Nothing)
                    sumUSD += CommonRes.GetDbl(dr("AmountBGN"))
                Next
                '----Дт Разчети с клиенти по вал. на фактурата/Клиент 
                jh.AddDetail(AccountHelper.DebitStr, accKey, -sumUSD, afRound(-sumUSD / CommonRes.GetDbl(dt.Rows(0)("CurrencyRate")), 2), "", 0, "", Nothing)
                ' The debit line's currency figure is the BGN total divided by the invoice's
                ' CurrencyRate, rounded to 2 decimals. Example: 1955.83 at rate 1.95583 gives
                ' 1000.00.
                jh.Save()
            Next

            '===Пренареждане в БГ на готовите по приход в Г-9 на база входяща информация от UL_-==
            strSql = "select isnull(f.ComponentID,d.EntityID) as MainCompID,d.EntityID,d.ProdAccKey,sum(isnull(f.Qty,d.Qty)) as SumQty from InvoiceDetail d   
            outer apply exact.fGetAssemblyMainComponent(d.EntityID,d.Qty) f where d.InvoiceID in (" & str & ") group by d.ProdAccKey,f.ComponentID,d.EntityID"
            ' The query maps each detail to its main assembly component through
            ' fGetAssemblyMainComponent, falling back to the detail's own entity and quantity. It
            ' then sums quantities per product account and component.
            Dim dtResult As DataTable
            dtResult = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(strSql, False)
            For Each dr1 As DataRow In dtResult.Rows
                jh = New JournalHeader("", Nothing, dat, "Изравняване 2019_2", "ADJ2019_2", "1")
                ' Components with no material account key are skipped.
                accKey = TelrariaCommon.GetEntityMaterialKey("Comp", CommonRes.GetStr(dr1("MainCompID")), 1)
                If (accKey = Nothing) Then
                Else
                    AccountDAL.AccountSaldo(accKey, CommonRes.GetStr(dr1("MainCompID")), dat, amount, qty, False, 1)
                    ' The price is the average value per unit of the material balance at the
                    ' journal date, or 0 when the balance quantity is not positive, which avoids
                    ' division by zero.
                    If qty > 0 Then
                        price = amount / qty
                    Else
                        price = 0
                    End If
                    ' The debit and credit use the same rounded amount, so each journal balances.
                    jh.AddDetail(AccountHelper.DebitStr, CommonRes.GetStr(dr1("ProdAccKey")), -afRound(CommonRes.GetDbl(dr1("SumQty")) * price, 2), -CommonRes.GetDbl(dr1("SumQty")), "", 0, "", Nothing)
                    jh.AddDetail(AccountHelper.CreditStr, accKey, -afRound(CommonRes.GetDbl(dr1("SumQty")) * price, 2), -CommonRes.GetDbl(dr1("SumQty")), Nothing, 0, CommonRes.GetStr(dr1("MainCompID")), Nothing)
                    jh.Save()
                End If
            Next

            ' One commit covers both passes, and an exception rolls back the helper's transaction
            ' and shows the error.
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.ShowErr(ex, "")
        End Try

    End Sub
#End Region

#Region "SupplierInvoice From Receipt"
    ''' <summary>
    ''' Returns the new invoice's ID, read from the data set built by CreateSupplInvFromReceiptDS.
    ''' </summary>
    Public Shared Function CreateSupplInvFromReceipt(dsReceipt As RKbaseDataSet, Optional companyID As Integer = 1) As Integer
        Dim ds As RKbaseDataSet = CreateSupplInvFromReceiptDS(dsReceipt, companyID)
        Return ds.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0)
    End Function

    'CREATE PURCHASE INVOICE FROM RECEIPT
    Public Shared Function CreateSupplInvFromReceiptDS(dsReceipt As RKbaseDataSet, Optional companyID As Integer = 1) As RKbaseDataSet
        Dim dr As DataRow
        Dim dsm As New RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        Dim dt As DataTable
        dsm.Init("Purchasing", "SupplierInvoice", New CommonCalcs)
        ' An empty record is loaded and a new row added, so the manager starts from its default
        ' master row before fields are filled from the receipt.
        dsm.LoadRecord(0, True)
        dsm.AddNew(False)

        ' The fallback invoice number is one more than the supplier's highest number among type C
        ' invoices.
        Dim number As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select max(SupplierInvoiceNo) from SupplierInvoiceMaster 
            where SupplierID=@PARAM0 and InvoiceType='C'", dsReceipt.SafeGet("Receipt", "SupplierID", 0)))

        ' A receipt linked to a scale note takes the scale note ID as its invoice number instead.
        If dsReceipt.SafeGet("Receipt", "ScaleNoteID", 0) <> Nothing Then
            dsm.DS.SafeSet(dsReceipt.SafeGet("Receipt", "ScaleNoteID", 0), "SupplierInvoiceMaster", "SupplierInvoiceNo", 0)
        Else
            dsm.DS.SafeSet(number + 1, "SupplierInvoiceMaster", "SupplierInvoiceNo", 0)
        End If


        dsm.DS.SafeSet(companyID, "SupplierInvoiceMaster", "CompanyID", 0)
        dsm.DS.SafeSet("C", "SupplierInvoiceMaster", "InvoiceType", 0)
        dsm.DS.SafeSet(dsReceipt.SafeGet("Receipt", "Date", 0), "SupplierInvoiceMaster", "InvoiceDate", 0)
        dsm.DS.SafeSet(dsReceipt.SafeGet("Receipt", "Date", 0), "SupplierInvoiceMaster", "DateReceived", 0)
        dsm.DS.SafeSet(dsReceipt.SafeGet("Receipt", "SupplierID", 0), "SupplierInvoiceMaster", "SupplierID", 0)
        ' Terms default to "30" only when the new master row has none.
        If dsm.DS.SafeGet("SupplierInvoiceMaster", "TermsCode", 0) = Nothing Then
            dsm.DS.SafeSet("30", "SupplierInvoiceMaster", "TermsCode", 0)
        End If
        dsm.DS.SafeSet("CLOSE", "SupplierInvoiceMaster", "ReceivedStatus", 0)
        dsm.DS.SafeSet(dsReceipt.SafeGet("Receipt", "Date", 0), "SupplierInvoiceMaster", "DateReceived", 0)

        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from ScaleNote where ID=@PARAM0", False, dsReceipt.SafeGet("Receipt", "ScaleNoteID", 0))

        number = 0
        For Each dr0 As DataRow In dsReceipt.Tables("ReceiptToRelease").Select("", "ReceiptToReleaseID")
            If (dr0.RowState <> DataRowState.Deleted) Then
                number += 1
                dr = dsm.DS.Tables("SupplierInvoiceDetail").NewRow
                dr("EntityID") = dr0("EntityID")
                dr("EntityType") = dr0("EntityType")
                dr("GoodName") = CommonDAL.GetEntityDescription(CStr(dr0("EntityID")), CStr(dr0("EntityType")))
                dr("Qty") = dr0("Qty")
                ' number counts only rows that are not deleted, in ReceiptToReleaseID order, so it
                ' is the detail row's position.
                If dt.Rows.Count > 0 And number = 1 Then
                    dr("UnitPrice") = dt.Rows(0)("UnitPrice")
                ElseIf dt.Rows.Count > 0 And number = 2 Then
                    dr("UnitPrice") = dt.Rows(0)("UnitPrice2")
                ElseIf dt.Rows.Count > 0 And number = 3 Then
                    dr("UnitPrice") = dt.Rows(0)("UnitPrice3")
                End If
                dr("Status") = "CLOSE"
                dsm.DS.Tables("SupplierInvoiceDetail").Rows.Add(dr)
            End If
        Next
        ' Saving assigns the invoice and detail IDs that the updates below write back to the
        ' receipt.
        dsm.Save()

        ' Marks the receipt as invoiced, with type 'I' and a link to the new invoice.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update Receipt set SupplierInvoiceID=@PARAM1,ReceiptType='I' where ReceiptID=@PARAM0", dsReceipt.SafeGet("Receipt", "ReceiptID", 0), dsm.DS.SafeGet("SupplierInvoiceMaster", "SupplierInvoiceID", 0))
        number = 0

        ' Pairs the n-th release row with the n-th saved detail row, so this loop relies on the
        ' same ReceiptToReleaseID order as the first one.
        For Each dr0 As DataRow In dsReceipt.Tables("ReceiptToRelease").Select("", "ReceiptToReleaseID")
            number += 1
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update ReceiptToRelease set SupplierInvoiceDetailID=@PARAM1 where ReceiptToReleaseID=@PARAM0", dsReceipt.SafeGet("ReceiptToReleaseID", dr0), dsm.DS.SafeGet("SupplierInvoiceDetail", "SupplierInvoiceDetailID", number - 1))
            ' The link is also written to the in-memory receipt row, so the caller's data set
            ' matches the database without reloading.
            dr0("SupplierInvoiceDetailID") = dsm.DS.SafeGet("SupplierInvoiceDetail", "SupplierInvoiceDetailID", number - 1)
        Next

        Return dsm.DS

    End Function

#End Region

End Class
