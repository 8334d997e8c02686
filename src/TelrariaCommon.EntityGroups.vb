' Builds a warehouse inventory table enriched with account amounts, opens component price reports,
' and works out which entity groups each component belongs to. WrhInventCompare loads stock rows
' from the database, then fills account columns for each row, caching per-account balances in a
' dictionary for the length of the call. EntityGroupHelper decides group membership by appending a
' component filter to each group's stored SQL text. ComponentEntityGroups_Depricated runs those
' queries live. ComponentEntityGroups reads the stored results that RebuildComponentEntityGroups
' or the background rebuild write. Option Compare Text makes string = and <> case-insensitive
' throughout.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Text
Imports System.Windows.Forms
Imports CustCommon.cEntityOperation
Imports RKbaseCommon
Imports RKbaseCommon.cEntities
Imports RKbaseCommon.DateUtils
Imports RKbaseControlLib
Imports RKbaseFiscDev.FiscalDev

Partial Public Class TelrariaCommon
    Public Shared Function WrhInventCompare(
        ByVal StartDate As Date,
        ByVal EntityType As String,
        ByVal FolderID As Integer,
        ByVal IsShort As Boolean,
        ByVal ParentForm As Form) As DataTable
        Dim dt As DataTable
        Dim _Proc As String
        Dim TypeSum As Double
        Dim TypeSaldo As Double
        Dim QtyInProc As Double
        Dim TypeSum2 As Double
        Dim TypeSaldo2 As Double
        Dim TypeSum0 As Double
        Dim AccSums As New Dictionary(Of String, ArrayList)
        Dim TypeList As ArrayList
        Dim frm As frmProgressForm
        Dim DecSeparator As Integer = 1

        ' Both sources take the same three parameters in the same order: StartDate, FolderID,
        ' EntityType.
        If CommonRes.CurrentClient.Client = CommonRes.RKBaseClients.Dalraren Then
            _Proc = "select * from exact.fInventoryRepSum3(@PARAM0,@PARAM1,@PARAM2)"
        Else
            _Proc = "exec exact.procInventoryRepByDateSum2 @PARAM0,@PARAM1,@PARAM2"
        End If
        dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(_Proc, False, StartDate, FolderID, EntityType)
        dt.TableName = "WrhInvent"

        ' These columns are not returned by the query; the loop below fills them for each row that
        ' has an account key.
        dt.Columns.Add("AccID", GetType(String))
        dt.Columns.Add("AccName", GetType(String))
        dt.Columns.Add("AccAmount", GetType(Double))
        dt.Columns.Add("AccSaldo", GetType(Double))
        dt.Columns.Add("QtyInProc", GetType(Double))
        dt.Columns.Add("AccAmount2", GetType(Double))
        dt.Columns.Add("AccSaldo2", GetType(Double))
        dt.Columns.Add("AccAmount0", GetType(Double))

        ' The cancel button is hidden, so the loop always runs to the end. Maximum equals the row
        ' count because the loop advances the bar by one step per row.
        frm = New frmProgressForm
        frm.CancelButtonVisible = False
        frm.Maximum = dt.Rows.Count
        frm.Message = "Обработка на данните, моля изчакайте..."
        frm.Show(ParentForm)
        Try

        For Each RowPointer As DataRow In dt.Rows
            frm.Value += 1
            ' The loop runs on the UI thread, so DoEvents lets the progress form repaint between
            ' rows.
            Application.DoEvents()

            RowPointer("AccID") = GetEntityMaterialKey(EntityType, CStr(RowPointer("EntityID")), 1)
            ' This is one scalar query per row, so the number of database round trips grows with
            ' the row count.
            RowPointer("QtyInProc") = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select exact.fGetUsedQtyInProcTodate(@PARAM0,@PARAM1,@PARAM2)", RowPointer("EntityID"), RowPointer("EntityType"), StartDate)
            If IsShort Then
                ' In short mode, rows whose in-process quantity is below 0.000001 are dropped, so
                ' floating residue counts as zero.
                If CommonRes.GetDbl(RowPointer("QtyInProc")) < 0.000001 Then
                    RowPointer.Delete()
                    Continue For
                End If
            End If

            ' Under Option Compare Text, a Nothing string compares equal to an empty one. Rows
            ' with a missing or empty key therefore leave every account column null.
            If CommonRes.GetStr(RowPointer("AccID")) <> Nothing Then
                ' AccSums caches, per account, a list of name, unit price and balance quantity at
                ' indices 0, 1 and 2. Each account's balance is therefore fetched only once per
                ' call.
                If AccSums.ContainsKey(CommonRes.GetStr(RowPointer("AccID"))) Then
                    TypeList = AccSums(CommonRes.GetStr(RowPointer("AccID")))
                    RowPointer("AccName") = TypeList(0)
                    TypeSum = TypeList(1)
                    TypeSaldo = TypeList(2)
                    If IsShort Then
                        ' In short mode only the in-process quantity is valued. For example, 3 ×
                        ' 12.341 = 37.023, which rounds to 37.02.
                        RowPointer("AccAmount") = ExternalFunc.afRound(CommonRes.GetDbl(RowPointer("QtyInProc")) * TypeSum, 2)
                    Else
                        ' In full mode the valued quantity is EndQty + EndQtyDept + QtyInProc.
                        RowPointer("AccAmount") = ExternalFunc.afRound((CommonRes.GetDbl(RowPointer("EndQty")) + CommonRes.GetDbl(RowPointer("EndQtyDept")) + CommonRes.GetDbl(RowPointer("QtyInProc"))) * TypeSum, 2)
                    End If
                    RowPointer("AccSaldo") = TypeSaldo
                    ' This is rebuilt from the cached price and balance. When the balance is
                    ' nonzero it equals the first row's TypeSum0, up to floating error; when the
                    ' price was forced to 0 it becomes 0.
                    RowPointer("AccAmount0") = TypeSaldo * TypeSum
                Else
                    TypeList = New ArrayList
                    RowPointer("AccName") = GetAccDescription(CStr(RowPointer("AccID")), StartDate.Year, DecSeparator)
                    TypeList.Add(RowPointer("AccName"))
                    ' TypeSum0 and TypeSaldo are read back after this call as the account's amount
                    ' and quantity at StartDate.
                    AccountDAL.AccountSaldo(CommonRes.GetStr(RowPointer("AccID")), StartDate, TypeSum0, TypeSaldo, True, DecSeparator, Nothing)

                    ' The unit price is amount divided by quantity, so 500 / 40 gives 12.5. IIf
                    ' evaluates both branches, but Double division by zero gives Infinity or NaN
                    ' rather than an exception. The guard then picks 0 whenever the balance rounds
                    ' to zero at 8 decimals.
                    TypeSum = IIf(ExternalFunc.afRound(TypeSaldo, 8) = 0, 0, TypeSum0 / TypeSaldo)
                    TypeList.Add(TypeSum)
                    If IsShort Then
                        RowPointer("AccAmount") = ExternalFunc.afRound(CommonRes.GetDbl(RowPointer("QtyInProc")) * TypeSum, 2)
                    Else
                        RowPointer("AccAmount") = ExternalFunc.afRound((CommonRes.GetDbl(RowPointer("EndQty")) + CommonRes.GetDbl(RowPointer("EndQtyDept")) + CommonRes.GetDbl(RowPointer("QtyInProc"))) * TypeSum, 2)
                    End If
                    RowPointer("AccSaldo") = TypeSaldo
                    TypeList.Add(TypeSaldo)
                    ' The adds must stay in name, price, balance order, because cache hits read
                    ' the list by index.
                    AccSums.Add(CommonRes.GetStr(RowPointer("AccID")), TypeList)

                    RowPointer("AccAmount0") = TypeSum0
                End If
                ' This per-entity balance is not cached and is queried for every row with a key.
                AccountDAL.AccountSaldo(CommonRes.GetStr(RowPointer("AccID")), CommonRes.GetStr(RowPointer("EntityID")), StartDate, TypeSum2, TypeSaldo2, True, DecSeparator)
                RowPointer("AccSaldo2") = TypeSaldo2
                RowPointer("AccAmount2") = TypeSum2
            End If
        Next
        Finally
            ' The form closes even if a query throws partway through.
            frm.Close()
        End Try
        ' Commits the filled columns and removes rows marked deleted in short mode, so the caller
        ' gets a table with no pending changes.
        dt.AcceptChanges()

        Return dt
    End Function
    Public Shared Sub TestImport()
        Dim order As New ExcelOrder()
        order.Import()
    End Sub
    ''' <summary>
    ''' Shares its report definition with ShowComponentCostsReport, and only PriceListType differs.
    ''' cutDate is passed under the parameter name StartDate.
    ''' </summary>
    Public Shared Sub ShowComponentSalesPricesReport(ByVal componentID As String, ByVal cutDate As Date)
        Dim params As New Dictionary(Of String, Object)
        params.Add("ComponentID", componentID)
        params.Add("StartDate", cutDate)
        params.Add("PriceListType", "S")
        params.Add("OnlyWithPrices", 0)
        UICommandsBase.ShowXMLReportNoPrompt("ComponentPriceEdit.xml", params)
    End Sub
    Public Shared Sub ShowComponentCostsReport(ByVal componentID As String, ByVal cutDate As Date)
        Dim params As New Dictionary(Of String, Object)
        params.Add("ComponentID", componentID)
        params.Add("StartDate", cutDate)
        params.Add("PriceListType", "C")
        params.Add("OnlyWithPrices", 0)
        UICommandsBase.ShowXMLReportNoPrompt("ComponentPriceEdit.xml", params)
    End Sub
    ''' <summary>
    ''' Uses its own report definition and sends no price-list type or OnlyWithPrices flag.
    ''' </summary>
    Public Shared Sub ShowComponentPurchasePricesReport(ByVal componentID As String, ByVal cutDate As Date)
        Dim params As New Dictionary(Of String, Object)
        params.Add("ComponentID", componentID)
        params.Add("StartDate", cutDate)
        UICommandsBase.ShowXMLReportNoPrompt("ComponentPurchasePriceEdit.xml", params)
    End Sub
End Class
Public Class EntityGroupHelper
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Evaluates every active group's stored query against the component at call time. Each group
    ''' is kept when its query returns at least one row.
    ''' </summary>
    Public Shared Function ComponentEntityGroups_Depricated(ByVal msSql As MSSqlHelper, ByVal componentID As String, ByVal entityGroupType As String, ByVal proposed As Nullable(Of Boolean)) As List(Of EntityGroupResult)
        Dim Result As New List(Of EntityGroupResult)
        Dim egQuery As String
        Dim Query As String
        Dim QueryField As String
        Dim supList As String = String.Empty
        Dim delim As String = String.Empty
        Dim egList As String = String.Empty

        ' The ProposedQuery column is used only when proposed is explicitly True; Nothing and
        ' False both use Query.
        If Not proposed Is Nothing AndAlso proposed = True Then
            QueryField = "ProposedQuery"
        Else
            QueryField = "Query"
        End If

        If Not String.IsNullOrEmpty(entityGroupType) Then
            ' A comma-separated type string becomes a quoted SQL list with quotes doubled. For
            ' example, "A, B'X" becomes 'A', 'B''X'. A single type uses the parameter instead.
            If entityGroupType.Contains(",") Then
                Dim egArr As String() = entityGroupType.Split(",")
                For Each eg As String In egArr
                    egList = egList & delim & String.Format("'{0}'", eg.Trim.Replace("'", "''"))
                    delim = ", "
                Next
            End If
        End If

        ' The column name is placed directly into the SQL text; it can only be Query or
        ' ProposedQuery. Groups with an empty query are excluded.
        Query = String.Format("SELECT ID, {0}, Name, ComponentID, Type, Code FROM exact.EntityGroup 
		WHERE Status='ACTIVE'
        AND ISNULL({1}, '')<>''", QueryField, QueryField)
        If Not String.IsNullOrEmpty(egList) Then
            Query = Query & String.Format(" AND Type IN ({0})", egList)
        ElseIf Not String.IsNullOrEmpty(entityGroupType) Then
            Query = Query & " AND Type=@PARAM0"
        End If
        Dim egDT As DataTable = msSql.LoadDataTable(Query, False, entityGroupType)
        Dim sb As New StringBuilder
        For Each rw As DataRow In egDT.Rows
            ' Each stored query must accept a trailing AND clause and must expose the component
            ' under alias c.
            egQuery = String.Format("{0} AND c.ID=@PARAM0", rw(QueryField))
            Dim exDT As DataTable = msSql.LoadDataTable(egQuery, False, componentID)
            If exDT.Rows.Count > 0 Then
                Result.Add(New EntityGroupResult() With {.EntityGroupID = CommonRes.GetInt(rw("ID")), .EntityGroupName = CommonRes.GetStr(rw("Name")), .EntityGroupType = CommonRes.GetStr(rw("Type")), .EntityGroupComponentID = CommonRes.GetStr(rw("ComponentID")), .EntityGroupCode = CommonRes.GetStr(rw("Code"))})
            End If
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Reads stored membership instead of running group queries, so results reflect the last
    ''' rebuild. A null proposed value matches rows stored as 0. A null or empty type returns all
    ''' types, and a comma list is compared as one literal.
    ''' </summary>
    Public Shared Function ComponentEntityGroups(ByVal msSql As MSSqlHelper, ByVal componentID As String, ByVal entityGroupType As String, ByVal proposed As Nullable(Of Boolean)) As List(Of EntityGroupResult)
        Dim Result As New List(Of EntityGroupResult)
        Dim query As String = "SELECT ceg.ComponentID, EntityGroupID, eg.Type AS EntityGroupType, eg.Code, eg.ComponentID AS EntityGroupComponentID, eg.Name, eg.Description
