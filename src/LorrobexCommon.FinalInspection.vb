' Reads a bank statement CSV export into a BankStatement, closes selected manufacturing orders,
' creates final inspection detail rows with sampled quantities, loads one inspection run, and
' builds an invoice-versus-price-list report. The statement parser reads its tables in a fixed
' order, and each search starts where the previous table ended. FinalInspectionDetails keeps the
' sampling tables in fields: LoadSamplingPlan must fill them before GetInspectionQty reads them,
' which CreateQCDetailsForRun does. Option Compare Text makes the = and <> tests and the Select
' Case string matches in this file ignore case.
Option Compare Text

Imports System.IO
Imports CsvHelper
Imports CsvHelper.Configuration

Imports RKbaseCommon

Imports RKbaseControlLib.ControlLibRes
Imports System.ComponentModel
Imports RKbaseControlLib
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class LorrobexCommon

    ' Bank reconciliation by CSV
#Region "Bank Reconciliation"

    Public Shared Function GetBankStatement(filePath As String) As BankStatement
        Dim csv As String = File.ReadAllText(filePath)
        Dim thruMonths As Boolean = False
        ' These two replacements together turn each pair of double quotes into a single quote
        ' character before any table is cut out of the text.
        csv = csv.Replace("""""", "#!#!")
        csv = csv.Replace("#!#!", Chr(34))
        Dim regEx As System.Text.RegularExpressions.Regex
        Dim match As System.Text.RegularExpressions.Match
        ' Only the first "dd/dd/dd thru dd/dd/dd" range is examined. If its two dates differ, the
        ' export holds a separate last-day balance table for both the checking and the money
        ' market section, and thruMonths makes the code read it.
        regEx = New System.Text.RegularExpressions.Regex("(?<StartDate>\d\d/\d\d/\d\d)\s+thru\s+(?<EndDate>\d\d/\d\d/\d\d)")
        match = regEx.Match(csv)
        If match.Success Then
            If match.Groups("StartDate").Value <> match.Groups("EndDate").Value Then
                thruMonths = True
            End If
        End If

        Dim startIndex As Integer = 0
        ' Tables are read in this order: checking first-day balances, last-day balances (only for
        ' a date range), totals, credits and debits, then money market first-day balances,
        ' last-day balances and totals. Each call starts at the end index returned by the one
        ' before it.
        Dim checkingTbl1 As Tuple(Of Integer, String) = GetStateemntTable(startIndex, csv)
        Dim checkingTbl2 As Tuple(Of Integer, String)
        If thruMonths Then
            checkingTbl2 = GetStateemntTable(checkingTbl1.Item1, csv)
        Else
            ' For a single day the first-day table is reused, so CheckingBalancesLastDay gets the
            ' same rows as CheckingBalancesFirstDay.
            checkingTbl2 = checkingTbl1
        End If
        Dim checkingTbl3 As Tuple(Of Integer, String) = GetStateemntTable(checkingTbl2.Item1, csv)
        Dim checkingTbl4 As Tuple(Of Integer, String) = GetStateemntTable(checkingTbl3.Item1, csv)
        Dim checkingTbl5 As Tuple(Of Integer, String) = GetStateemntTable(checkingTbl4.Item1, csv)

        Dim mmTbl1 As Tuple(Of Integer, String) = GetStateemntTable(checkingTbl5.Item1, csv)
        Dim mmTbl2 As Tuple(Of Integer, String)
        If thruMonths Then
            mmTbl2 = GetStateemntTable(mmTbl1.Item1, csv)
        Else
            mmTbl2 = mmTbl1
        End If
        Dim mmTbl3 As Tuple(Of Integer, String) = GetStateemntTable(mmTbl2.Item1, csv)

        Dim result As New BankStatement

        ' Every table is parsed with the invariant culture and the platform line break. Each
        ' table's text starts at its "As of date" line, so that line is the first CSV line and is
        ' read as the header. ToList reads all records before the reader is replaced by the next
        ' one.
        Dim config As New Configuration.CsvConfiguration(Globalization.CultureInfo.InvariantCulture, Nothing)
        config.NewLine = Environment.NewLine
        Dim sr As StringReader = New StringReader(checkingTbl1.Item2)
        Dim parser As CsvReader = New CsvReader(sr, config, False)
        result.CheckingBalancesFirstDay = parser.GetRecords(Of BankStatementBalance).ToList()

        sr = New StringReader(checkingTbl2.Item2)
        parser = New CsvReader(sr, config, False)
        result.CheckingBalancesLastDay = parser.GetRecords(Of BankStatementBalance).ToList()

        sr = New StringReader(checkingTbl3.Item2)
        parser = New CsvReader(sr, config, False)
        result.CheckingTotals = parser.GetRecords(Of BankStatementTotal).ToList()

        sr = New StringReader(checkingTbl4.Item2)
        parser = New CsvReader(sr, config, False)
        result.CheckingCredits = parser.GetRecords(Of BankStatementCredit).ToList()

        sr = New StringReader(checkingTbl5.Item2)
        parser = New CsvReader(sr, config, False)
        result.CheckingDebits = parser.GetRecords(Of BankStatementDebit).ToList()

        sr = New StringReader(mmTbl1.Item2)
        parser = New CsvReader(sr, config, False)
        result.MMBalancesFirstDay = parser.GetRecords(Of BankStatementBalance).ToList()

        sr = New StringReader(mmTbl2.Item2)
        parser = New CsvReader(sr, config, False)
        result.MMBalancesLastDay = parser.GetRecords(Of BankStatementBalance).ToList()

        sr = New StringReader(mmTbl3.Item2)
        parser = New CsvReader(sr, config, False)
        result.MMTotals = parser.GetRecords(Of BankStatementTotal).ToList()

        Return result
    End Function

    ''' <summary>
    ''' Cuts out the text from the first "As of date" at or after startIndex up to the next "As of
    ''' date", or up to an earlier "Bank:" marker. Returns that end position so the caller can chain
    ''' calls.
    ''' </summary>
    Private Shared Function GetStateemntTable(startIndex As Integer, content As String) As Tuple(Of Integer, String)

        Dim subStartIdx As Integer = content.IndexOf("As of date", startIndex)
        Dim subEndIdx As Integer = content.IndexOf("As of date", subStartIdx + 1)

        Dim tmp As Integer
        tmp = content.IndexOf("Bank:", subStartIdx + 1)
        ' "Bank:" can only shorten a table that already has a following "As of date". When no
        ' later marker exists, subEndIdx is -1, this test fails, and the table runs to the end of
        ' the text.
        If tmp > 0 AndAlso tmp < subEndIdx Then
            subEndIdx = tmp
        End If

        Dim subContent As String
        ' With no following marker, the returned index is -1. Passing it as the start of a later
        ' call makes IndexOf throw, so only the last table read may run to the end of the text.
        If subEndIdx >= 0 Then
            subContent = content.Substring(subStartIdx, subEndIdx - subStartIdx)
        Else
            subContent = content.Substring(subStartIdx)
        End If
        ' Removes runs of six commas left by empty cells. For example, "Total,12.50,,,,,," becomes
        ' "Total,12.50". A run of seven commas would still leave one.
        subContent = subContent.Replace(",,,,,,", String.Empty)
        subContent = subContent.Trim()
        Return New Tuple(Of Integer, String)(subEndIdx, subContent)
    End Function

#End Region ' Bank reconciliation

#Region "MO Close"

    ''' <summary>
    ''' Returns False when nothing is selected, when the user does not answer Yes, or when any
    ''' update fails. All selected orders are set to 'CloseUsr' in one transaction, so a failure on
    ''' one order rolls back the orders updated before it.
    ''' </summary>
    Public Shared Function CloseMfgOrders(actionData As ActionData) As Boolean
        If actionData.SelectedRows.Count = 0 Then
            MessageBox.Show("Please select at least one Shop Order.",
                        "DraroVo", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return False
        End If
        If MessageBox.Show(String.Format("Are you sure you want to close {0} Shop Orders?",
                                         actionData.SelectedRows.Count), "DraroVo",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return False
        End If
        Try
            MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
            Dim sql As String
            Dim drv As DataRowView
            For Each drv In actionData.SelectedRows
                sql = "UPDATE MfgOrder SET OrderStatus='CloseUsr' WHERE MfgOrderID=@PARAM0"
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, drv("MfgOrderID"))
            Next
            MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
        Catch ex As Exception
            MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
            ErrHandler.ShowErr(ex, "")
            Return False
        End Try
        Return True
    End Function

#End Region ' MO Close

End Class

''' <summary>
''' Holds the sampling tables that LoadSamplingPlan loads for one partner. CreateQCDetailsForRun
''' reloads them on each call before computing quantities.
''' </summary>
Public Class FinalInspectionDetails

    Private dtSamplingPlan As DataTable
    Private dtMajor As DataTable
    Private dtMinor As DataTable

    ''' <summary>
    ''' Looks up the run's component finish, operation, header and partner, then calls the full
    ''' overload. Only the first row is used, and a runID with no matching row makes Rows(0) throw.
    ''' </summary>
    Public Sub CreateQCDetailsForRun(qty As Integer, runID As Integer)
        Dim sq As String = "SELECT r.*, tc.StartTime, tc.EndTime, tc.WorkUnitsID, " &
"exact.fGetOperPartner(od.ID) PartnersID, " &
"wu.Description AS WorkUnitsDescription, tc.OperationDetailID, o.Number AS OperationNumber, " &
"o.Name AS OperationName, od.OperationID, em.EmployeeName, em.EmployeeNo, l.ComponentFinish " &
"FROM FinalInspectionRun r " &
"INNER JOIN TimeCard tc ON tc.ID=r.TimeCardID " &
"INNER JOIN WorkUnits wu ON tc.WorkUnitsID=wu.WorkUnitsID " &
"INNER JOIN OperationDetail od ON tc.OperationDetailID=od.ID " &
"INNER JOIN OperationDef o ON od.OperationID=o.OperationID " &
"INNER JOIN EmployeeMaster em ON tc.EmployeeID=em.EmployeeNo " &
"INNER JOIN MfgLot l ON l.MfgLotID=od.MfgLotID " &
"WHERE r.ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sq, False, runID)
        Dim componentID As String = dt.Rows(0).Item("ComponentFinish").ToString()
        Dim partnersID As Integer = CommonRes.GetInt(dt.Rows(0).Item("PartnersID"))
        Dim headerID As Integer = CommonRes.GetInt(dt.Rows(0).Item("FinalInspectionHeaderID"))
        Dim timeCardID As Integer = CommonRes.GetInt(dt.Rows(0).Item("TimeCardID"))
        Dim operationID As Integer = CommonRes.GetInt(dt.Rows(0).Item("OperationID"))
        CreateQCDetailsForRun(qty, runID, componentID, operationID, headerID, partnersID)
    End Sub

    ''' <summary>
    ''' Adds one NEW FinalInspectionDetail row for each in-process QC detail of the component and
    ''' operation that is flagged for final inspection. All the rows are written by the single
    ''' Update call at the end.
    ''' </summary>
    Public Sub CreateQCDetailsForRun(qty As Integer, runID As Integer, componentID As String, operationID As Integer, headerID As Integer, partnersID As Integer)
        Dim dtInProcessDetail As DataTable = GetQCDetail(componentID, operationID)
        ' The WHERE 1=2 query returns no rows. It is used only to get an empty table with the
        ' FinalInspectionDetail columns for building new rows.
        Dim dtInspectionDetail As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM FinalInspectionDetail WHERE 1=2", True)
        LoadSamplingPlan(partnersID)
        For Each drInProcessDetail As DataRow In dtInProcessDetail.Rows
            If Not CommonRes.GetBool(drInProcessDetail("FinalInspection")) Then
                Continue For
            End If
            Dim drInspectionDetail As DataRow = dtInspectionDetail.NewRow()
            drInspectionDetail("FinalInspectionRunID") = runID
            drInspectionDetail("InProcessQCDetailID") = drInProcessDetail("ID")
            drInspectionDetail("FinalInspectionHeaderID") = headerID
            ' The inspected quantity depends on the QC detail's Type: the whole run for "Cr", or a
            ' sampling size for "Mj" and "Mi".
            drInspectionDetail("InspectedQty") = GetInspectionQty(qty, CStr(drInProcessDetail("Type")))
            drInspectionDetail("Status") = "NEW"
            dtInspectionDetail.Rows.Add(drInspectionDetail)
        Next
        MSSqlHelper.GlobalMSSqlHelper.Update(dtInspectionDetail)
    End Sub

    Private Function GetInspectionQty(runQty As Integer, type As String) As Integer
        ' Any other type, and a sampling table with no rows, return 0, the default value of the
        ' Function.
        Select Case type
            Case "Cr"
                Return runQty
            Case "Mj"
                For Each drMajor As DataRow In dtMajor.Rows
                    ' Rows are sorted by MaxLotSize ascending. The loop returns the SamplingSize of
                    ' the first row whose MaxLotSize is not below runQty. With rows (50,5),
                    ' (200,20), (1000,80): runQty 120 gives 20, runQty 30 gives 5, and runQty
                    ' 5000 gives 80 because control falls through the Select.
                    GetInspectionQty = CommonRes.GetInt(drMajor("SamplingSize"))
                    If CommonRes.GetInt(drMajor("MaxLotSize")) >= runQty Then
                        Return GetInspectionQty
                    End If
                Next
            Case "Mi"
                ' This follows the same lookup rule as the major branch, using the minor sampling
                ' rows.
                For Each drMinor As DataRow In dtMinor.Rows
                    GetInspectionQty = CommonRes.GetInt(drMinor("SamplingSize"))
                    If CommonRes.GetInt(drMinor("MaxLotSize")) >= runQty Then
                        Return GetInspectionQty
                    End If
                Next
        End Select
    End Function

    Public Function GetQCDetail(componentID As String, operationDefID As Integer) As DataTable
        ' @PARAM0 is bound to componentID and @PARAM1 to operationDefID, in the order the values
        ' are passed.
        Dim sql As String = "SELECT * FROM InProcessQCDetail WHERE OperationID=@PARAM1 AND InProcessQCHeaderID IN (SELECT ID FROM InProcessQCHeader WHERE ComponentID=@PARAM0)"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, True, componentID, operationDefID)
    End Function

    ''' <summary>
    ''' A partner with no SamplingPlan rows falls back to the default tables, where PartnersID is
    ''' null or 0. A partner that has plan rows uses only its own major and minor tables. If such a
    ''' partner has, for example, no major rows, its "Mj" details get a quantity of 0 rather than
    ''' the default sampling size.
    ''' </summary>
    Private Sub LoadSamplingPlan(partnersID As Integer)
        dtSamplingPlan = GetSamplingPlan(partnersID)
        If dtSamplingPlan.Rows.Count = 0 Then
            dtSamplingPlan = GetDefaultSamplingPlan()
            dtMinor = GetDefaltMinorSampling()
            dtMajor = GetDefaltMajorSampling()
        Else
            dtMinor = GetMinorSampling(partnersID)
            dtMajor = GetMajorSampling(partnersID)
        End If
    End Sub

    Public Function GetSamplingPlan(partnersID As Integer) As DataTable
        Dim sql As String = "SELECT * FROM SamplingPlan WHERE PartnersID=@PARAM0"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)
    End Function

    Public Function GetDefaultSamplingPlan() As DataTable
        Dim sql As String = "SELECT * FROM SamplingPlan WHERE IsNull(PartnersID, 0)=0"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
    End Function

    Public Function GetMajorSampling(partnersID As Integer) As DataTable
        ' The ascending MaxLotSize order is what lets GetInspectionQty stop at the first row large
        ' enough for the run.
        Dim sql As String = "SELECT * FROM MajorSamplingRequirements WHERE PartnersID=@PARAM0 ORDER BY MaxLotSize ASC"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)
    End Function

    Public Function GetDefaltMajorSampling() As DataTable
        Dim sql As String = "SELECT * FROM MajorSamplingRequirements WHERE IsNull(PartnersID,0)=0 ORDER BY MaxLotSize ASC"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
    End Function

    Public Function GetMinorSampling(partnersID As Integer) As DataTable
        Dim sql As String = "SELECT * FROM MinorSamplingRequirements WHERE PartnersID=@PARAM0 ORDER BY MaxLotSize ASC"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, partnersID)
    End Function

    Public Function GetDefaltMinorSampling() As DataTable
        Dim sql As String = "SELECT * FROM MinorSamplingRequirements WHERE IsNull(PartnersID, 0)=0 ORDER BY MaxLotSize ASC"
        Return MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
    End Function

End Class

Public Class FinalInspectionRun
    Public Property ID As Integer

    Public Property RunQty As Integer

    Public Property DateCreated As Date

    Public Property TimeCardID As Integer

    Public Property DepartmentID As Integer

    Public Property ComponentFinish As String

    Public Property OperationDetailID As Long

    Public Property MfgLotID As Integer

    Public Property EmployeeID As Integer

    Public Property ReceiptToReleaseID As Integer

    Public Property Next_OperationDetailID As Long

    Public Property Prev_OperationDetailID As Long

    Public Property ComponentType As String

    Public Property Status As String

    ''' <summary>
    ''' The properties are filled only when the view returns exactly one row. Otherwise they keep
    ''' their default values, such as 0, Nothing and Date.MinValue.
    ''' </summary>
    Public Sub New(id As Integer)
        Dim sql As String = "select * from vFinalInspectionRun_Inventory where ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, id)
        If dt.Rows.Count = 1 Then LoadFromRow(dt.Rows(0))
    End Sub

    Public Sub New(dr As DataRow)
        LoadFromRow(dr)
    End Sub

    ''' <summary>
    ''' The row must contain every column read here. Both constructors rely on this, whether the row
    ''' comes from the view or from the caller.
    ''' </summary>
    Private Sub LoadFromRow(dr As DataRow)
        Me.ID = CommonRes.GetInt(dr("ID"))
        Me.RunQty = CommonRes.GetInt(dr("RunQty"))
        Me.DateCreated = CommonRes.GetDate(dr("DateCreated"))
        Me.TimeCardID = CommonRes.GetInt(dr("TimeCardID"))
        Me.DepartmentID = CommonRes.GetInt(dr("DepartmentID"))
        Me.ComponentFinish = CommonRes.GetStr(dr("ComponentFinish"))
        Me.OperationDetailID = CommonRes.GetLong(dr("OperationDetailID"))
        Me.MfgLotID = CommonRes.GetInt(dr("MfgLotID"))
        Me.EmployeeID = CommonRes.GetInt(dr("EmployeeID"))
        Me.ReceiptToReleaseID = CommonRes.GetInt(dr("ReceiptToReleaseID"))
        Me.Next_OperationDetailID = CommonRes.GetLong(dr("Next_OperationDetailID"))
        Me.Prev_OperationDetailID = CommonRes.GetLong(dr("Prev_OperationDetailID"))
        Me.ComponentType = CommonRes.GetStr(dr("ComponentType"))
        Me.Status = CommonRes.GetStr(dr("Status"))
    End Sub
End Class
Public Class TelrariaReports

    ''' <summary>
    ''' Lists invoice lines of type 'I' dated from startDate through endDate, both included,
    ''' filtered by the exact.fMatchExpCenter test. Lines for components with a partner sales price
    ''' list also get list-price comparison columns.
    ''' </summary>
    Public Shared Function SalesComparePriceListPrice(startDate As DateTime, endDate As DateTime, expCenter As String) As DataTable

        Dim sql As String = "select m.InvoiceID, m.CurrencyID, m.InvoiceNo, m.InvoiceDate, p.PartnersID, p.PartnerName, d.EntityID, e.EntityType, d.EntityDesc, d.UnitPrice, d.Qty,
d.UnitPrice * d.Qty AS Amount, pl.ID PriceListHeaderID, pl.Name AS PriceListName from InvoiceMaster m
JOIN InvoiceDetail d on d.InvoiceID=m.InvoiceID
JOIN vEntities e on e.ID=d.EntityID
JOIN Partners p on p.PartnersID=m.PartnersID
OUTER APPLY (SELECT TOP 1 plh.ID, plh.Name FROM PriceListHeader plh WHERE plh.PartnersID=m.PartnersID AND plh.Type='S') AS pl 
WHERE m.InvoiceType='I'
and m.InvoiceDate>=@PARAM0 
AND m.InvoiceDate<=@PARAM1
AND exact.fMatchExpCenter(@PARAM2, e.IsLion)=1"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, startDate, endDate, expCenter)

        dt.Columns.Add("PriceListUnitPrice", GetType(Double))
        dt.Columns.Add("PriceListAmount", GetType(Double))
        dt.Columns.Add("UnitPriceDiff", GetType(Double))
        dt.Columns.Add("AmountDiff", GetType(Double))
        dt.Columns.Add("PctDiff", GetType(Double))
        dt.Columns.Add("HasDiff", GetType(Integer))

        Dim priceListID As Integer
        Dim unitPrice As Double
        For Each dr As DataRow In dt.Rows
            priceListID = CommonRes.GetInt(dr("PriceListHeaderID"))
            ' Lines without a price list, or whose entity is not "Comp", are skipped, and their
            ' added columns stay null.
            If priceListID <= 0 Or CommonRes.GetStr(dr("EntityType")) <> "Comp" Then
                Continue For
            End If
            ' The list price is looked up as of endDate for every line, whatever the invoice's own
            ' date.
            unitPrice = PriceHelper.FindComponentUnitPrice(MSSqlHelper.GlobalMSSqlHelper, priceListID, CStr(dr("EntityID")), endDate, False, True, True)
            dr("PriceListUnitPrice") = unitPrice
            ' Example: Qty 10, UnitPrice 5.50 and list price 5.00 give PriceListAmount 50,
            ' UnitPriceDiff 0.50, AmountDiff 55 - 50 = 5, PctDiff 55 / 50 - 1 = 0.1 and HasDiff 1.
            dr("PriceListAmount") = unitPrice * CommonRes.GetDbl(dr("Qty"))
            dr("UnitPriceDiff") = CommonRes.GetDbl(dr("UnitPrice")) - unitPrice
            dr("AmountDiff") = CommonRes.GetDbl(dr("Amount")) - CommonRes.GetDbl(dr("PriceListAmount"))
            ' PctDiff is set only when the list amount is above one cent, which avoids dividing by
            ' zero. Otherwise it stays null.
            If CommonRes.GetDbl(dr("PriceListAmount")) > 0.01 Then
                dr("PctDiff") = CommonRes.GetDbl(dr("Amount")) / CommonRes.GetDbl(dr("PriceListAmount")) - 1
            End If
            ' A line is flagged only when its amount differs by more than a cent from a list
            ' amount that is itself above a cent.
            If Math.Abs(CommonRes.GetDbl(dr("AmountDiff"))) > 0.01 And CommonRes.GetDbl(dr("PriceListAmount")) > 0.01 Then
                dr("HasDiff") = 1
            Else
                dr("HasDiff") = 0
            End If
        Next

        Return dt

    End Function


End Class
