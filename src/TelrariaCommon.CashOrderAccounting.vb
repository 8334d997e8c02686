' Posts general-ledger journal entries for two kinds of source document held in an RKbaseDataSet:
' cash orders and warehouse requests. Each routine reads header values from row 0 of named tables
' and a "VIEW" table and builds a JournalHeader with debit and credit details. It saves a header
' only when it holds more than one detail. Dimension collections (department, employee, XML-stored
' extras) are merged and attached to details. Option Compare Text makes the = comparisons of
' strings below case-insensitive, so "Cash" matches "cash".
Option Compare Text

Imports RKbaseCommon
Imports RKbaseCommon.CommonRes


Partial Public Class TelrariaCommon
    Public Shared Function CashOrderCounting(ByVal ds As RKbaseDataSet) As Boolean
        ' When clearing the earlier postings reports failure, the method still returns True,
        ' without posting anything.
        If Not ClearCashOrdeCounting(ds) Then Return True
        ' Rejected and new orders get no entry.
        If InList(ds.SafeGet("CashOrder", "Status", 0), "REJECTED", "NEW") Then Return True
        '=======================================================================================
        '		The accounting entry is:
        '	   for customer advance payment:
        '		904.X	DDS		XXXX		USD
        '		 904.X	K/S		XXXX     	USD
        '=======================================================================================

        Dim departmentDimension As JournalDetailAttributeCollection = GetDepartmentDimension(ds.SafeGet("CashOrder", "DepartmentID", 0))
        ' The employee dimension is added only when the order names an employee.
        If ds.SafeGet("CashOrder", "EmployeeID", 0) <> Nothing Then departmentDimension.MergeDimensions(GetEmployeeDimension(ds.SafeGet("CashOrder", "EmployeeID", 0)), False)
        ' The column check lets datasets that lack OtherDimensions pass without error.
        If ds.Tables("CashOrder").Columns.Contains("OtherDimensions") Then
            Dim otherDimensions As JournalDetailAttributeCollection = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("CashOrder", "OtherDimensions", 0)))
            departmentDimension.MergeDimensions(otherDimensions, False)
        End If

        Dim bankAccount As String
        Dim mainDimensionS As JournalDetailAttributeCollection
        ' Cash payments take the cash account key from the order; every other payment type takes
        ' it from the BankAccounts row.
        If ds.SafeGet("CashOrder", "PaymentType", 0) = "cash" Then
            bankAccount = ds.SafeGet("CashOrder", "CashAccKey", 0)
        Else
            bankAccount = ds.SafeGet("BankAccounts", "AccountKey", 0)
        End If
        ' In VB, comparing a String to Nothing also matches "", so an empty account key throws as
        ' well.
        If bankAccount = Nothing Then Throw New Exception("Невалидна парична сметка.")
        ' Only money accounts whose key starts with "42" carry dimensions. For example, "4210"
        ' gets the department dimension and "5010" gets none.
        If bankAccount.StartsWith("42") Then mainDimensionS = departmentDimension Else mainDimensionS = Nothing

        Dim dh As New JournalHeader("CashOrder", ds.SafeGet("CashOrder", "ID", 0), ds.SafeGet("CashOrder", "Date", 0), ds.SafeGet("CashOrder", "Notes", 0), Nothing, ds.SafeGet("CashOrder", "CompanyID", 0))
        ' IN debits the money account and credits the client account; OUT does the reverse. Any
        ' other Type adds no details, so nothing is saved.
        If ds.SafeGet("CashOrder", "Type", 0) = "IN" Then
            dh.AddDetail(AccountHelper.DebitStr, bankAccount, ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), Nothing, 0, Nothing, mainDimensionS)
            ' With a zero ClientQty only the money-side line exists. The one-detail header is then
            ' skipped by the save check below.
            If ds.SafeGet("VIEW", "ClientQty", 0) <> 0 Then
                If ds.SafeGet("VIEW", "ClientAccKey", 0) = Nothing Then
                    ' For JALTETIA a missing client account is an error. Other clients get False
                    ' and nothing is saved.
                    If CurrentClient.Client = AllClientsEnum.JALTETIA Then Throw New Exception("Невалидна кореспондентска сметка.") Else Return False
                Else
                    dh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), Nothing, 0, Nothing, departmentDimension)
                End If
            End If
        ElseIf ds.SafeGet("CashOrder", "Type", 0) = "OUT" Then
            dh.AddDetail(AccountHelper.CreditStr, bankAccount, ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), Nothing, 0, Nothing, mainDimensionS)
            If ds.SafeGet("VIEW", "ClientQty", 0) <> 0 Then
                If ds.SafeGet("VIEW", "ClientAccKey", 0) = Nothing Then
                    If CurrentClient.Client = AllClientsEnum.JALTETIA Then Throw New Exception("Невалидна кореспондентска сметка.") Else Return False
                Else
                    dh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ClientAccKey", 0), ds.SafeGet("VIEW", "ClientAmt", 0), ds.SafeGet("VIEW", "ClientQty", 0), Nothing, 0, Nothing, departmentDimension)
                End If
            End If
        End If
        ' A one-sided entry would not balance, so it is never saved.
        If dh.Details.Count > 1 Then dh.Save()

        ' For JALTETIA, an outgoing KAO payment in a company with a consolidation company is also
        ' posted in that company, tagged "KAO_Copy".
        If CurrentClient.Client = AllClientsEnum.JALTETIA AndAlso ds.SafeGet("Company", "ConsolidationCompanyID", 0) > 0 AndAlso ds.SafeGet("CashOrder", "IsKAOPayment", 0) = True AndAlso ds.SafeGet("CashOrder", "Type", 0) = "OUT" Then
            'just reverse in other company
            Dim dr As JournalDetail = dh.Details(0)
            Dim dh1 As New JournalHeader("CashOrder", ds.SafeGet("CashOrder", "ID", 0), ds.SafeGet("CashOrder", "Date", 0), ds.SafeGet("CashOrder", "Notes", 0), "KAO_Copy", ds.SafeGet("Company", "ConsolidationCompanyID", 0))
            ' The copy credits the KAO account with the money-side amount, then repeats each debit
            ' line of the original.
            dh1.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "KAOAccKey", 0), dr.Amount, dr.Qty, "", 0, "", departmentDimension)
            For Each dr In dh.Details
                If dr.Type = AccountHelper.DebitStr Then
                    dh1.AddDetail(AccountHelper.DebitStr, dr.AccountKey, dr.Amount, dr.Qty, "", 0, "", departmentDimension)
                End If
            Next
            If dh1.Details.Count > 1 Then dh1.Save()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Re-posts a warehouse request. While its period is open, it deletes the old postings and
    ''' posts an expense debit against one material credit per detail row, plus an optional transfer
    ''' to a distribution account. Finally it marks the request as posted. It returns False when the
    ''' period is closed or no expense account exists.
    ''' </summary>
    Public Shared Function WarehouseRequestCounting(ByVal ds As RKbaseDataSet) As Boolean
        If Not IsYPClosed(ds.SafeGet("WarehouseRequestHeader", "Date", 0)) Then
            Dim queryStr As String = "delete from GLJournalHeader where ReferenceID=@PARAM0 and JournalCode=@PARAM1"
            ' Deleting earlier entries first keeps repeated runs from posting the same request
            ' twice.
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(queryStr, GetStr(ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0)), "WhRequest")
        Else
            Return False
        End If
        '=======================================================================================
        '		The accounting entry is:
        '	   Прехвърляне на технически материали:
        '		902	DDS		XXXX		USD
        '		   AA	K/S		XXXX  		USD
        '=======================================================================================
        If ds.SafeGet("VIEW", "ExpAccKey", 0) = Nothing Then
            ' At this point the old entries are already deleted, so this exit leaves the request
            ' with no postings.
            Return False
        End If

        Dim dimensions As JournalDetailAttributeCollection
        Dim dh As JournalHeader
        Dim dimensionsDS As JournalDetailAttributeCollection
        '================================================================================================================================
        '================================================================================================================================
        Dim dt As Date = GetDate(ds.SafeGet("WarehouseRequestHeader", "Date", 0))
        ' The entry is dated on the last day of the request's month; any day in a 30-day month
        ' posts on day 30.
        Dim acdt As Date = New Date(dt.Year, dt.Month, Date.DaysInMonth(dt.Year, dt.Month))
        ' Company "1" is passed as a fixed value here.
        dh = New JournalHeader("WhRequest", ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0), acdt, ds.SafeGet("WarehouseRequestHeader", "Reason", 0), "", "1")
        dimensions = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("WarehouseRequestHeader", "MainDimension", 0)))
        ' ExpAmt is passed as both the amount and the quantity.
        dh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, dimensions)
        For Each dr As DataRow In ds.Tables("WarehouseRequestDetail").Rows
            ' Fields of deleted rows cannot be read in ADO.NET, so those rows are skipped.
            If dr.RowState = DataRowState.Deleted Then Continue For
            dimensionsDS = JournalDetailAttributeCollection.FromXML(GetStr(ds.SafeGet("Dimensions", dr)))
            dimensionsDS.MergeDimensions(dimensions, True)
            ' Each material line carries its row's EntityID and its own dimensions merged with the
            ' header's MainDimension.
            dh.AddDetail(AccountHelper.CreditStr, dr("MatlAccKey"), ds.SafeGet("MatlAmt", dr), ds.SafeGet("Qty", dr), Nothing, 0, ds.SafeGet("EntityID", dr), dimensionsDS)
        Next
        If dh.Details.Count > 1 Then dh.Save()
        '============= 
        If ds.SafeGet("VIEW", "DistAccKey", 0) <> Nothing Then
            ' The second entry moves the full expense amount from the expense account to the
            ' distribution account.
            dh = New JournalHeader("WhRequest", ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0), acdt, Nothing, "", "1")
            dh.AddDetail(AccountHelper.CreditStr, ds.SafeGet("VIEW", "ExpAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, dimensions)
            dh.AddDetail(AccountHelper.DebitStr, ds.SafeGet("VIEW", "DistAccKey", 0), ds.SafeGet("VIEW", "ExpAmt", 0), ds.SafeGet("VIEW", "ExpAmt", 0), Nothing, 0, Nothing, dimensions)
            If dh.Details.Count > 1 Then dh.Save()
        End If
        '================================================================================================================================
        '================================================================================================================================
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update WarehouseRequestHeader set AccStatus=1 where WarehouseRequestHeaderID=@PARAM0", ds.SafeGet("WarehouseRequestHeader", "WarehouseRequestHeaderID", 0))

        ' True is returned after the AccStatus update, whether or not a distribution entry was
        ' made.
        Return True
    End Function

End Class