FROM exact.ComponentEntityGroups ceg
JOIN exact.EntityGroup eg ON ceg.EntityGroupID=eg.ID
WHERE 
ceg.ComponentID=@PARAM0 
AND IsProposed=ISNULL(@PARAM1, 0)
AND (ISNULL(@PARAM2,'')='' OR ceg.EntityGroupType=@PARAM2)"
        Dim dt As DataTable = msSql.LoadDataTable(query, False, componentID, proposed, entityGroupType)
        For Each rw As DataRow In dt.Rows
            Result.Add(New EntityGroupResult() With {.EntityGroupID = CommonRes.GetInt(rw("EntityGroupID")), .EntityGroupName = CommonRes.GetStr(rw("Name")), .EntityGroupType = CommonRes.GetStr(rw("EntityGroupType")), .EntityGroupComponentID = CommonRes.GetStr(rw("EntityGroupComponentID")), .EntityGroupCode = CommonRes.GetStr(rw("Code"))})
        Next
        Return Result
    End Function
    ''' <summary>
    ''' Rebuilds one component's memberships for every type with Status=1. Deletes run immediately
    ''' for each type, but new rows are written only by the single Update at the end. An exception
    ''' before that point leaves the deleted rows unreplaced. The method returns True whenever it
    ''' completes.
    ''' </summary>
    Public Shared Function RebuildComponentEntityGroups(ByVal msSql As MSSqlHelper, ByVal componentID As String, ByVal proposed As Boolean) As Boolean
        Dim Result As Boolean
        Dim dtEmptyResults, dtTypes, dtByType As DataTable
        Dim sql As String
        Dim List As New List(Of Integer)

        dtEmptyResults = New DataTable("ComponentEntityGroups")
        ' FillSchema yields an empty table shaped like ComponentEntityGroups. Rows added below are
        ' positional, so their values must follow that table's column order.
        msSQL.FillSchema(dtEmptyResults, "SELECT * FROM ComponentEntityGroups")
        sql = "SELECT * FROM EntityGroupType WHERE Status=1"
        dtTypes = msSQL.LoadDataTable(sql, False)
        For Each drType As DataRow In dtTypes.Rows
            sql = "DELETE FROM ComponentEntityGroups 
