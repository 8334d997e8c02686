' Turns grid selections and cash-sale records into saved supplier and customer payment documents,
' and provides helpers for company drop-downs, next-code generation, end-of-month date correction
' and a fiscal printer status check. Supplier payments flow from GenerateSupplierPayments, which
' validates the selection and collects options in a dialog, into AssignChecks, which writes one
' payment per supplier inside a single transaction. Customer payments are built through
' RKbaseDSManager on the global connection and transaction, then saved and passed to the counting
' routine. Option Compare Text makes every string comparison here case-insensitive, so "CASH"
' matches "cash" and the Company setting check ignores case.
Option Compare Text

Imports System.ServiceModel
Imports System.Data.SqlClient
Imports RKbaseControlLib
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports RKbaseFiscDev
Imports CsvHelper

Partial Public Class TelrariaCommon
    ''' <summary>
    ''' Exposed read-only through TbTrans; nothing here fills it, so it starts empty.
    ''' </summary>
    Protected mtbTrans As New DataTable
    Protected mdaTrans As New SqlDataAdapter

    Public Sub New()
        mcmdCounters = New SqlCommand
        mcmdCounters.CommandText = "MaintainTableCounters"
        mcmdCounters.CommandType = CommandType.StoredProcedure
        mcmdCounters.Connection = mConn
        mcmdCounters.Parameters.Add(New System.Data.SqlClient.SqlParameter("RetVal", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        mcmdCounters.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ownertable", System.Data.SqlDbType.Char, 32))
    End Sub
    Public Property LocalSqlHelper As MSSqlHelper
        Get
            ' Falls back to the shared global helper whenever no local helper was assigned, so
            ' callers never get Nothing unless the global one is Nothing.
            If mLocalSqlHelper Is Nothing Then
                Return MSSqlHelper.GlobalMSSqlHelper
            End If
            Return mLocalSqlHelper
        End Get
        Set(value As MSSqlHelper)
            mLocalSqlHelper = value
        End Set
    End Property
    Public ReadOnly Property TbTrans As DataTable
        Get
            Return mtbTrans
        End Get
    End Property
    Public Property Connection As SqlClient.SqlConnection
        Get
            Return mConn
        End Get
        Set(ByVal Value As SqlClient.SqlConnection)
            mConn = Value
        End Set
    End Property
    Public Property Transaction As SqlClient.SqlTransaction
        Get
            Return mTrans
        End Get
        Set(ByVal Value As SqlClient.SqlTransaction)
            mTrans = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when AssignChecks succeeds. Every Exit Function leaves the default False,
    ''' including when the user cancels.
    ''' </summary>
    Public Shared Function GenerateSupplierPayments(data As ActionData) As Boolean
        Try
            If data.SelectedRows.Count = 0 Then Exit Function
            Dim ConfirmDoubleTypesPay As Boolean
            ' Each row is compared only with the next one. Because equality chains, this is enough
            ' to prove that currency and company match across the whole selection.
            For i = 0 To data.SelectedRows.Count - 1
                ' For this one client code, a row without an approver name blocks generation
                ' entirely.
                If CommonRes.CurrentClient.Client = 2048 AndAlso CommonRes.GetStr(data.SelectedRows(i)("ApprByName")) = Nothing Then
                    MsgBox("Избрани са неодобрени документи. Генерацията не може да продължи!", MsgBoxStyle.Exclamation, "DraroVo") : Exit Function
                End If
                If i <= data.SelectedRows.Count - 2 Then
                    If CommonRes.GetStr(data.SelectedRows(i)("PaymentType")) <> CommonRes.GetStr(data.SelectedRows(i + 1)("PaymentType")) Then
                        ' A mix of payment types only asks for confirmation, and only once per
                        ' run. After the first Yes the flag suppresses further prompts.
                        If Not ConfirmDoubleTypesPay Then
                            If MsgBox("Избрани са документи с различен тип на плащане. Сигурни ли сте, че желаете да продължите генерацията?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "DraroVo") <> MsgBoxResult.Yes Then Exit Function
                        End If
                        ConfirmDoubleTypesPay = True
                    End If
                    If CommonRes.GetStr(data.SelectedRows(i)("CurrencyID")) <> CommonRes.GetStr(data.SelectedRows(i + 1)("CurrencyID")) Then
                        MsgBox("Избрани са документи с различнa валута. Генерацията не може да продължи!", MsgBoxStyle.Exclamation, "DraroVo")
                        Exit Function
                    End If
                    If CommonRes.GetStr(data.SelectedRows(i)("CompanyID")) <> CommonRes.GetStr(data.SelectedRows(i + 1)("CompanyID")) Then
                        MsgBox("Избрани са документи за различни фирми. Генерацията не може да продължи!", MsgBoxStyle.Exclamation, "DraroVo")
                        Exit Function
                    End If
                End If
            Next

            Dim frm = New frmStartPay
            frm.Currency = data.SelectedRows(0)("CurrencyID")
            frm.CompanyID = data.SelectedRows(0)("CompanyID")
            ' The dialog is preset to cash only when the first selected row is cash; otherwise it
            ' keeps its own default.
            If CommonRes.GetStr(data.SelectedRows(0)("PaymentType")) = "cash" Then frm.PaymentType = "cash"

            If frm.ShowDialog = DialogResult.OK Then
                If MsgBox(String.Format("Ще бъдат създадени плащания за {0} документа. " & vbNewLine & "Сигурни ли сте че желаете да продължите?", data.SelectedRows.Count), MsgBoxStyle.YesNo, "DraroVo") <> MsgBoxResult.Yes Then Exit Function

                ' Check payments need a supplier IBAN on every row. The first row without one
                ' stops the run before anything is written.
                For Each r As DataRowView In data.SelectedRows
                    If frm.PaymentType = "check" AndAlso CommonRes.GetStr(r("IBAN")) = Nothing Then
                        MsgBox("Липсващ IBAN за доставчик " & CommonRes.GetStr(r("SupplierName")) & vbNewLine &
                               "Генерацията не може да продължи!", MsgBoxStyle.OkOnly, "DraroVo")
                        Exit Function
                    End If
                Next

                ' A fresh instance carries the connection for AssignChecks, which begins its own
                ' transaction and overwrites the one assigned here.
                Dim LCntr = New TelrariaCommon
                LCntr.Connection = MSSqlHelper.GlobalMSSqlHelper.Connection
                LCntr.Transaction = MSSqlHelper.GlobalMSSqlHelper.Transaction

                If Not LCntr.AssignChecks(data.SelectedRows, frm.CompanyID, frm.Currency, frm.dtStartDate.Value, frm.PaymentType, frm.BankAccountID, frm.BankRate, frm.CashAccKey) Then Return False
                Return True
            Else
                Exit Function
            End If

        Catch ex As Exception
            ErrHandler.LogErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Groups the rows by SupplierID and saves one SupplierPay header per supplier, with one
    ''' SupplierPayDetl row per selected document. For example, rows for suppliers 7, 7 and 9
    ''' produce two payments: supplier 7 with two details and supplier 9 with one. It returns True
    ''' only after all suppliers are committed together.
    ''' </summary>
    Public Function AssignChecks(data As List(Of DataRowView), CompanyID As Integer, CurrencyID As String, CheckDate As Date, PaymentType As String, BankAccID As Integer, BankRate As Double, CashAcKey As String) As Boolean
        Dim dsMng As RKbaseDSManager
        Dim r As DataRow
        ' Combined with And across suppliers, so a single failed counting leaves it False and
        ' triggers the warning in Finally.
        Dim CorrectCntr As Boolean = True
        Dim PayInvoiceID As Boolean
        Dim OrdRow As DataRowView
        Dim dtApr As New DataTable
        Dim sDelApp = "DELETE FROM SupplInvTermsApprovement WHERE SupplierInvoiceTermsID=@PARAM0"

        Transaction = MSSqlHelper.GlobalMSSqlHelper.BeginTransaction
        Try
            dsMng = New RKbaseDSManager(Connection, Transaction)
            dsMng.Init("Purchasing", "SupplierPayment", New CommonCalcs)
            ' Loads an empty record first so that each AddNew below starts from an initialised
            ' dataset.
            dsMng.LoadRecord(0, True)
            For Each ordid In (From s In data Select s("SupplierID")).Distinct.ToList
                Dim sOrdID As Integer = ordid
                dsMng.AddNew(True)
                ' Row 0 of SupplierPay is taken as the header just added for the current supplier.
                r = dsMng.DS.Tables("SupplierPay").Rows(0)

                r("CompanyID") = CompanyID
                r("PaymentDate") = CheckDate.Date

                r("SupplierID") = sOrdID
                r("PaymentType") = PaymentType
                r("Currency") = CurrencyID
                If BankAccID > 0 Then r("BankAccountID") = BankAccID
                If BankRate <> 0 Then r("BankRate") = BankRate
                For Each OrdRow In (From s In data Where s("SupplierID") = sOrdID).ToList
                    ' The document's existing approval rows are deleted before it is paid. This
                    ' runs through the global helper rather than through this method's transaction
                    ' object.
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sDelApp, OrdRow("SupplierInvoiceTermsID"))

                    r = dsMng.DS.Tables("SupplierPayDetl").NewRow
                    r("SupplierInvoiceID") = OrdRow("SupplierInvoiceID")
                    r("Type") = OrdRow("InvoiceType")
                    r("Amount") = OrdRow("AmountToPay")
                    dsMng.DS.Tables("SupplierPayDetl").Rows.Add(r)
                Next

                ' MakeCounting is set before Save so that the saved record is marked for posting.
                dsMng.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
                dsMng.Save()
                SIPaymentPost(dsMng.DS)
                ' The counting routine depends on the client. Whichever routine runs, its Boolean
                ' result feeds CorrectCntr.
                If SettingStr("Company") = "Lorrobex" Then
                    CorrectCntr = CorrectCntr And LorrobexCommon.SupplierPayCounting(dsMng.DS)
                Else
                    If InList(CurrentClient.Client, RKBaseClients.Alrenor, RKBaseClients.Elnono) Then
                        CorrectCntr = CorrectCntr And SupplierPayCounting(dsMng.DS, CashAcKey)
                    Else
                        CorrectCntr = CorrectCntr And AlrenorCommon.SupplierPayCounting(dsMng.DS, CashAcKey)
                    End If

                End If
            Next

            ' A single commit after the loop makes the run all-or-nothing: a failure on any
            ' supplier rolls back the payments already saved for earlier suppliers.
            Transaction.Commit()
            PayInvoiceID = True
        Catch ex As SqlException
            Transaction.Rollback()
            ErrHandler.ShowErr(ex, "")
        Catch ex As Exception
            Transaction.Rollback()
            Throw
        Finally
            ' Runs even after a rollback, so the unposted-payment warning can appear alongside an
            ' error.
            If CorrectCntr = False Then
                MsgBox("Поради непълни данни плащането не е осчетоводено.", MsgBoxStyle.Exclamation, "DraroVo")
            End If
        End Try
        Return PayInvoiceID
    End Function
    ''' <summary>
    ''' Fills either a ToolStripComboBox or an RKbaseDropDown with company name and ID pairs. Any
    ''' other control type is silently left untouched.
    ''' </summary>
    Public Shared Sub InitCompanyDropDown(drdCompany As Object)
        Dim Co = CommonDAL.GetCompanies
        If TypeOf drdCompany Is ToolStripComboBox Then
            For Each r As DataRow In Co.Rows
                CType(drdCompany, ToolStripComboBox).Items.Add(New RKbaseControlLib.ListItem(GetStr(r("CompanyName")), r("CompanyID")))
            Next
        ElseIf TypeOf drdCompany Is RKbaseDropDown Then
            For Each r As DataRow In Co.Rows
                CType(drdCompany, RKbaseDropDown).Items.Add(New RKbaseControlLib.ListItem(GetStr(r("CompanyName")), r("CompanyID")))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Selects the first item whose value equals companyID. If none matches, the current selection
    ''' stays as it was.
    ''' </summary>
    Public Shared Sub SelectCompanyDropDownValue(drdCompany As Object, companyID As Integer)
        If TypeOf drdCompany Is ToolStripComboBox Then
            For Each i As ListItem In CType(drdCompany, ToolStripComboBox).Items
                If i.ItemVal = companyID Then
                    CType(drdCompany, ToolStripComboBox).SelectedItem = i
                    Exit For
                End If
            Next
        ElseIf TypeOf drdCompany Is RKbaseDropDown Then
            For Each i As ListItem In CType(drdCompany, RKbaseDropDown).Items
                If i.ItemVal = companyID Then
                    CType(drdCompany, RKbaseDropDown).SelectedItem = i
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Proposes the next free instrument code. With a mask, it takes the mask's first four
    ''' characters plus three digits. Without one, it takes "20", the type and three digits,
    ''' skipping codes that contain a dot. For example, type 5 with a current maximum of 205017
    ''' gives 205018, and no match gives 205001. Past 999 the suffix grows to four digits.
    ''' </summary>
    Public Shared Function GetDefaultInstrumentID(type As Integer, Optional mask As String = "") As String
        Dim s As String
        Dim insID As String
        If mask <> "" Then
            s = "select max(left(InstrumentID,7)) from Instruments where  InstrumentID like @PARAM0"
            ' The pattern allows any tail after the seven characters, and max is taken over the
            ' first seven only, so longer codes still count toward the sequence.
            insID = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(s, Left(mask, 4) & "[0-9][0-9][0-9]%"))
            If insID = "" Then
                Return Left(mask, 4) & "001"
            Else
                ' Returns Nothing when the last three characters of the maximum are not numeric,
                ' instead of guessing a successor.
                If CheckForNum(Right(insID, 3)) Then
                    insID = (CType(Right(insID, 3), Integer) + 1).ToString("000")
                    Return Left(mask, 4) & insID
                Else
                    Return Nothing
                End If
            End If
        Else
            s = "select max(InstrumentID) from instruments where instrumentid like @PARAM0 and not Instrumentid like '%.%'"
            insID = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(s, "20" & type.ToString & "[0-9][0-9][0-9]"))
            If insID = "" Then
                Return "20" & type.ToString & "001"
            Else
                insID = (GetInt(Right(insID, 3)) + 1).ToString("000")
                Return "20" & type.ToString & insID
            End If
        End If
    End Function
    ''' <summary>
    ''' Works like the unmasked instrument case, with the prefix "10" and the folder id. For
    ''' example, folder 3 with a maximum of 103041 yields 103042.
    ''' </summary>
    Public Shared Function GetDefaultMaterialID(folderid As Integer) As String
        Dim matID As String
        Dim s = "select max(MaterialCode) from Materials where MaterialCode like @PARAM0"
        ' Codes are "10", the folder id, and exactly three digits.
        matID = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(s, "10" & folderid.ToString & "[0-9][0-9][0-9]").ToString
        ' Max over no matching rows returns DBNull, whose ToString is empty, so the first code
        ' ends in 001.
        If matID = "" Then
            Return "10" & folderid.ToString & "001"
        Else
            matID = Right(matID, 3)
            matID = (GetInt(matID) + 1).ToString("000")
            Return "10" & folderid.ToString & matID
        End If
    End Function

    ''' <summary>
    ''' Moves late entries on the closing day into the next period. The closing day is the last day
    ''' of the month minus EOM_RemoveDays. After the EOM_BreakHour time of day, the date jumps to
    ''' midnight of the day after the month end.
    ''' </summary>
    Public Shared Function DateCorrected(RealDate As DateTime) As DateTime
        Dim EndOfMonthBreakHoursDbl = ConstDbl("EOM_BreakHour", 0)
        Dim EndOfMonthBreakHours As Integer = Math.Floor(EndOfMonthBreakHoursDbl)
        Dim EndOfMonthBreakMinutes As Integer = Math.Floor((EndOfMonthBreakHoursDbl - EndOfMonthBreakHours) * 60)
        ' The setting is decimal hours. For example, 18.51 splits into 18 h, 30 min (0.51 × 60 =
        ' 30.6, floored) and 36 s.
        Dim EndOfMonthBraekSeconds As Integer = Math.Floor((EndOfMonthBreakHoursDbl - EndOfMonthBreakHours - EndOfMonthBreakMinutes / 60) * 3600)
        Dim EndOfMonthBreak As New TimeSpan(EndOfMonthBreakHours, EndOfMonthBreakMinutes, EndOfMonthBraekSeconds)
        Dim LastDays = ConstInt("EOM_RemoveDays", 0)
        ' For example, with no days removed and a break of 18:30, 31 Jan 19:00 becomes 1 Feb
        ' 00:00. With one day removed, the check runs on 30 Jan and adds two days. With both
        ' settings at their default of 0, any time after midnight on the last day moves forward.
        If RealDate.Day = DateTime.DaysInMonth(RealDate.Year, RealDate.Month) - LastDays AndAlso RealDate.TimeOfDay > EndOfMonthBreak Then
            Return RealDate.Date.AddDays(1 + LastDays)
        Else
            Return RealDate
        End If
    End Function
    Public Shared Function GetServerDatePartCorrected() As DateTime
        ' Only Alrenor uses the end-of-month corrected date. Other clients get the plain server
        ' date.
        If CommonRes.CurrentClient.Client = RKBaseClients.Alrenor Then
            ' The full server date-time is passed in because the break test needs the time of day.
            ' Only the date part is kept afterwards.
            Return DateCorrected(GetServerDate).Date
        Else
            Return GetServerDatePart()
        End If
    End Function
    Public Shared Sub NextAccPeriodWarning()
        Dim newAccPeriod = GetServerDatePartCorrected()
        ' A difference appears only when the corrected date has already rolled into the next
        ' month. The warning names that month as MM/yyyy.
        If newAccPeriod <> GetServerDatePart() Then
            MsgBox(String.Format("Внимание! Активиран е нов счетоводен период - {0}. " & vbNewLine & "Всички новосъздадени документи трябва да бъдат с дата от новия период!", newAccPeriod.ToString("MM/yyyy")), MsgBoxStyle.Exclamation, "DraroVo")
        End If
    End Sub
    ''' <summary>
    ''' Queries the printer status only when IsSUPTO is on, and any nonzero ErrCode gives False.
    ''' Without the setting it returns True without checking. An exception is shown to the user and
    ''' falls through to False.
    ''' </summary>
    Public Shared Function CheckFiskPrintStatus(ip As String) As Boolean
        Try
            Dim fhn = New EltradeHelper(ip)
            If SettingBool("IsSUPTO") Then
                If fhn.Status.ErrCode <> 0 Then
                    Return False
                End If
                Return True
            Else
                Return True
            End If
        Catch ex As Exception
            ErrHandler.ShowErr(ex, ex.Message, True) : Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Creates a standalone advance payment with one detail row of type "A" in BGN. It saves the
    ''' payment, runs customer-payment counting and can then create an advance invoice. It always
    ''' returns True: a failure surfaces as an exception, not as False.
    ''' </summary>
    Public Shared Function CreateFreeAdvancePayment(PaymentType As String, Amount As Double, PartnersID As Integer, WarehouseID As Integer, handler As RKbaseDSManager.CountersEventHandler, Optional BankAccountID As Integer = 0, Optional CompanyID As Integer = 1, Optional CreateAdvInvoice As Boolean = True, Optional SalesOrderHeaderID As Integer = 0) As Boolean
        Dim DSMng As New RKbaseDSManager
        Dim row As DataRow
        Dim RowType As String
        Dim tbCustomerPayment As New DataTable
        Dim PayInvoiceID As Boolean

        DSMng.Conn = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection
        DSMng.Trans = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction
        DSMng.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
        DSMng.LoadRecord(0, True)
        DSMng.AddNew(False)


        DSMng.DS.SafeSet(PaymentType, "CustomerPay", "PaymentType", 0)
        ' Only check payments keep a bank account. Any other type clears it explicitly, and an
        ' account ID of 0 or less leaves the field untouched.
        If PaymentType <> "check" Then
            DSMng.DS.SafeSet(Nothing, "CustomerPay", "BankAccountID", 0)
        Else
            If BankAccountID > 0 Then DSMng.DS.SafeSet(BankAccountID, "CustomerPay", "BankAccountID", 0)
        End If
        DSMng.DS.SafeSet(GetServerDatePart, "CustomerPay", "PaymentDate", 0)
        DSMng.DS.SafeSet(PartnersID, "CustomerPay", "CustomerID", 0)
        If WarehouseID > 0 Then DSMng.DS.SafeSet(WarehouseID, "CustomerPay", "WarehouseMasterID", 0)
        DSMng.DS.SafeSet("BGN", "CustomerPay", "Currency", 0)
        DSMng.DS.SafeSet(CompanyID, "CustomerPay", "CompanyID", 0)
        DSMng.DS.SafeSet("A", "CustomerPay", "Origin", 0)

        row = DSMng.DS.Tables("CustomerPayDetl").NewRow
        DSMng.DS.Tables("CustomerPayDetl").Rows.Add(row)
        row("DocType") = "A"
        row("Amount") = Amount
        If SalesOrderHeaderID > 0 Then
            row("SalesOrderHeaderID") = SalesOrderHeaderID
        End If
        '----------  Приспадаме ДДС как открит аванс-------------
        Dim VATPerc As Double = SettingDbl("VAT", 20)
        Dim VATAmount As Double
        Dim PaymentAmount As Double
        ' Splits the gross Amount into net and VAT. For example, 120 at 20 % gives a net of 100
        ' and a VAT of 20. If grossing the rounded net back up misses Amount by exactly one cent,
        ' the net is shifted by that cent so net plus VAT still equals Amount.
        PaymentAmount = RKbaseCommon.ExternalFunc.afRound((Amount) * (1 / (1 + VATPerc / 100)), 2)
        Dim rafra As Double = RKbaseCommon.ExternalFunc.afRound(RKbaseCommon.ExternalFunc.afRound(PaymentAmount * (1 + VATPerc / 100), 2) - Amount, 2)
        If RKbaseCommon.ExternalFunc.afABS(rafra) = 0.01 Then
            PaymentAmount = PaymentAmount - rafra
        End If
        VATAmount = Amount - PaymentAmount
        DSMng.DS.SafeSet(VATAmount, "CustomerPay", "VATAmount", 0)

        ' Saved before counting and before the advance invoice, so that CustomerPayID exists for
        ' CreateAdvInvoiceFromPayment.
        DSMng.Save()

        ' The MakeCounting flag is set after Save, and only when PaymentsAutoCont is on. The
        ' counting routine is called in either case.
        If CommonRes.SettingBool("PaymentsAutoCont") Then
            DSMng.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
        End If
        AlrenorCommon.CustomerPayCounting(DSMng.DS)

        If CreateAdvInvoice Then
            CreateAdvInvoiceFromPayment(DSMng.DS.SafeGet("CustomerPay", "CustomerPayID", 0), handler, Amount, VATPerc, WarehouseID)
        End If

        PayInvoiceID = True
        Return PayInvoiceID
    End Function
    ''' <summary>
    ''' Builds and saves a customer payment of type "S" for a cash sale, copying the type, partner
    ''' and company from the CashSales row. It returns the new payment dataset to the caller.
    ''' </summary>
    Public Shared Function CreatePaymentFromCashSales(ds As RKbaseDataSet, Amount As Double, Optional BankAccountID As Integer = 0) As RKbaseDataSet
        Dim DSMng As New RKbaseDSManager
        Dim row As DataRow
        Dim RowType As String
        Dim tbCustomerPayment As New DataTable

        DSMng.Conn = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Connection
        DSMng.Trans = RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.Transaction
        DSMng.Init("OrderProcessing", "CustomerPay", New CommonCalcs)
        DSMng.LoadRecord(0, True)
        DSMng.AddNew(False)

        DSMng.DS.SafeSet(ds.SafeGet("CashSales", "PaymentType", 0), "CustomerPay", "PaymentType", 0)
        If ds.SafeGet("CashSales", "PaymentType", 0) <> "check" Then
            DSMng.DS.SafeSet(Nothing, "CustomerPay", "BankAccountID", 0)
        Else
            If BankAccountID > 0 Then DSMng.DS.SafeSet(BankAccountID, "CustomerPay", "BankAccountID", 0)
        End If
        DSMng.DS.SafeSet(GetServerDatePart, "CustomerPay", "PaymentDate", 0)
        DSMng.DS.SafeSet(ds.SafeGet("CashSales", "PartnersID", 0), "CustomerPay", "CustomerID", 0)
        DSMng.DS.SafeSet("BGN", "CustomerPay", "Currency", 0)
        DSMng.DS.SafeSet(ds.SafeGet("CashSales", "CompanyID", 0), "CustomerPay", "CompanyID", 0)
        DSMng.DS.SafeSet("A", "CustomerPay", "Origin", 0)

        ' WarehouseMasterID is copied from the cash sale only for SolneVo.
        If CommonRes.CurrentClient.Client = RKBaseClients.SolneVo Then
            DSMng.DS.SafeSet(ds.SafeGet("CashSales", "WarehouseMasterID", 0), "CustomerPay", "WarehouseMasterID", 0)
        End If

        row = DSMng.DS.Tables("CustomerPayDetl").NewRow
        DSMng.DS.Tables("CustomerPayDetl").Rows.Add(row)
        row("CashSalesID") = ds.SafeGet("CashSales", "ID", 0)
        ' The invoice link is made only for a SALE that already has an invoice. The same condition
        ' later decides whether that invoice's status is set to "I" after counting.
        If ds.SafeGet("CashSales", "Type", 0) = "SALE" AndAlso ds.SafeGet("CashSales", "InvoiceID", 0) <> Nothing Then
            row("InvoiceID") = ds.SafeGet("CashSales", "InvoiceID", 0)
        End If
        row("DocType") = "S"
        row("Amount") = Amount
        DSMng.Save()

        If CommonRes.SettingBool("PaymentsAutoCont") Then
            DSMng.DS.SafeSet(1, "VIEW", "MakeCounting", 0)
        End If
        AlrenorCommon.CustomerPayCounting(DSMng.DS)
        If ds.SafeGet("CashSales", "Type", 0) = "SALE" AndAlso ds.SafeGet("CashSales", "InvoiceID", 0) <> Nothing Then
            CommonDAL.UpdateInvoiceStatus(ds.SafeGet("CashSales", "InvoiceID", 0), "I")
        End If
        Return DSMng.DS
    End Function
End Class
