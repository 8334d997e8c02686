' Shared helpers for a manufacturing and order-processing client: they run multi-step database
' changes through the global SQL helper and open forms. UpdateComponentID and MergeComponents read
' the SQL Server catalog (sys.tables joined to sys.columns) to generate one UPDATE per column
' whose name matches component-ID patterns, run the updates inside one transaction, and roll back
' and rethrow on any error. Move commits or rolls back the helper's current transaction but never
' begins one, so its caller must open it first. Option Compare Text makes string comparisons here
' case-insensitive, including the status and form-tag checks.
Option Compare Text

Imports System.Data.SqlClient
Imports RKbaseCommon
Imports RKbaseControlLib

Partial Public Class LorrobexCommon

  Protected mtbTrans As DataTable = New DataTable
  Protected mdaTrans As SqlDataAdapter = New SqlDataAdapter
  ''' <summary>
  ''' Command for the MaintainTableCounters stored procedure; the constructor sets its type,
  ''' connection and parameters.
  ''' </summary>
  Protected mcmdCounters As SqlCommand = New SqlCommand
  Protected mIsFirstCall As Boolean
  Protected mRecordN As Integer
  Protected Shared kkk As Integer

  ''' <summary>
  ''' The command stores the connection object mConn refers to at construction, so setting
  ''' Connection afterwards does not change the connection the command uses.
  ''' </summary>
  Public Sub New()
    mcmdCounters.CommandText = "MaintainTableCounters"
    mcmdCounters.CommandType = CommandType.StoredProcedure
    mcmdCounters.Connection = mConn
    ' Receives the procedure's RETURN value after the command executes.
    mcmdCounters.Parameters.Add(New SqlParameter("RetVal", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", DataRowVersion.Current, Nothing))
    ' Fixed-length Char(32) parameter, so shorter values are padded; a value must be assigned
    ' before the command runs.
    mcmdCounters.Parameters.Add(New SqlParameter("@ownertable", SqlDbType.[Char], 32))
  End Sub

  Public Property Connection() As SqlConnection
    Get
      Return mConn
    End Get
    Set(ByVal Value As SqlConnection)
      mConn = Value
    End Set
  End Property

  Public Property Transaction() As SqlTransaction
    Get
      Return mTrans
    End Get
    Set(ByVal Value As SqlTransaction)
      mTrans = Value
    End Set
  End Property

  ''' <summary>
  ''' Renames class oldID to newID, with each component's ID keeping its tail. Example: oldID
  ''' "AB12", component "AB12-03", newID "XY7" gives suffix "-03" and new ID "XY7-03". A component
  ''' ID shorter than oldID makes Substring throw, which rolls everything back.
  ''' </summary>
  Public Shared Function UpdateComponentID(ByVal oldID As String, ByVal newID As String, ByVal fixFolderNames As Boolean) As Boolean
    Try
      MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()

      'update Components under Change class
      Dim sql As String = "select 'update ' + result.table_name + ' set ' + result.column_name  + '=@PARAM1 where ' + result.column_name  + '=@PARAM0' as query from  (
SELECT t.name AS table_name, 
SCHEMA_NAME(schema_id) AS schema_name, 
c.name As column_name 
FROM sys.tables AS t 
INNER Join sys.columns c ON t.OBJECT_ID = c.OBJECT_ID 
WHERE t.name<>'Component' and t.name<>'_nkpd2016' and (c.name LIKE '%ComponentID%' or  c.name like 'EntityID%' or c.name like 'ComponentFinish%'  or  c.name like 'ComponentBegin%')) as result"
      Dim tbTables As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)
      ' ClassID-like columns are rewritten once per call with the plain class IDs, after all
      ' components have been renamed.
      Dim sql2 As String = "select 'update ' + result.table_name + ' set ' + result.column_name  + '=@PARAM1 where ' + result.column_name  + '=@PARAM0' as query from  (
SELECT t.name AS table_name, 
SCHEMA_NAME(schema_id) AS schema_name, 
c.name AS column_name 
FROM sys.tables AS t 
INNER JOIN sys.columns c ON t.OBJECT_ID = c.OBJECT_ID 
WHERE t.name<>'Component' and t.name<>'_nkpd2016' and t.name<>'JobPositions' and c.name like '%ClassID%') as result"

      Dim tbTables2 As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql2, False)
      Dim tbComponent As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("select * from Component where ClassID=@PARAM0", False, oldID)
      For Each drComponent As DataRow In tbComponent.Rows
        Dim suffix = drComponent("ID").ToString.Substring(oldID.Length)
        ' Parameters: @PARAM0 is the old full ID, @PARAM1 is newID, and @PARAM2 is the new full
        ' ID. The Component row is renamed before its references.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update Component set ClassID=@PARAM1, Name_Pref=@PARAM1, ID=@PARAM2 where ID=@PARAM0", drComponent("ID").ToString(), newID, newID + suffix)
        For Each drTables As DataRow In tbTables.Rows
          ' Each referencing column is moved from this component's old full ID to its new full ID.
          MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(drTables("query"), drComponent("ID").ToString(), newID & suffix)
        Next
        ' Rebuilds this component's code and description, passing "-" and ", " as the last two
        ' arguments.
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("EXECUTE [exact].[UpdateOneCompCodeAndDescr] @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5, @PARAM6", newID & suffix, newID, drComponent("Description_Pref"), drComponent("DescriptionEng_Pref"), drComponent("Type"), "-", ", ")
      Next

      For Each drTables2 As DataRow In tbTables2.Rows
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(drTables2("query"), oldID, newID)
      Next

      ' The folder renames below run after the commit, so they are outside the transaction this
      ' method rolls back.
      MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()

      If (fixFolderNames) Then
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update ComponentFolder set Name=@PARAM1 where Name=@PARAM0", oldID, newID)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update RouteDefFolder set FolderName=@PARAM1 where FolderName=@PARAM0", oldID, newID)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDefFolder set FolderName=@PARAM1 where FolderName=@PARAM0", oldID, newID)
      End If
      Return True

    Catch ex As Exception
      RKbaseCommon.MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Folds oldID into newID. Every reference is repointed, oldID's attributes are dropped, the old
  ''' Component row is deleted, and the pair is recorded with newID first.
  ''' </summary>
  Public Shared Function MergeComponents(ByVal oldID As String, ByVal newID As String) As Boolean
    Try
      MSSqlHelper.GlobalMSSqlHelper.BeginTransaction()
      Dim sql As String = "select 'update ' + result.table_name + ' set ' + result.column_name  + '=@PARAM1 where ' + result.column_name  + '=@PARAM0' as query from  (
SELECT t.name AS table_name, 
SCHEMA_NAME(schema_id) AS schema_name, 
c.name AS column_name 
FROM sys.tables AS t 
INNER JOIN sys.columns c ON t.OBJECT_ID = c.OBJECT_ID 
WHERE t.name<>'Component' and (c.name LIKE '%ComponentID%' or  c.name like 'EntityID%' or c.name like 'ComponentFinish%'  or  c.name like 'ComponentBegin%')) as result"
      Dim tbTables As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False)

      ' ComponentID matches the '%ComponentID%' pattern, so without this delete the generated
      ' updates would move oldID's attributes onto newID.
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DELETE ComponentAttr WHERE ComponentID=@PARAM0", oldID)

      For Each drTables As DataRow In tbTables.Rows
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(drTables("query"), oldID, newID)
      Next


      ' Parameter order is reversed here: @PARAM0 is newID and @PARAM1 is oldID. ParentID and
      ' ChildID match none of the name patterns, so they are updated explicitly.
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("Update ComponentStructure Set ParentID=@PARAM0 WHERE ParentID=@PARAM1", newID, oldID)
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("Update ComponentStructure Set ChildID=@PARAM0 WHERE ChildID=@PARAM1", newID, oldID)


      ' Deleted only after every reference has been repointed to newID.
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("DELETE Component WHERE ID=@PARAM0", oldID)
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("INSERT INTO MergedComponents(ComponentID1, ComponentID2) VALUES(@PARAM0, @PARAM1)", newID, oldID)

      MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
      Return True
    Catch ex As Exception
      MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
      Throw

    End Try
  End Function

  Public Shared Function Move(ByVal dtFIHeader As DataTable, ByVal dtFIRun As DataTable, ByVal employeeNo As Integer)
    Dim frm As New RKbaseControlLib.frmView


    Dim newMNID As Integer
    Dim GoodQty As Integer
    Dim RejectQty As Integer
    Dim ScrapQty As Integer
    Dim sql As String
    Dim UpddateFIRList As New List(Of Integer)
    Dim dsManager As RKbaseCommon.RKbaseDSManager

    ' The header's first row supplies OperationDetailID and, in the insert below, the header ID.
    newMNID = CommonDAL.GetMaxFinalInspectionRunNo(CLng(dtFIHeader.Rows(0).Item("OperationDetailID")))
    ' The new run's ID comes from the table counter, read on the global helper's connection and
    ' transaction.
    newMNID = CommonRes.GetTableCounter("FinalInspectionRun", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
    dsManager = New RKbaseCommon.RKbaseDSManager(MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
    dsManager.Init("Manufacturing", "OperDetail", New CustCommon.CommonCalcs)
    dsManager.LoadRecord(dtFIHeader.Rows(0).Item("OperationDetailID"), True)

    For Each drFIRun As DataRow In dtFIRun.Rows
      ' Selects approved ("APR") runs that have good quantity and no parent yet. Example: runs
      ' with good/reject/scrap of 5/1/0 and 3/0/2 give Good 8, Reject 1, Scrap 2 and a RunQty of
      ' 11.
      If drFIRun("Status").ToString = "APR" AndAlso CommonRes.GetInt(drFIRun("GoodQty")) > 0 AndAlso CommonRes.GetInt(drFIRun("ParentID")) = 0 Then
        GoodQty = GoodQty + CommonRes.GetInt(drFIRun("GoodQty"))
        RejectQty = RejectQty + CommonRes.GetInt(drFIRun("RejectQty"))
        ScrapQty = ScrapQty + CommonRes.GetInt(drFIRun("ScrapQty"))
        UpddateFIRList.Add(CommonRes.GetInt(drFIRun("ID")))
        ' Updates only the in-memory row; the database rows are repointed in the loop below.
        drFIRun("ParentID") = newMNID
      End If
    Next

    ' With nothing selected, the transaction is rolled back and the function returns Nothing.
    If UpddateFIRList.Count = 0 Then
      MessageBox.Show("You need at least one approved lot in order to create a move ticket!", "RedKey", MessageBoxButtons.OK, MessageBoxIcon.Error)
      MSSqlHelper.GlobalMSSqlHelper.RollbackTransaction()
      Exit Function
    End If

    sql = "INSERT INTO FinalInspectionRun(ID,FinalInspectionHeaderID,RunQty,Status,DateCreated,DateInspected,InspectedBy,GoodQty,RejectQty,ScrapQty,HasChildren) VALUES(@PARAM0,@PARAM1,@PARAM2,@PARAM3,@PARAM4,@PARAM5,@PARAM6,@PARAM7,@PARAM8,@PARAM9,@PARAM10)"
    ' The new move-ticket run has status "MVD", HasChildren True and RunQty equal to good plus
    ' reject plus scrap.
    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, newMNID, dtFIHeader.Rows(0).Item("ID"), GoodQty + RejectQty + ScrapQty, "MVD", Date.Now, Date.Now, employeeNo, GoodQty, RejectQty, ScrapQty, True)

    sql = "UPDATE FinalInspectionRun SET ParentID=@PARAM1 WHERE ID=@PARAM0"

    For Each mnid As Integer In UpddateFIRList
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(sql, mnid, newMNID)
    Next
    ' Only good and scrap quantities are posted against the new run.
    CommonDAL.ContainerPosting(dsManager.DS, newMNID, GoodQty, ScrapQty, "Started", Nothing, 0, 0.0)

    dsManager.Save()

    MoveInventoryFromQC(newMNID)


    ' Missing OperationDetail values default to 0. Closing sets the status, clears department
    ' inventory and sends a notification, all before the commit.
    If CommonDAL.GetOperationGoodQty(dsManager.DS.SafeGet("OperationDetail", "ID", 0)) >= CommonRes.GetInt(dsManager.DS.SafeGet("OperationDetail", "RequiredQty", 0)) Then
      If MessageBox.Show("You have reached the required quantity on this operation. Would you like to close the operation?", "RedKey", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("update OperationDetail set Status='Close' Where ID=@PARAM0", dsManager.DS.SafeGet("OperationDetail", "ID", 0))
        ClearOperationDepartmentInventory(dsManager.DS.SafeGet("OperationDetail", "ID", 0))
        SendClosedOperNotification(dsManager.DS.SafeGet("OperationDetail", "ID", 0), newMNID)
      End If
    End If

    ' Commits everything since the caller began the transaction, then opens the run list filtered
    ' to the new run.
    MSSqlHelper.GlobalMSSqlHelper.CommitTransaction()
    frm = CommonRes.LoadView("FinalInspectionRun", "Manufacturing")

    frm.ItemProperties("InputKeyField") = "FinalInspectionRun.ID"
    frm.ItemProperties("InputKeyVal") = newMNID
    frm.ItemProperties("AUTOSETFILTER") = 0
    frm.Show()

    Return True
  End Function

  Public Shared Function OperationHasLaborReporting(ByVal id As Long) As Boolean
    ' isnull(..., 1) treats a work-unit group with no LaborReporting value as reporting labor.
    Dim sql As String = "select isnull(wug.LaborReporting, 1) from WorkUnitGroups wug
join OperationDef od on od.MachineGroupID=wug.ID
join OperationDetail o on o.OperationID=od.OperationID
where o.ID = @PARAM0"
    OperationHasLaborReporting = CommonRes.GetBool(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, id))
  End Function

  Public Shared Sub SendClosedOperNotification(ByVal operationDetailID As Long, ByVal runID As Integer)
    Dim sql As String = "SELECT TOP 1 fir.ID FROM exact.FinalInspectionRun AS fir JOIN exact.FinalInspectionHeader AS fih ON fir.FinalInspectionHeaderID=fih.ID WHERE fih.OperationDetailID=@PARAM0 AND fih.Status='MVD'"
    ' With runID 0, the first run under an "MVD" header for the operation is used. TOP 1 has no
    ' ORDER BY, so which run is returned is not fixed.
    If runID = 0 Then runID = CommonRes.GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, operationDetailID))

    ' Example message for operation 42 and run 7: "Operation 42 was closed. Move Ticket: 7".
    Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT * FROM exact.vNextOperDetails AS vnod WHERE vnod.OperationDetailID=@PARAM0", False, operationDetailID)
    '--if no next route step or return operation then send warning
    If dt.Rows.Count = 0 OrElse CommonRes.GetBool(dt.Rows(0).Item("IsCoop")) Then WarningHelper.SendWarning("Close_Operation", CommonDAL.WarningType.Message, "", "", "", 0, String.Format("Operation {0} was closed. Move Ticket: {1}", operationDetailID, runID), runID)
  End Sub

  Public Shared Function PackingNoteGetInventory(ByVal ds As RKbaseCommon.RKbaseDataSet, ByRef resMessage As String) As Boolean
    Dim wo As New WHOperation
    Dim tbAveInv As New DataTable
    Dim tbSOPList As New DataTable
    Dim tbReverseSFG As New DataTable
    Dim drReverse As DataRow
    Dim qty As Double
    Dim sql As String
    Dim subLot As Integer
    Dim pSO As WHOperation
    Dim res As Boolean = True

    Dim drAveInv As DataRow

    Dim WOList As New List(Of WHOperation)
    ' Existing Sales warehouse operations for this note's details are deleted first, so rerunning
    ' reallocates instead of stacking allocations.
    sql = "SELECT o.* FROM WarehouseOperations o,PackingNotesDetails d WHERE d.PackingNotesID=@PARAM0 and o.OperationCode='Sales' and o.SourceID=d.ID"
    tbReverseSFG = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, ds.SafeGet("PackingNotes", "ID", 0))
    For Each drReverse In tbReverseSFG.Rows
      Dim ReversedWO As New WHOperation(drReverse)
      ReversedWO.DeleteOper()
    Next
    For Each dr As DataRow In ds.Tables("PackingNotesDetails").Rows
      If dr.RowState = DataRowState.Deleted Then Continue For
      WOList.Clear()
      subLot = 0
      qty = ds.SafeGet("Qty", dr)
      ' Deleted rows and lines with zero or negative quantity are skipped.
      If qty <= 0 Then Continue For

      sql = "select * from [exact].[fGetSOLots](@PARAM0,@PARAM1,@PARAM2) where WarehouseMasterID=@PARAM3 and Qty>0"
      ' Candidate lots for the release and component are limited to the note's warehouse and
      ' positive quantity, and are used in the order returned.
      tbAveInv = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(sql, False, dr("SalesOrderReleaseID"), "Comp", dr("ComponentID"), ds.SafeGet("PackingNotes", "WarehouseMasterID", 0))

      While qty > 0 And subLot < tbAveInv.Rows.Count
        drAveInv = tbAveInv.Rows(subLot)
        pSO = New WHOperation
        ' Takes the smaller of the remaining need and the lot's quantity. IIf evaluates both
        ' branches.
        pSO.Qty = IIf(qty < CommonRes.GetDbl(drAveInv("Qty")), qty, CommonRes.GetDbl(drAveInv("Qty")))
        pSO.LotMasterID = CommonRes.GetInt(drAveInv("LotMasterID"))
        pSO.OperCode = "Sales"
        pSO.OperDate = ds.SafeGet("PackingNotes", "ShipDate", 0)
        pSO.SourceID = ds.SafeGet("ID", dr)
        pSO.Status = "1"
        WOList.Add(pSO)
        ' Example: a need of 10 against lots of 4 and 8 gives operations of 4 and 6. Rounding to 5
        ' places keeps floating-point leftovers from counting as a shortage.
        qty = IIf(ExternalFunc.afRound(qty, 5) < ExternalFunc.afRound(CommonRes.GetDbl(drAveInv("Qty")), 5), 0, ExternalFunc.afRound(qty - CommonRes.GetDbl(drAveInv("Qty")), 5))
        subLot += 1
      End While

      '---Add warning if not enough
      If ExternalFunc.afRound(qty, 5) > 0 Then
        ' A short line creates no operations and adds its component to one combined message.
        If resMessage = "" Then
          resMessage = "Warehouse " & ds.SafeGet("PackingNotes", "WarehouseMasterID", 0) & " does not contain enought quantity for part " & ds.SafeGet("ComponentID", dr)
        Else
          resMessage = resMessage & ", " & ds.SafeGet("ComponentID", dr)
        End If
      Else
        For Each wo In WOList
          ' Operations are created only when the whole line quantity was covered.
          Call LotHelper.CreateWHOperation(wo)
        Next
      End If
    Next
    ' resMessage is ByRef, so a non-empty value passed in makes the result False even when every
    ' line is covered.
    PackingNoteGetInventory = String.IsNullOrEmpty(resMessage)
  End Function

  ''' <summary>
  ''' Reuses an open form tagged "dashboard" (with several, the last one found), or else loads and
  ''' shows a new one. frmDash is untyped, so SetFilter binds at run time. The function returns
  ''' Nothing.
  ''' </summary>
  Public Shared Function ShowDashboard(ByVal departmentID As Integer, ByVal workcenterID As String, ByVal machineID As Integer, ByVal employeeID As Integer)
    Dim frmDash
    For Each frm As Form In Application.OpenForms
      If frm.Tag = "dashboard" Then frmDash = frm
    Next
    If frmDash Is Nothing Then
      Dim actdash As CommonRes.IRKbaseAction = CommonRes.LoadProgram("Dashboard", "Manufacturing")
      frmDash = actdash.DoAction("dashboard")
      frmDash.Show()
    End If
    ' A minimized dashboard is maximized, not restored to its previous size.
    If frmDash.WindowState = FormWindowState.Minimized Then frmDash.WindowState = FormWindowState.Maximized
    frmDash.Activate()

    frmDash.SetFilter(departmentID, workcenterID, machineID, employeeID)
  End Function

  ''' <summary>
  ''' Characters not allowed in file names are stripped from the ClassID, which names a PDF on a
  ''' fixed network share. The PDF opens with the shell's default handler, and any exception is
  ''' silently ignored.
  ''' </summary>
  Public Shared Sub ShowDrawing(ByVal componentID As String)
    Try

      Dim sql As String = "select ClassID from vCompWithRevision where ID=@PARAM0"
      Dim classID As String = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, componentID)

      If String.IsNullOrEmpty(classID) Then Return

      For Each i As Char In IO.Path.GetInvalidFileNameChars()
        classID = classID.Replace(i, "")
      Next
      Dim path As String = String.Format("\\fileserver.example\made2manage\Data01\External\Drawings\{0}.pdf", classID)
      If IO.File.Exists(path) Then

        Process.Start(path)
      End If
    Catch ex As Exception
    End Try
  End Sub

  Public Shared Function UpdateTimeCardQty(ByVal timeCardID As Integer)
    Dim sql As String

    ' Good, scrap and OTK quantities are recomputed by database functions from the time card's ID.
    sql = "UPDATE TimeCard SET GoodQty=exact.fTimeCardGoodQty(ID), ScrapQty=exact.fTimeCardScrapQty(ID), OTKQty=exact.fTimeCardOTKQty(ID) WHERE ID=@PARAM0"
    '--Update TC quantities
    MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, timeCardID)

    '--Fix any opened TimeCards that has release
    sql = "SELECT exact.fGetTimeCardFixedEnd(@PARAM0)"
    Dim defEndTime As Date = CommonRes.GetDate(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(sql, timeCardID))
    ' For a Date, Nothing means the type's minimum value, so only a real end date from the
    ' database function is written.
    If defEndTime <> Nothing AndAlso defEndTime > Nothing Then
      MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE TimeCard SET EndTime=@PARAM1 WHERE ID=@PARAM0", timeCardID, defEndTime)
    End If
  End Function

  ''' <summary>
  ''' Opens the sales order view keyed on SalesOrderHeaderID in the given window state. Errors are
  ''' shown to the user, not thrown.
  ''' </summary>
  Public Shared Sub ShowSalesOrder(ByVal no As Integer, Optional state As FormWindowState = FormWindowState.Normal)
    Try
      frmView.OpenView("SalesOrder", "OrderProcessing", "SalesOrderHeader.SalesOrderHeaderID", no, False, 0, state)
    Catch ex As Exception
      ErrHandler.ShowErr(ex, "")
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as ShowSalesOrder, keyed on InvoiceMaster.InvoiceID.
  ''' </summary>
  Public Shared Sub ShowInvoice(ByVal id As Integer, Optional state As FormWindowState = FormWindowState.Normal)
    Try
      frmView.OpenView("Invoice", "OrderProcessing", "InvoiceMaster.InvoiceID", id, False, 0, state)
    Catch ex As Exception
      ErrHandler.ShowErr(ex, "")
    End Try
  End Sub

End Class