WHERE 
ComponentID=@PARAM0 
AND IsProposed=@PARAM1 
AND EntityGroupType=@PARAM2"
            msSQL.ExecuteNonQuery(sql, componentID, proposed, drType("ID"))

            sql = "SELECT * FROM EntityGroup WHERE Type=@PARAM0 AND Status='ACTIVE'"
            dtByType = msSQL.LoadDataTable(sql, False, drType("ID"))

            List.Clear()
            For Each rtByType As DataRow In dtByType.Rows
                If proposed Then
                    sql = CommonRes.GetStr(rtByType("ProposedQuery"))
                Else
                    sql = CommonRes.GetStr(rtByType("Query"))
                End If
                ' Same contract as the live lookup: the stored query must accept an appended AND
                ' filter on alias c.
                sql = sql & " AND c.ID=@PARAM0"
                Dim dtTest As DataTable = msSQL.LoadDataTable(sql, False, componentID)
                If dtTest.Rows.Count > 0 Then
                    List.Add(CommonRes.GetInt(rtByType("ID")))
                End If
            Next

            ' Matches are stored when the type is not unique, when exactly one group matched, or
            ' when building proposed memberships. For example, a unique type with two matching
            ' groups stores nothing in non-proposed mode.
            If Not (CommonRes.GetBool(drType("IsUnique")) AndAlso List.Count <> 1) OrElse proposed = True Then
                For Each item As Integer In List
                    dtEmptyResults.Rows.Add(componentID, drType("ID"), item, proposed
                    )
                Next
            End If
        Next

        msSQL.Update(dtEmptyResults)
        Result = True

        Return Result
    End Function
    ''' <summary>
    ''' Starts the server-side rebuild on a worker thread and returns at once; no completion or
    ''' result is reported to the caller.
    ''' </summary>
    Public Sub RebuildEntityGroups(ByVal componentID As String)
        Dim BackgroundWorker As New System.ComponentModel.BackgroundWorker
        BackgroundWorker.WorkerReportsProgress = False
        AddHandler BackgroundWorker.DoWork, AddressOf worker_DoWork
        BackgroundWorker.RunWorkerAsync(componentID)
    End Sub
    ''' <summary>
    ''' Opens its own connection from configuration because it runs off the calling thread. Any
    ''' exception is swallowed, so a failed rebuild is silent.
    ''' </summary>
    Private Sub worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Try
            Using MSSqlHelper As New MSSqlHelper(CommonRes.ConfigStr("Conn.ConnectionString", ""))
                MSSqlHelper.ExecuteNonQuery("EXEC dbo.RebuildComponentEntityGroups @PARAM0, NULL", e.Argument)
            End Using
        Catch ex As Exception
        End Try
    End Sub
End Class
''' <summary>
''' Filled by both membership lookups; EntityGroupComponentID comes from the group's own ComponentID
''' column.
''' </summary>
Public Class EntityGroupResult
    Public Property EntityGroupID As Integer
    Public Property EntityGroupType As String
    Public Property EntityGroupName As String
    Public Property EntityGroupComponentID As String
    Public Property EntityGroupCode As String
End Class
Public Class EntityGroupComponentsResult
    Public Property EntityGroupID As Integer
    Public Property ComponentID As String
End Class
