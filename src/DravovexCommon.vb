' Books accounting entries and generates IDs for a shared class whose text comparisons are
' case-insensitive. It adds selected supplier invoice terms to a payment-approval list or removes
' them, builds sequential component IDs, and books invoices, credit/debit memos and uninvoiced
' cash sales for a period. The approval methods run all row changes in one transaction on the
' shared MSSqlHelper. On a SQL error they roll those changes back. GetDefaultEntityID falls back
' to GetSystemIDOtherTypes when no mask is given. The two period methods walk ordered source rows,
' report progress, and let the user stop or continue after a failing row.
Option Compare Text
Imports RKbaseCommon
Partial Public Class DravovexCommon
    Inherits AlrenorCommon
    Private Shared InvoiceNumberBase As Long
    Private Shared Frame As Integer
    Shared _frmProgress As RKbaseControlLib.frmProgressForm

    Public Shared Sub TestAction()
        MessageBox.Show("This is a test")

    End Sub

    ''' <summary>
    ''' Returns False without touching data when nothing is selected or the user answers No.
    ''' Otherwise each selected terms row gets a fresh approval record, all in one transaction, and
    ''' True is returned after the commit.
    ''' </summary>
    Public Shared Function CreateSupplPayApprovement(ByVal data As ActionData) As Boolean
        If data.SelectedRows.Count = 0 Then Exit Function
        ' Read once before the loop so every inserted row carries the same CreatedOn value.
        Dim dtNow As DateTime = CommonRes.GetServerDatePart
        Dim deletesql As String = "DELETE FROM SupplInvTermsApprovement WHERE SupplierInvoiceTermsID=@PARAM0"
        Dim insertsql As String = "INSERT INTO SupplInvTermsApprovement (SupplierInvoiceTermsID,CreatedOn,CreatedBy) VALUES(@PARAM0,@PARAM1,@PARAM2)"
        If (MsgBox(String.Format("Ще бъдат добавени {0} документа към списъка за одобрение. " & vbNewLine & "Сигурни ли сте че желаете да продължите?", data.SelectedRows.Count), MsgBoxStyle.YesNo, "DraroVo") = MsgBoxResult.Yes) Then
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Try
                For Each dr As DataRowView In data.SelectedRows
                    ' Deleting before inserting means re-adding a terms row that is already listed
                    ' replaces its record instead of adding a second one.
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(deletesql, dr("SupplierInvoiceTermsID"))
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(insertsql, dr("SupplierInvoiceTermsID"), dtNow, CommonRes.CurrentUser.EmployeeID)
                Next
                MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
                Return True

            Catch ex As System.Data.SqlClient.SqlException
                ' A SqlException on any row undoes the changes made for all rows. The exception is
                ' logged and the function returns False.
                MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
                ErrHandler.LogErr(ex)
                Exit Function
            End Try
        End If

    End Function
    ''' <summary>
    ''' Follows the same confirm, transaction and rollback pattern as CreateSupplPayApprovement but
    ''' only deletes the approval records of the selected rows. It returns True only after the
    ''' commit.
    ''' </summary>
    Public Shared Function RemoveSupplPayApprovement(ByVal data As ActionData) As Boolean
        If data.SelectedRows.Count = 0 Then Exit Function
        Dim dtNow As DateTime = CommonRes.GetServerDatePart
        Dim deletesql As String = "DELETE FROM SupplInvTermsApprovement WHERE SupplierInvoiceTermsID=@PARAM0"
        If (MsgBox(String.Format("Ще бъдат изключени {0} документа от списъка за одобрение. " & vbNewLine & "Сигурни ли сте че желаете да продължите?", data.SelectedRows.Count), MsgBoxStyle.YesNo, "DraroVo") = MsgBoxResult.Yes) Then
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Try
                For Each dr As DataRowView In data.SelectedRows
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(deletesql, dr("SupplierInvoiceTermsID"))
                Next
                MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
                Return True

            Catch ex As System.Data.SqlClient.SqlException
                MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
                ErrHandler.LogErr(ex)
                Exit Function
            End Try
        End If

    End Function

    ''' <summary>
    ''' Builds an ID from the type number followed by a four-digit sequence that continues the
    ''' highest existing one for that type.
    ''' </summary>
    Public Shared Function GetSystemIDOtherTypes(ByVal nodeType As Integer) As String
        ' TRY_CAST turns non-numeric four-character tails into NULL, which MAX ignores. With no
        ' match, ISNULL yields 0, so numbering starts at 1. Example: type 12 with IDs 120007 and
        ' 120015 gives 16.
        Dim nextNum As Integer = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(
                                "SELECT ISNULL(MAX(TRY_CAST(RIGHT(ID, 4) AS INT)), 0) + 1 FROM Component WHERE ID LIKE CONVERT(VARCHAR(11), @PARAM0) + '%' AND Type=@PARAM0", nodeType))
        ' For the example above this returns "120016". A sequence above 9999 prints with five
        ' digits.
        Return String.Format("{0}{1:0000}", nodeType, nextNum)

    End Function

    ''' <summary>
    ''' With a mask, continues the highest existing Component ID that starts with the mask. Without
    ''' one, it delegates to GetSystemIDOtherTypes for the type.
    ''' </summary>
    Public Shared Function GetDefaultEntityID(ByVal type As Integer, Optional ByVal mask As String = "") As String
        Dim sql As String
        Dim ID As String
        If mask <> "" Then
            ' MAX works on the ID column as text, so the highest ID is the last one in string
            ' order.
            sql = "SELECT MAX(ID) from Component where ID like @PARAM0"
            ID = CommonRes.GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, mask & "%"))
            If ID = "" Then
                ' No ID starts with the mask yet, so numbering begins at 001; for example, mask
                ' "AB" gives "AB001".
                Return mask & "001"
            Else
                ' The tail after the mask must pass CheckForNum, and the next number comes from
                ' the last three characters. Example: max "AB041" gives 42, returning "AB042". A
                ' failing tail returns Nothing.
                If CommonRes.CheckForNum(Right(ID, ID.Length - mask.Length)) Then
                    ID = (CInt(Right(ID, 3)) + 1).ToString("000")
                    Return mask & ID
                Else
                    Return Nothing
                End If
            End If
        Else
            Return GetSystemIDOtherTypes(type)
        End If
    End Function

    ''' <summary>
    ''' Books every invoice of type I, A, C or D dated in the range for the company, one document at
    ''' a time, showing progress.
    ''' </summary>
    Public Shared Sub CountingInvoicesForPeriod(startDate As Date, endDate As Date, companyID As Integer)
        Dim ds1 As New RKbaseDSManager
        Dim ds2 As New RKbaseDSManager
        Dim dtInvoice As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select i.InvoiceID,i.InvoiceType from InvoiceMaster i
                where i.InvoiceDate between @PARAM0 and @PARAM1 and InvoiceType in ('I','A','C','D')  and i.CompanyID=@PARAM2 Order by InvoiceDate", False, startDate, endDate, companyID)

        ' Both managers work on the global helper's connection and its current transaction.
        ds1.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        ds1.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        ds2.Conn = MSSqlHelper.GlobalMSSqlHelper.Connection
        ds2.Trans = MSSqlHelper.GlobalMSSqlHelper.Transaction
        ds1.Init("OrderProcessing", "Invoice", New CommonCalcs)
        ds2.Init("OrderProcessing", "CreditDebitMemoNew", New CommonCalcs)


        ' Each flag is True only for its manager's first LoadRecord call and False afterwards. If
        ' that first load throws, the flag stays True for the next document of the same kind.
        Dim invoiceLoadErrors As Boolean = True
        Dim cdLoadErrors As Boolean = True
        Dim i As Integer
        For Each dr As DataRow In dtInvoice.Rows
            i += 1
            ShowProgress("Осчетоводяване на фактурите...", dtInvoice.Rows.Count, i)
            ' Lets the progress form repaint and the UI respond during a long loop.
            Application.DoEvents()
            Try
                If CommonRes.InList(CommonRes.GetStr(dr("InvoiceType")), "I", "A") Then
                    ds1.LoadRecord(dr("InvoiceID"), invoiceLoadErrors)
                    invoiceLoadErrors = False
                    ' MakeCounting in the first VIEW row of the freshly loaded record is set to 0
                    ' before it is booked.
                    ds1.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
                    InvoiceCounting(ds1.DS)
                Else
                    ds2.LoadRecord(dr("InvoiceID"), cdLoadErrors)
                    cdLoadErrors = False
                    ds2.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
                    CDMemoCounting(ds2.DS)
                End If
            Catch ex As Exception
                ' On failure the user decides. No stops the loop, leaving later documents unbooked
                ' while earlier ones stay booked. Yes moves on to the next document.
                If MsgBox("Възникна проблем при осчетоводяването на фактура № " & dr("InvoiceID").ToString &
                 vbNewLine & ex.Message &
                 vbNewLine & "Желаете ли да продължите?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "DraroVo") = MsgBoxResult.No Then
                    Exit Sub
                End If
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Books uninvoiced cash sales for the period as MECSL journals, one per warehouse and partner
    ''' pair. Each journal holds a credit per product and one balancing debit to the client account.
    ''' </summary>
    Public Shared Sub CountingCashSalesForPeriod(startDate As Date, endDate As Date, companyID As Integer)
        ShowProgress("Осчетоводяване на продажбите...", 0, 0)
        Application.DoEvents()
        Dim billingDocNum As String
        Dim periodstr As String

        ' The period reference is "MM-yy" from startDate's month and year; for example, month 3 of
        ' a year ending in 24 gives "03-24".
        Dim strMonth As String = startDate.Month.ToString("00")
        Dim strDivStr As String = "-"
        Dim strYear As String = startDate.Year.ToString.Substring(2)
        periodstr = strMonth & strDivStr & strYear
        ' Removes MECSL journals already booked with this reference, so a rerun for the same
        ' period replaces them instead of duplicating them.
        billingDocNum = "delete from GLJournalHeader where JournalCode='MECSL' and Reference=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(billingDocNum, periodstr)

        Dim sql As String
        ' Sums closed or reversed, uninvoiced cash-sale lines, with reversals negated, per
        ' warehouse, partner and product. Casting FinishedOn to a date includes the whole end day.
        ' The ORDER BY keeps each warehouse and partner pair contiguous, which the loop below
        ' relies on.
        sql = "SELECT p.ClientAccKey,exact.fGetEntityAccKey(vv.EntityType,vv.EntityID,'Income',vv.CompanyID) AS IncomeAccKey,* FROM
        (SELECT v.CompanyID,v.WarehouseMasterID,v.PartnersID,v.EntityID,v.EntityType,SUM(v.AmountCorr) AS Amount FROM
        (SELECT  CASE cs.Type WHEN 'SALE' THEN cd.Amount WHEN 'REVERSE' THEN -cd.Amount END AS AmountCorr,
        cs.WarehouseMasterID,cs.PartnersID,cs.CompanyID,cd.* FROM CashSales cs 
        JOIN CashSalesDetail cd ON cs.id=cd.CashSalesID 
        WHERE cs.CompanyID=@PARAM2 AND CAST(cs.FinishedOn AS Date) BETWEEN @PARAM0 AND @PARAM1
        AND cs.InvoiceID IS NULL AND cs.Status IN ('CLOSE','REVERSED')) v
        GROUP BY v.CompanyID,v.WarehouseMasterID,v.PartnersID,v.EntityType,v.EntityID) vv
        JOIN Partners p ON p.PartnersID=vv.PartnersID
        ORDER BY vv.WarehouseMasterID,p.PartnersID"
        Dim resDT As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, startDate, endDate, companyID)
        Dim ink As Integer = 0

        Dim currentJournal As JournalHeader
        Dim currentWarehouse As Integer
        Dim currentPartner As Integer
        Dim currentClientAccount As String
        Dim currentAttributes As JournalDetailAttributeCollection
        Dim currentAmount As Double
        Dim currentClientAmountDB As Double
        For Each dr As DataRow In resDT.Rows
            ink += 1
            Try
                ' A change of warehouse or partner closes the previous group and opens a new
                ' journal with the new group's warehouse and partner dimensions.
                If currentWarehouse <> CommonRes.GetInt(dr("WarehouseMasterID")) OrElse currentPartner <> CommonRes.GetInt(dr("PartnersID")) Then
                    If Not currentJournal Is Nothing Then
                        ' The closing debit equals the sum of the group's credits, so each saved
                        ' journal balances.
                        currentJournal.AddDetail(AccountHelper.DebitStr, currentClientAccount, currentClientAmountDB, currentClientAmountDB, Nothing, 0, Nothing, currentAttributes)
                        currentJournal.Save()
                    End If
                    currentClientAmountDB = 0
                    currentWarehouse = CommonRes.GetInt(dr("WarehouseMasterID"))
                    currentPartner = CommonRes.GetInt(dr("PartnersID"))
                    currentClientAccount = CommonRes.GetStr(dr("ClientAccKey"))
                    currentAttributes = TelrariaCommon.GetWarehouseDimension(currentWarehouse)
                    currentAttributes.MergeDimensions(TelrariaCommon.GetPartnerDimension(currentPartner), False)
                    currentJournal = New JournalHeader("MECSL", Nothing, endDate,
                                                       "Осчетоводяване продажби",
                                                       periodstr, companyID)
                End If
                ' Amounts are rounded to two decimals before crediting, and the debit sums these
                ' rounded values. Example: credits of 12.50 and 7.25 give a client debit of 19.75.
                currentAmount = CDbl(ExternalFunc.afRound(CommonRes.GetDbl(dr("Amount")), 2))
                currentJournal.AddDetail(AccountHelper.CreditStr, CommonRes.GetStr(dr("IncomeAccKey")), currentAmount, currentAmount, Nothing, 0, dr("EntityID"), currentAttributes)
                currentClientAmountDB += currentAmount
                ' The last row has no following group change to close its journal, so its debit
                ' and save happen here.
                If ink = resDT.Rows.Count AndAlso Not currentJournal Is Nothing Then
                    currentJournal.AddDetail(AccountHelper.DebitStr, CommonRes.GetStr(dr("ClientAccKey")), currentClientAmountDB, currentClientAmountDB, Nothing, 0, Nothing, currentAttributes)
                    currentJournal.Save()
                End If
                ShowProgress("Осчетоводяване на продажбите...", resDT.Rows.Count, ink)
                Application.DoEvents()
            Catch ex As Exception
                ' Names the warehouse, partner and product that failed. No stops the run, leaving
                ' the journals already saved in place.
                If MsgBox("Възникна проблем при осчетоводяването на продажбите за склад " & currentWarehouse.ToString & ", контрагент " & currentPartner.ToString & ", изделие " & dr("EntityID").ToString &
                 vbNewLine & ex.Message &
                 vbNewLine & "Желаете ли да продължите?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "DraroVo") = MsgBoxResult.No Then
                    Exit Sub
                End If
            End Try
        Next

    End Sub

End Class
