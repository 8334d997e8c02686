' Wraps one general-ledger journal order: a header row and its detail rows, held in two DataTables
' filled through AccountDAL, with one JournalDetail object per detail row kept in mDetails. Every
' constructor calls Load, which fetches or creates the header row and then builds the detail list,
' and the header properties read and write that row directly. Callers add or remove details, then
' Save orders them, validates, writes the header before the details so the details can take its
' ID, and then writes each detail's attributes and any finishing order. Under Option Compare Text,
' string equality here, such as Type and AttrID checks, ignores case.
Option Compare Text

Imports System.Data
Imports System.Data.SqlClient
Imports RKbaseCommon

Public Class JournalHeader

  ''' <summary>
  ''' Header table; after Load, mRow is its single row, either fetched or newly added.
  ''' </summary>
  Private mData As DataTable
  ''' <summary>
  ''' Detail table whose rows back the JournalDetail objects in mDetails, so a detail must be
  ''' removed from both, as RemoveDetail does.
  ''' </summary>
  Private mDetailData As DataTable
  Private mRow As DataRow
  Private mDetails As List(Of JournalDetail)
  ''' <summary>
  ''' Read only by Load when it creates a new header row; stays 0 unless the third constructor sets
  ''' it before calling Load.
  ''' </summary>
  Private mCompanyID As Integer

  Public ReadOnly Property Details As List(Of JournalDetail)
    Get
      Return mDetails
    End Get
  End Property

  Public ReadOnly Property DetailData As DataTable
    Get
      Return mDetailData
    End Get
  End Property

  Public ReadOnly Property ID As Integer
    Get
      Return GetInt(mRow("ID"))
    End Get
  End Property

  Public ReadOnly Property OrderNum As Integer
    Get
      Return GetInt(mRow("OrderNum"))
    End Get
  End Property

  Public Property OrderDate As Date
    Get
      Return GetDate(mRow("Date"))
    End Get
    Set(value As Date)
      mRow("Date") = GetForParam2(value)
    End Set
  End Property

  Public Property ReferenceID As String
    Get
      Return mRow("ReferenceID").ToString
    End Get
    Set(value As String)
      mRow("ReferenceID") = GetForParam2(value)
    End Set
  End Property

  Public Property JournalCode As String
    Get
      Return mRow("JournalCode").ToString
    End Get
    Set(value As String)
      mRow("JournalCode") = GetForParam2(value)
    End Set
  End Property

  Public Property Description As String
    Get
      Return mRow("Description").ToString
    End Get
    Set(value As String)
      mRow("Description") = GetForParam2(value)
    End Set
  End Property

  Public Property Reference As String
    Get
      Return mRow("Reference").ToString
    End Get
    Set(value As String)
      mRow("Reference") = GetForParam2(value)
    End Set
  End Property

  Public Property Rejected As Boolean
    Get
      Return GetBool(mRow("Rejected"))
    End Get
    Set(value As Boolean)
      mRow("Rejected") = GetForParam2(value)
    End Set
  End Property

  Public Property CompanyID As Integer
    Get
      ' CompanyID is stored in the CompanyCode column; 1 is the fallback value handed to GetInt.
      Return GetInt(mRow("CompanyCode"), 1)
    End Get
    Set(value As Integer)
      mRow("CompanyCode") = GetForParam2(value)
    End Set
  End Property

  Public ReadOnly Property CreatedOn As Date
    Get
      Return GetDate(mRow("CreatedOn"))
    End Get
  End Property

  Public ReadOnly Property CreatedBy As Integer
    Get
      Return GetInt(mRow("CreatedBy"))
    End Get
  End Property

  Public ReadOnly Property EmployeeName As String
    Get
      Return mRow("EmployeeName").ToString
    End Get
  End Property

  Public ReadOnly Property ModifiedOn As Date
    Get
      Return GetDate(mRow("ModifiedOn"))
    End Get
  End Property

  Public ReadOnly Property ModifiedBy As Integer
    Get
      Return GetInt(mRow("ModifiedBy"))
    End Get
  End Property

  Public ReadOnly Property ModifiedByName As String
    Get
      Return mRow("ModifiedByName").ToString
    End Get
  End Property

  Public ReadOnly Property TotalCreditAmount As Double
    Get
      ' Only details whose Type matches the credit string are summed; details of any other type
      ' count toward neither total.
      Dim s As Double = 0
      For Each det As JournalDetail In mDetails
        If det.Type = AccountHelper.CreditStr Then
          s += det.Amount
        End If
      Next
      Return s
    End Get
  End Property

  Public ReadOnly Property TotalDebitAmount As Double
    Get
      Dim s As Double = 0
      For Each det As JournalDetail In mDetails
        If det.Type = AccountHelper.DebitStr Then
          s += det.Amount
        End If
      Next
      Return s
    End Get
  End Property

  Public ReadOnly Property TotalDiff As Double
    Get
      ' Positive when debits exceed credits, e.g. debits 100 and credits 60 give 40; Validate
      ' rejects any difference beyond ZeroEps.
      Return TotalDebitAmount - TotalCreditAmount
    End Get
  End Property

  Public Sub New()
    mDetails = New List(Of JournalDetail)
    ' -1 is passed so that, when the fetch finds no header, Load takes its new-row branch.
    Load(-1)
  End Sub

  Public Sub New(id As Integer)
    mDetails = New List(Of JournalDetail)
    Load(id)
  End Sub

  Public Sub New(JournalCode As String, ReferenceID As String, OrderDate As Date, Optional Description As String = "",
                 Optional Reference As String = "", Optional CompanyID As String = "1")
    mDetails = New List(Of JournalDetail)
    ' Must be set before Load, which copies it into the new row; the String argument is converted
    ' implicitly to Integer.
    mCompanyID = CompanyID
    Load(-1)
    Me.ReferenceID = ReferenceID
    Me.JournalCode = JournalCode
    Me.OrderDate = OrderDate
    Me.Description = Description
    Me.Reference = Reference
    Me.CompanyID = CompanyID
  End Sub

  Public Sub Save()
    ' Sort order is set and validation run before anything is written, so a throw from Validate
    ' leaves the database untouched.
    SetDetailSortOrder()
    Validate()
    ' For a new header the next order number is fetched again at save time and replaces the one
    ' given in Load if it differs, and the creation stamps are reset to the save time.
    If mRow.RowState = DataRowState.Added Then
      Dim n As Integer = AccountDAL.GetNextOrderNum
      If GetInt(mRow("OrderNum")) <> n Then
        mRow("OrderNum") = n
      End If
      mRow("CreatedOn") = GetServerDate()
      mRow("CreatedBy") = CommonRes.CurrentUser.EmployeeID
    End If
    mRow("ModifiedOn") = GetServerDate()
    mRow("ModifiedBy") = CommonRes.CurrentUser.EmployeeID
    ' The header is written first, and its ID is read right afterwards to link the detail rows.
    MSSqlHelper.GlobalMSSqlHelper.Update(mData)
    For Each rw As DataRow In mDetailData.Rows
      ' AndAlso binds tighter than OrElse, so deleted rows are skipped, added rows are always
      ' relinked, and other rows are relinked only when their header ID differs.
      If rw.RowState <> DataRowState.Deleted AndAlso GetInt(rw("GLJournalHeaderID")) <> GetInt(mRow("ID")) OrElse rw.RowState = DataRowState.Added Then
        rw("GLJournalHeaderID") = mRow("ID")
      End If
    Next
    MSSqlHelper.GlobalMSSqlHelper.Update(mDetailData)
    Dim attr As JournalDetailAttribute
    Dim attrs As JournalDetailAttributeCollection
    ' Details now have their stored IDs, so each attribute is pointed at its detail's ID before
    ' the attributes are rewritten.
    For Each jd As JournalDetail In Details
      For Each jda As JournalDetailAttribute In jd.Attributes
        If jda.GlJournalDetailID <> jd.ID Then
          jda.GlJournalDetailID = jd.ID
        End If
      Next
      attrs = jd.Attributes
      ' Client-specific default attributes, each added only when the detail has no attribute with
      ' that AttrID yet.
      If CommonRes.CurrentClient.Client = CommonRes.RKbaseClients.AlriDor Then
        If GetInt(jd.ExpenseCenterID) <> 0 Then
          ' Centers 1, 7 and 8 become AD_PROJECT and centers 2 to 6 become AD_EXPCENT, both
          ' holding the center ID as text, e.g. center 3 gives AD_EXPCENT "3"; any other center
          ' stores the first five characters of its AccExpenseCenter name as AD_TC, if the lookup
          ' succeeds.
          Select Case jd.ExpenseCenterID
            Case 1, 7, 8
              If attrs Is Nothing OrElse Not attrs.Exists(Function(x) x.AttrID = "AD_PROJECT") Then
                attr = jd.AddAttribute("AD_PROJECT", GetStr(jd.ExpenseCenterID))
              End If
            Case 2, 3, 4, 5, 6 'TC XX
              If attrs Is Nothing OrElse Not attrs.Exists(Function(x) x.AttrID = "AD_EXPCENT") Then
                attr = jd.AddAttribute("AD_EXPCENT", GetStr(jd.ExpenseCenterID))
              End If
            Case Else
              Dim oob
              If afFileLookUp("AccExpenseCenter", oob, "Name", "ID", jd.ExpenseCenterID) Then
                If attrs Is Nothing OrElse Not attrs.Exists(Function(x) x.AttrID = "AD_TC") Then
                  jd.AddAttribute("AD_TC", afLeft(GetStr(oob), 5))
                End If
              End If
          End Select
        End If
        If jd.EntityID <> sNull Then
          If attrs Is Nothing OrElse Not attrs.Exists(Function(x) x.AttrID = "AD_ENTITY") Then
            attr = jd.AddAttribute("AD_ENTITY", jd.EntityID)
          End If
          If attrs Is Nothing OrElse Not attrs.Exists(Function(x) x.AttrID = "AD_PROJECT") Then
            ' When the entity's Component row has IsLion set, the detail gets AD_PROJECT "7".
            If GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select IsLion from Component where ID=@PARAM0", jd.EntityID)) Then
              attr = jd.AddAttribute("AD_PROJECT", "7")
            End If
          End If
        End If
      ElseIf CommonRes.CurrentClient.Client = CommonRes.RKbaseClients.ValdeNia_ Then
        If jd.EntityID <> sNull Then
          If attrs Is Nothing OrElse Not attrs.Exists(Function(x) x.AttrID = "AD_ENTITY") Then
            attr = jd.AddAttribute("AD_ENTITY", jd.EntityID)
          End If
        End If
      End If
      ' Runs after the defaults above, so the added attributes are written too.
      SaveAttributes(jd)
      SaveFinishOrder(jd, Me)
    Next
  End Sub

  ''' <summary>
  ''' Replaces the separate balancing order linked to a detail: any earlier one is deleted, and when
  ''' FinishAccKey is set a new two-line order is built and saved.
  ''' </summary>
  Private Sub SaveFinishOrder(ByRef jd As JournalDetail, parentJh As JournalHeader)
    Dim sql As String
    If jd.FinishGLJournalHeaderID > 0 Then
      'delete the old order
      sql = "DELETE FROM GLJournalHeader WHERE ID=@PARAM0"
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, jd.FinishGLJournalHeaderID)
    End If
    If jd.FinishAccKey <> sNull Then
      'create order header
      Dim jh As New JournalHeader(Nothing, Nothing, parentJh.OrderDate, "", parentJh.OrderNum, parentJh.CompanyID)
      'add detail to it
      If jd.Type = AccountHelper.DebitStr Then
        jh.AddDetail(AccountHelper.DebitStr, jd.FinishAccKey, jd.Amount, jd.Qty, Nothing, Nothing, jd.EntityID, jd.Attributes)
        jh.AddDetail(AccountHelper.CreditStr, jd.AccountKey, jd.Amount, jd.Qty, Nothing, Nothing, jd.EntityID, jd.Attributes)
      Else
        jh.AddDetail(AccountHelper.CreditStr, jd.FinishAccKey, jd.Amount, jd.Qty, Nothing, Nothing, jd.EntityID, jd.Attributes)
        jh.AddDetail(AccountHelper.DebitStr, jd.AccountKey, jd.Amount, jd.Qty, Nothing, Nothing, jd.EntityID, jd.Attributes)
      End If
      jh.Save()
      ' The detail rows were already written, so the link to the new order is set with a direct
      ' UPDATE and mirrored on the in-memory detail.
      sql = "UPDATE GLJournalDetail SET FinishGLJournalHeaderID=@PARAM1 WHERE ID=@PARAM0"
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, jd.ID, jh.ID)
      jd.FinishGLJournalHeaderID = jh.ID
    End If
  End Sub

  Private Sub SaveAttributes(jd As JournalDetail)
    ' Attributes are replaced wholesale: every stored row for the detail is deleted, then one row
    ' is inserted per current attribute, so an empty collection leaves none.
    Dim sql As String = "DELETE FROM GLJournalDetailAttr WHERE GLJournalDetailID=@PARAM0"
    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, jd.ID)
    sql = "INSERT INTO GLJournalDetailAttr(GLJournalDetailID, AttrID, Value, AttrValueSetID, Weight)" & vbCrLf &
          "VALUES(@PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4)"
    For Each jda As JournalDetailAttribute In jd.Attributes
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, jd.ID, jda.AttrID, jda.Value, jda.AttrValueSetID, jda.Weight)
    Next
  End Sub

  Public Function AddDbDetail() As JournalDetail
    Return AddDetail(AccountHelper.DebitStr)
  End Function

  Public Function AddCrDetail() As JournalDetail
    Return AddDetail(AccountHelper.CreditStr)
  End Function

  Public Sub RemoveDetail(detail As JournalDetail)
    ' The row is marked deleted, so the next Save removes it from the database; taking it out of
    ' mDetails keeps the totals and validation consistent with the table.
    detail.mRow.Delete()
    mDetails.Remove(detail)
  End Sub

  ''' <summary>
  ''' Returns True or throws; it never returns False.
  ''' </summary>
  Public Function Validate() As Boolean
    ' The order date must lie between five years before and one year after the server date.
    If OrderDate < GetServerDatePart.AddYears(-5) Or OrderDate > GetServerDatePart.AddYears(+1) Then
      Throw New Exception(My.Resources.CustCommon.AhValidDate)
    End If
    Dim d As DataTable
    Dim cr As Integer, dr As Integer
    For Each det As JournalDetail In mDetails
      ' Every detail's account must exist in the chart for the order's year and company.
      d = AccountDAL.GetAccount(OrderDate.Year, det.AccountKey, CompanyID)
      If d.Rows.Count = 0 Then
        Throw New Exception(String.Format(My.Resources.CustCommon.AhMissingAccount, OrderDate.Year, det.AccountKey))
      End If
    Next
    cr = GetDetailCount(AccountHelper.DebitStr)
    dr = GetDetailCount(AccountHelper.CreditStr)
    ' At least two details are needed, and several debits together with several credits are
    ' allowed only when the AllowMultipleDebitCredit setting is on.
    If mDetails.Count <= 1 Or ((cr > 1 And dr > 1) And Not CommonRes.SettingBool("AllowMultipleDebitCredit")) Then
      Throw New Exception(My.Resources.CustCommon.AhDebitCreditsCounts)
    End If
    ' E.g. a debit of 100 against credits of 60 and 40 passes, while 100 against 99.5 fails
    ' whenever ZeroEps is below 0.5.
    If Math.Abs(TotalDebitAmount - TotalCreditAmount) > AccountHelper.ZeroEps Then
      Dim msg = String.Format(My.Resources.CustCommon.AhSumMismatch, TotalDebitAmount, TotalCreditAmount)
      Throw New Exception(msg)
    End If
    Return True
  End Function

  Public Function GetDetailCount(type As String) As Integer
    Dim cnt As Integer = 0
    For Each det As JournalDetail In mDetails
      If det.Type = type Then
        cnt += 1
      End If
    Next
    Return cnt
  End Function

  ''' <summary>
  ''' Returns Nothing when no detail has the given type.
  ''' </summary>
  Private Function GetFirstDetail(type As String) As JournalDetail
    Dim det As JournalDetail = Nothing
    For Each itm As JournalDetail In mDetails
      If itm.Type = type Then
        det = itm
        Exit For
      End If
    Next
    Return det
  End Function

  ''' <summary>
  ''' Depends on OrderDate and CompanyID being set, because the account is looked up for the order's
  ''' year; an unknown account blanks the three descriptive fields.
  ''' </summary>
  Public Sub LoadAccountDetails(detail As JournalDetail)
    Dim d As DataTable = AccountDAL.GetAccount(OrderDate.Year, detail.AccountKey, CompanyID)
    Dim rw As DataRow
    If d.Rows.Count > 0 Then
      rw = d.Rows(0)
      detail.AccountDescription = rw("AccountDescription").ToString
      detail.Curr_Unit = rw("Curr_Unit").ToString
      detail.Currency = rw("Currency").ToString
    Else
      detail.AccountDescription = String.Empty
      detail.Curr_Unit = String.Empty
      detail.Currency = String.Empty
    End If
  End Sub

  ''' <summary>
  ''' The new row takes the header's current ID, which Save relinks for an unsaved header; quantity
  ''' and amount start at zero.
  ''' </summary>
  Private Function AddDetail(type As String) As JournalDetail
    Dim row As DataRow = mDetailData.NewRow
    row("GLJournalHeaderID") = mRow("ID")
    mDetailData.Rows.Add(row)
    Dim detail As New JournalDetail(row)
    detail.Type = type
    detail.Qty = 0
    detail.Amount = 0
    mDetails.Add(detail)
    Return detail
  End Function

  ''' <summary>
  ''' The account details are loaded before quantity and amount are set; each given dimension is
  ''' added to the detail as an attribute.
  ''' </summary>
  Public Sub AddDetail(type As String, AccKey As String, Amount As Double, Qty As Double, Optional Notes As String = "", Optional AccExpenseCenterID As Integer = 0, Optional EntityID As String = "", Optional dimensions As List(Of JournalDetailAttribute) = Nothing)
    Dim detail As JournalDetail = AddDetail(type)
    detail.AccountKey = AccKey
    LoadAccountDetails(detail)
    detail.Qty = Qty
    detail.Amount = Amount
    detail.Notes = Notes
    detail.ExpenseCenterID = AccExpenseCenterID
    detail.EntityID = EntityID
    If dimensions IsNot Nothing Then
      For Each dm In dimensions
        detail.AddAttribute(dm)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Merges into the first detail with the same account and type, e.g. two debit calls of 10 and 15
  ''' on one account give one line of 25; an existing line keeps its own notes and expense center.
  ''' </summary>
  Public Sub AddDetailGrouped(type As String, AccKey As String, Amount As Double, Qty As Double, Optional Notes As String = "", Optional AccExpenseCenterID As Integer = 0)
    Dim detail As JournalDetail
    Dim existing As Boolean
    For Each itm As JournalDetail In Details
      If itm.AccountKey = AccKey And itm.Type = type Then
        detail = itm
        existing = True
        Exit For
      End If
    Next
    If Not existing Then
      detail = AddDetail(type)
      detail.AccountKey = AccKey
      LoadAccountDetails(detail)
      detail.Qty = Qty
      detail.Amount = Amount
      detail.Notes = Notes
      detail.ExpenseCenterID = AccExpenseCenterID
    Else
      Dim q As Double = detail.Qty
      Dim a As Double = detail.Amount
      q += Qty
      a += Amount
      detail.Qty = q
      detail.Amount = a
    End If
  End Sub

  ''' <summary>
  ''' The single debit facing several credits, or the single credit facing several debits, gets sort
  ''' order 1; otherwise the first detail does. The rest follow in list order, so one debit with
  ''' three credits gives 1 to the debit and 2, 3 and 4 to the credits.
  ''' </summary>
  Private Sub SetDetailSortOrder()
    Dim master As JournalDetail
    Dim sort As Integer = 1
    If mDetails.Count = 0 Then Exit Sub
    Dim debitCount As Integer = GetDetailCount(AccountHelper.DebitStr)
    Dim creditCount As Integer = GetDetailCount(AccountHelper.CreditStr)

    If debitCount = 1 AndAlso creditCount > 1 Then
      master = GetFirstDetail(AccountHelper.DebitStr)
    ElseIf creditCount = 1 AndAlso debitCount > 1 Then
      master = GetFirstDetail(AccountHelper.CreditStr)
    Else
      master = mDetails(0)
    End If
    ' Values are written only when they differ, so unchanged rows are not marked modified and
    ' rewritten.
    If master.SortOrder <> 1 Then
      master.SortOrder = 1
    End If
    For Each itm As JournalDetail In mDetails
      If itm Is master Then Continue For
      sort += 1
      If itm.SortOrder <> sort Then
        itm.SortOrder = sort
      End If
    Next
  End Sub

  Private Sub Load(id As Integer)
    mData = AccountDAL.GetOrderHeader(id)
    mData.TableName = "GLJournalHeader"
    mData.Columns("EmployeeName").ColumnMapping = MappingType.Hidden
    mData.Columns("ModifiedByName").ColumnMapping = MappingType.Hidden
    ' With no stored header, a new row is created with the next order number, the server date,
    ' creation stamps for the current user and mCompanyID as its company.
    If mData.Rows.Count = 0 Then
      mRow = mData.NewRow
      mRow("OrderNum") = AccountDAL.GetNextOrderNum
      mRow("Date") = GetServerDatePart()
      mRow("CreatedOn") = GetServerDate()
      mRow("CreatedBy") = CommonRes.CurrentUser.EmployeeID
      mRow("EmployeeName") = CommonRes.CurrentUser.UserFullName
      mRow("CompanyCode") = mCompanyID
      mData.Rows.Add(mRow)
    Else
      mRow = mData.Rows(0)
    End If
    LoadDetails()
  End Sub

  Private Sub LoadDetails()
    ' Uses the ID property, which reads mRow, so mRow must be assigned first.
    mDetailData = AccountDAL.GetOrderDetails(ID)
    mDetailData.TableName = "GLJournalDetail"
    mDetailData.Columns.Add("Rate", GetType(Double))
    mDetailData.Columns("AccountDescription").ColumnMapping = MappingType.Hidden
    mDetailData.Columns("Curr_Unit").ColumnMapping = MappingType.Hidden
    mDetailData.Columns("Currency").ColumnMapping = MappingType.Hidden
    mDetailData.Columns("Rate").ColumnMapping = MappingType.Hidden
    mDetailData.Columns("FinishGLJournalHeaderNo").ColumnMapping = MappingType.Hidden
    ' Made writable so that LoadAccountDetails can set it.
    mDetailData.Columns("Curr_Unit").ReadOnly = False
    Dim det As JournalDetail
    For Each rw As DataRow In mDetailData.Rows
      det = New JournalDetail(rw)
      ' Rate is the unit price for foreign-currency lines with a nonzero quantity, e.g. amount 350
      ' over quantity 100 gives 3.5; every other line gets 1.
      If det.Qty <> 0 And det.Curr_Unit <> AccountHelper.MainCurrency Then
        rw("Rate") = det.Amount / det.Qty
      Else
        rw("Rate") = 1
      End If
      mDetails.Add(det)
    Next
  End Sub

  ''' <summary>
  ''' These shared members pass straight to AccountDAL and need no loaded instance.
  ''' </summary>
  Public Shared Function CanDeleteOrder(orderID As Integer) As Boolean
    Return AccountDAL.CanDeleteOrder(orderID)
  End Function

  Public Shared Sub DeleteOrder(orderID As Integer)
    AccountDAL.DeleteOrder(orderID)
  End Sub

  Public Shared Sub RejectOrder(orderID As Integer)
    AccountDAL.RejectOrder(orderID)
  End Sub

End Class
