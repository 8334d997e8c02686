' Records final, first-piece and in-process quality inspection data in SQL tables through the
' shared MSSqlHelper.GlobalMSSqlHelper, and derives operation status, inspected quantities and
' work-center containment from those tables. Final inspection runs hang off one
' FinalInspectionHeader per operation detail. Each path that creates a run finds or creates that
' header, numbers the new run one past the highest RunNo under it, and allocates the run ID with
' GetTableCounter on the helper's current connection and transaction. First-piece inspection
' headers are tied to an InProcessQCHeader per component, which is created on demand, and their
' detail rows are copied from the matching InProcessQCDetail rows. Option Compare Text makes every
' = string comparison in the file case-insensitive, which matters for the status codes below.
Option Compare Text
Imports RKbaseCommon
Imports RKbaseCommon.CommonRes
Imports CsvHelper

Partial Public Class CommonDAL

#Region " Final Inspection "

    Public Shared Function CreateFinalInspectionHeader(operationDetailID As Long) As Integer
        Dim qs As String
        qs = "SELECT ID FROM FinalInspectionHeader WHERE OperationDetailID=@PARAM0"
        Dim ID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operationDetailID))
        If ID > 0 Then Return ID
        qs = "INSERT INTO FinalInspectionHeader(OperationDetailID,Status) VALUES(@PARAM0,@PARAM1); SELECT @@IDENTITY"
        ID = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operationDetailID, "NEW"))
        Return ID
    End Function

    ''' <summary>
    ''' Creates containerCount runs for a time card's operation detail and returns their IDs in
    ''' creation order. A containerCount of 0 is treated as 1, and a negative count skips the loop
    ''' and returns an empty list. counts is matched by position: the i-th run uses counts(i-1) when
    ''' that entry exists and is positive, which creates its QC details, stores RunQty and calls
    ''' UpdateTimeCardQty and FinalInspectionRunPosting. Every other run stays as a bare NEW row.
    ''' </summary>
    Public Shared Function CreateFinalInspectionRun(timeCardID As Integer, Optional containerCount As Integer = 1, Optional counts As List(Of Integer) = Nothing) As List(Of Integer)
        Dim res As New List(Of Integer)
        Dim details As New FinalInspectionDetails
        If containerCount = 0 Then containerCount = 1
        Dim qs As String
        qs = "SELECT OperationDetailID FROM TimeCard WHERE ID=@PARAM0"
        Dim operDetailID As Long = GetLong(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, timeCardID))
        qs = "SELECT ID FROM FinalInspectionHeader WHERE OperationDetailID=@PARAM0"
        Dim headerID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operDetailID))
        ' The code treats 0 as "no header yet", so one is created before any run can reference it.
        If headerID = 0 Then headerID = CreateFinalInspectionHeader(operDetailID)
        ' The ID column binds @PARAM5, so runID is passed last in the ExecuteScalar argument list
        ' below.
        qs = "INSERT INTO FinalInspectionRun(ID,FinalInspectionHeaderID, Status, RunNo, TimeCardID, DateCreated) VALUES(@PARAM5, @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4)"
        ' runNo starts at the current maximum for the operation detail and is bumped before each
        ' insert. With existing runs 1 to 3 and containerCount 2, the new runs get RunNo 4 and 5.
        Dim runNo As Integer = GetMaxFinalInspectionRunNo(operDetailID)
        Dim runID As Integer

        For i As Integer = 1 To containerCount
            runNo += 1
            ' Each run draws its own ID, passing the helper's current connection and transaction
            ' to the counter.
            runID = GetTableCounter("FinalInspectionRun", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
            MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, headerID, "NEW", runNo, timeCardID, Date.Now, runID)
            ' The Count check keeps a shorter list from being indexed past its end; e.g. counts
            ' {10} with containerCount 3 fills only the first run.
            If Not counts Is Nothing AndAlso counts.Count >= i AndAlso counts(i - 1) > 0 Then
                details.CreateQCDetailsForRun(counts(i - 1), runID)
                MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery("UPDATE FinalInspectionRun SET RunQty=@PARAM1 WHERE ID=@PARAM0", runID, counts(i - 1))
                LorrobexCommon.UpdateTimeCardQty(timeCardID)
                LorrobexCommon.FinalInspectionRunPosting(New FinalInspectionRun(runID))
            End If
            res.Add(runID)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Creates a single NEW run linked to a warehouse request detail instead of a time card, with
    ''' no quantity and no posting, and returns the new run ID.
    ''' </summary>
    Public Shared Function CreateFinalInspectionRun_FromRequest(warehouseRquestDetailID As Integer, operationDetailID As Long) As Integer
        Dim qs As String
        qs = "SELECT ID FROM FinalInspectionHeader WHERE OperationDetailID=@PARAM0"
        Dim headerID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operationDetailID))
        If headerID = 0 Then headerID = CreateFinalInspectionHeader(operationDetailID)
        qs = "INSERT INTO FinalInspectionRun(ID, FinalInspectionHeaderID, Status, RunNo, WarehouseRequestID,DateCreated) VALUES(@PARAM5, @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4)"
        Dim runNo As Integer = GetMaxFinalInspectionRunNo(operationDetailID) + 1
        Dim runID As Integer = GetTableCounter("FinalInspectionRun", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, headerID, "NEW", runNo, warehouseRquestDetailID, Date.Now, runID)
        Return runID
    End Function

    ''' <summary>
    ''' Reuses a run that already carries receiptToReleaseID: only its RunQty is overwritten and it
    ''' is returned without posting again. Otherwise a new run is numbered, inserted with qty and
    ''' posted.
    ''' </summary>
    Public Shared Function CreateFinalInspectionRun_FromReceipt(receiptToReleaseID As Integer, operationDetailID As Long, qty As Integer) As Integer
        Dim qs As String
        ' IsNull maps a missing ReceiptToReleaseID to 0, so a receiptToReleaseID of 0 also matches
        ' runs that have no receipt.
        qs = "SELECT ID FROM FinalInspectionRun WHERE IsNull(ReceiptToReleaseID, 0)=@PARAM0"
        Dim ID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, receiptToReleaseID))
        If ID > 0 Then
            qs = "UPDATE FinalInspectionRun SET RunQty=@PARAM1 WHERE ID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qs, ID, qty)
            Return ID
        End If
        qs = "SELECT ID FROM FinalInspectionHeader WHERE OperationDetailID=@PARAM0"
        Dim headerID As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operationDetailID))
        If headerID = 0 Then headerID = CreateFinalInspectionHeader(operationDetailID)
        qs = "INSERT INTO FinalInspectionRun(ID, FinalInspectionHeaderID, Status, RunNo, ReceiptToReleaseID,DateCreated,RunQty) VALUES(@PARAM6, @PARAM0, @PARAM1, @PARAM2, @PARAM3, @PARAM4, @PARAM5)"
        Dim runNo As Integer = GetMaxFinalInspectionRunNo(operationDetailID) + 1
        Dim runID As Integer = GetTableCounter("FinalInspectionRun", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, headerID, "NEW", runNo, receiptToReleaseID, Date.Now, qty, runID)
        LorrobexCommon.FinalInspectionRunPosting(New FinalInspectionRun(runID))
        Return runID
    End Function

    ''' <summary>
    ''' Highest RunNo across all runs under the operation detail's header. MAX returns NULL when
    ''' there are none, and callers add 1 to the result to number the next run.
    ''' </summary>
    Public Shared Function GetMaxFinalInspectionRunNo(operDetailID As Long) As Integer
        Dim qs As String
        qs = "select MAX(fir.RunNo) FROM FinalInspectionHeader fih JOIN FinalInspectionRun fir ON fir.FinalInspectionHeaderID=fih.ID WHERE fih.OperationDetailID=@PARAM0"
        Dim runNo As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operDetailID))
        Return runNo
    End Function

#End Region

    ''' <summary>
    ''' Declared without a return type, so it returns Object holding the Integer EstWorkUnitsID of
    ''' the operation detail.
    ''' </summary>
    Public Shared Function GetScheduledWorkUnit(operationDetailID As Long)
        Dim qs As String
        qs = "SELECT EstWorkUnitsID FROM OperationDetail WHERE ID=@PARAM0"
        Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operationDetailID))
    End Function

    Public Shared Function GetOperationDetailStatus(dr As DataRow, operationDetailID As Long) As OperationStatus
        Dim res As OperationStatus
        ' Setup only counts when EstSetupMin is positive; with 0 minutes, a Started operation is
        ' Running regardless of its setup code.
        Dim IsSetup As Boolean = GetInt(dr("EstSetupMin")) > 0
        Dim isRunning As Boolean
        Dim setupStatus As String = dr("SetupStatus").ToString
        If dr.IsNull("Status") Then
            res = OperationStatus.Waiting
        ElseIf dr("Status").ToString = "Active" Then
            res = OperationStatus.Active
        ElseIf dr("Status").ToString = "Started" Then
            If IsSetup Then
                setupStatus = dr("SetupStatus").ToString
                isRunning = GetBool(dr("OperRunning"))
                If isRunning Then
                    res = OperationStatus.Running
                    Return res
                ElseIf setupStatus = "R" Then
                    res = OperationStatus.SetupRejected
                    Return res
                ElseIf setupStatus = "A" Then
                    res = OperationStatus.SetupApp
                    Return res
                ElseIf setupStatus = "S" Then
                    res = OperationStatus.SetupStarted
                    Return res
                ElseIf setupStatus = "N" Then
                    res = OperationStatus.SetupQC
                    Return res
                ElseIf setupStatus = "I" Then
                    res = OperationStatus.Ready
                    Return res
                End If
            End If
            res = OperationStatus.Running
        Else
            If dr("Status").ToString = "Ready" Then
                res = OperationStatus.Ready
            ElseIf dr("Status").ToString = "Close" OrElse dr("Status").ToString = "CloseUsr" Then
                res = OperationStatus.Closed
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Loads the columns the row overload needs, with the setup status and running flag computed by
    ''' database functions, and treats an unknown ID as Waiting.
    ''' </summary>
    Public Shared Function GetOperationDetailStatus(operationDetailID As Long) As OperationStatus
        Dim qs As String
        qs = "SELECT Status, EstSetupMin, exact.fSetupStatus(ID) AS SetupStatus, exact.fOperRunning(ID) AS OperRunning FROM OperationDetail WHERE ID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qs, False, operationDetailID)
        If dt.Rows.Count = 0 Then Return CommonDAL.OperationStatus.Waiting
        Return GetOperationDetailStatus(dt.Rows(0), operationDetailID)
    End Function

    ''' <summary>
    ''' Sets the time card's OTKQty to the quantity across its final inspection runs that is neither
    ''' good nor rejected: total RunQty minus (Good + Reject). For example, runs totalling 100 with
    ''' 80 good and 5 rejected give 15.
    ''' </summary>
    Public Shared Sub UpdateTimeCardOTKQty(timeCardID As Integer)
        Dim qs As String
        qs = "SELECT Sum(RunQty) AS Total,Sum(GoodQty) AS Good,SUM(RejectQty) AS Reject FROM FinalInspectionRun WHERE TimeCardID=@PARAM0"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qs, False, timeCardID)
        ' An aggregate query without GROUP BY returns one row even when no run matches, so this
        ' branch is taken with all three sums NULL.
        If dt.Rows.Count > 0 Then
            qs = "UPDATE TimeCard SET OTKQty=@PARAM1 WHERE ID=@PARAM0"
            MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, timeCardID, GetInt(dt.Rows(0)("Total")) - (GetInt(dt.Rows(0)("Good")) + GetInt(dt.Rows(0)("Reject"))))
        End If
    End Sub

    ''' <summary>
    ''' Opens a first-piece inspection for a time card. It resolves the card's operation detail,
    ''' operation and lot component, makes sure an InProcessQCHeader exists for that component,
    ''' inserts the header with status N linked to it, and then copies the QC plan lines into
    ''' details. Returns the new header ID.
    ''' </summary>
    Public Shared Function CreateFirstPieceInspectionHeader(timeCardID As Integer) As Integer
        Dim qs As String
        Dim ID As Integer
        Dim QCID As Integer
        Dim timeCardDt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable("SELECT tc.OperationDetailID, tc.OperationID, ml.ComponentFinish FROM TimeCard tc JOIN OperationDetail od ON od.ID=tc.OperationDetailID JOIN MfgLot ml ON ml.MfgLotID=od.MfgLotID WHERE tc.ID=@PARAM0", False, timeCardID)
        Dim operationDetailID As Long
        Dim operationID As Integer
        Dim componentID As String
        ' When the time card is not found, the three values keep their defaults (0 and Nothing)
        ' and the steps below run with them.
        If timeCardDt.Rows.Count > 0 Then
            operationDetailID = GetLong(timeCardDt.Rows(0)("OperationDetailID"))
            componentID = timeCardDt.Rows(0)("ComponentFinish").ToString
            operationID = GetInt(timeCardDt.Rows(0)("OperationID").ToString)
        End If

        ' The component's plan header must exist before its ID is read on the next line.
        If Not InProcessQCHeaderExists(componentID) Then CreateInProcessQCHeader(componentID)

        QCID = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT ID FROM InProcessQCHeader WHERE ComponentID=@PARAM0", componentID))

        ID = GetTableCounter("FirstPieceInspectionHeader", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
        qs = "INSERT INTO FirstPieceInspectionHeader(ID,OperationDetailID,Status,TimeCardID,InProcessQCHeaderID) VALUES(@PARAM0,@PARAM1,'N',@PARAM2, @PARAM3)"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qs, ID, operationDetailID, timeCardID, QCID)
        CreateFirstPieceInspectionDetails(ID, operationID, componentID)
        Return ID
    End Function

    ''' <summary>
    ''' Creates a component's plan header with SampleSize and Frequency both fixed at 5.
    ''' </summary>
    Public Shared Sub CreateInProcessQCHeader(componentID As String)
        Dim qs As String
        qs = "Insert into InProcessQCHeader(ComponentID, SampleSize, Frequency) Values(@PARAM0,@PARAM1,@PARAM2)"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qs, componentID, 5, 5)
    End Sub

    Public Shared Function InProcessQCHeaderExists(componentID As String) As Boolean
        Dim qs As String
        qs = "select count(*) from InProcessQCHeader where ComponentID=@PARAM0"
        Dim cnt As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, componentID))
        Return cnt > 0
    End Function

    ''' <summary>
    ''' Builds the detail rows for a first-piece header from the InProcessQCDetail lines of the
    ''' given operation. The plan is looked up first under the base component ID. If that ID is
    ''' empty, the EntityID of the manufacturing order linked through the header's lot is used
    ''' instead. If that finds no lines, componentID itself is tried. Returns the
    ''' InProcessQCHeaderID of the first line, or 0 when no plan lines exist.
    ''' </summary>
    Public Shared Function CreateFirstPieceInspectionDetails(headerID As Integer, operationID As Integer, componentID As String) As Integer
        Dim qs As String
        Dim componentIDToFind As String = CommonDAL.GetBaseComponentID(componentID)

        If String.IsNullOrEmpty(componentIDToFind) Then
            ' This join reads the header row by headerID, so the header must already be inserted
            ' when this method runs.
            qs = "select mo.EntityID from FirstPieceInspectionHeader fih
join OperationDetail od on od.ID=fih.OperationDetailID
join MfgOrder2MfgLot m2l on m2l.MfgLotID=od.MfgLotID
join MfgOrder mo on mo.MfgOrderID=m2l.MfgOrderID
where fih.ID=@PARAM0"

            componentIDToFind = GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, headerID))
        End If

        qs = "SELECT d.*, h.SampleSize, h.Frequency, h.Notes AS HeaderNotes FROM InProcessQCHeader h
                Join InProcessQCDetail d ON d.InProcessQCHeaderID=h.ID 
                WHERE d.OperationID =@PARAM0 And h.ComponentID=@PARAM1"
        Dim dt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qs, False, operationID, componentIDToFind)

        If dt.Rows.Count = 0 Then
            dt = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qs, False, operationID, componentID)
        End If
        If dt.Rows.Count > 0 Then
            Dim detailID As Integer
            qs = "INSERT INTO FirstPieceInspectionDetail(ID, FirstPieceInspectionHeaderID, InProcessQCDetailID) VALUES(@PARAM0, @PARAM1, @PARAM2)"

            For Each Row As DataRow In dt.Rows
                ' The repeat count comes from the first row's SampleSize, and the loop runs 0 To
                ' iterations, which means iterations + 1 inserts per plan line. SampleSize 5 gives
                ' 5 inserts, while SampleSize 0, 1 or 2 gives 2.
                Dim iterations As Integer = Math.Max(GetInt(dt.Rows(0)("SampleSize")) - 1, 1)
                For i As Integer = 0 To iterations
                    ' Every detail row gets its own counter ID within the helper's current
                    ' transaction.
                    detailID = GetTableCounter("FirstPieceInspectionDetail", MSSqlHelper.GlobalMSSqlHelper.Connection, MSSqlHelper.GlobalMSSqlHelper.Transaction)
                    MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qs, detailID, headerID, Row("ID"))
                Next
            Next
            Return GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("select InProcessQCHeaderID from InProcessQCDetail where ID=@PARAM0", dt.Rows(0)("ID")))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Delegates to the database function exact.fBaseComponentID and returns its scalar result as a
    ''' string.
    ''' </summary>
    Public Shared Function GetBaseComponentID(componentID As String) As String
        Dim qs As String
        qs = "select exact.fBaseComponentID(@PARAM0)"
        Return GetStr(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, componentID))
    End Function

    ''' <summary>
    ''' Removes only the detail rows of the time card's first-piece headers; the headers themselves
    ''' stay.
    ''' </summary>
    Public Shared Sub DeleteFirstPieceInspectionDetails(timeCardID As Integer)
        Dim qs As String
        qs = "delete d from FirstPieceInspectionDetail d join FirstPieceInspectionHeader h on h.ID=d.FirstPieceInspectionHeaderID where h.TimeCardID=@PARAM0"
        MSSqlHelper.GlobalMSSqlHelper.ExecuteNonQuery(qs, timeCardID)
    End Sub

    ''' <summary>
    ''' Returns True when both groups belong to the same department and every work unit linked to
    ''' second is also linked to prime. The second query counts the units the two groups share, and
    ''' the third counts the units in second. If second has 3 units and all 3 are in prime, 3 = 3
    ''' gives True, while 2 shared gives False. A second group with no units gives 0 = 0, which is
    ''' True.
    ''' </summary>
    Public Shared Function ContainsWorkcenter(prime As String, second As String) As Boolean
        Dim qs As String
        qs = "SELECT case when g1.DepartmentID=g2.DepartmentID THEN 1 ELSE 0 END FROM WorkUnitGroups g1, WorkUnitGroups g2 where g1.ID=@PARAM0 and g2.ID=@PARAM1"
        Dim result As Integer = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, prime, second)
        ' Groups in different departments are rejected before any unit counting.
        If result = 0 Then Return False
        qs = "select count(w2.WorkUnitsID) from WorkUnit2Group w1  
join WorkUnit2Group w2 on w2.WorkUnitsID=w1.WorkUnitsID 
where w1.GroupID=@PARAM0 and w2.GroupID=@PARAM1"
        Dim primCount As Integer = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, prime, second)
        qs = "select count(w3.WorkUnitsID) from WorkUnit2Group w3 where GroupID=@PARAM0"
        Dim secondCount As Integer = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, second)
        Return primCount = secondCount
    End Function

    Public Shared Function GetSubWorkcenters(prime As String) As List(Of String)
        Dim res As New List(Of String)
        Dim deptID As Integer = MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar("SELECT DepartmentID FROM WorkUnitGroups WHERE ID=@PARAM0", prime)
        Dim qs As String
        qs = "select id from WorkUnitGroups where departmentid=@param0 and ID<>@PARAM1"
        Dim subdt As DataTable = MSSqlHelper.GlobalMSSqlHelper.LoadDataTable(qs, False, deptID, prime)
        For Each Row As DataRow In subdt.Rows
            If ContainsWorkcenter(prime, Row("ID").ToString) Then
                res.Add(Row("ID").ToString)
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Total GoodQty over the operation detail's runs, counting only runs whose ParentID is NULL or
    ''' 0. SUM yields NULL when the operation has no runs.
    ''' </summary>
    Public Shared Function GetOperationGoodQty(operDetailID As Long) As Integer
        Dim qs As String
        qs = "SELECT Sum(GoodQty) FROM FinalInspectionRun fir JOIN FinalInspectionHeader fih on fir.FinalInspectionHeaderID=fih.ID WHERE fih.OperationDetailID=@PARAM0 AND IsNull(fir.ParentID,0)=0"
        Dim cnt As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operDetailID))
        Return cnt
    End Function

    ''' <summary>
    ''' Uses the same top-level-run filter as GetOperationGoodQty, summing ScrapQty.
    ''' </summary>
    Public Shared Function GetOperationScrapQty(operDetailID As Integer) As Integer
        Dim qs As String
        qs = "SELECT Sum(ScrapQty) FROM FinalInspectionRun fir JOIN FinalInspectionHeader fih on fir.FinalInspectionHeaderID=fih.ID WHERE fih.OperationDetailID=@PARAM0 AND IsNull(fir.ParentID,0)=0"
        Dim cnt As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operDetailID))
        Return cnt
    End Function

    ''' <summary>
    ''' Uses the same top-level-run filter as GetOperationGoodQty, summing RejectQty.
    ''' </summary>
    Public Shared Function GetOperationRejectQty(operDetailID As Integer) As Integer
        Dim qs As String
        qs = "SELECT Sum(RejectQty) FROM FinalInspectionRun fir JOIN FinalInspectionHeader fih on fir.FinalInspectionHeaderID=fih.ID WHERE fih.OperationDetailID=@PARAM0 AND IsNull(fir.ParentID,0)=0"
        Dim cnt As Integer = GetInt(MSSqlHelper.GlobalMSSqlHelper.ExecuteScalar(qs, operDetailID))
        Return cnt
    End Function


    ''' <summary>
    ''' Each department number is looked up in GlobalSettings under the property's own name and
    ''' falls back to a built-in number when the key is absent. A settings entry therefore overrides
    ''' the default without a code change.
    ''' </summary>
    Class MainDepartments
        Public Shared ReadOnly Property ADMIN_DEPT As Integer
            Get
                If GlobalSettings.Contains("ADMIN_DEPT") Then Return GlobalSettings("ADMIN_DEPT")
                Return 9000
            End Get
        End Property
        Public Shared ReadOnly Property TECHNICAL_DEPT As Integer
            Get
                If GlobalSettings.Contains("TECHNICAL_DEPT") Then Return GlobalSettings("TECHNICAL_DEPT")
                Return 9300
            End Get
        End Property
        Public Shared ReadOnly Property QUALITY_DEPT As Integer
            Get
                If GlobalSettings.Contains("QUALITY_DEPT") Then Return GlobalSettings("QUALITY_DEPT")
                Return 9010
            End Get
        End Property
        Public Shared ReadOnly Property ECONOMY_DEPT As Integer
            Get
                If GlobalSettings.Contains("ECONOMY_DEPT") Then Return GlobalSettings("ECONOMY_DEPT")
                Return 9100
            End Get
        End Property
        Public Shared ReadOnly Property SALES_DEPT As Integer
            Get
                If GlobalSettings.Contains("SALES_DEPT") Then Return GlobalSettings("SALES_DEPT")
                Return 9200
            End Get
        End Property
        Public Shared ReadOnly Property DELIVERY_DEPT As Integer
            Get
                If GlobalSettings.Contains("DELIVERY_DEPT") Then Return GlobalSettings("DELIVERY_DEPT")
                Return 9600
            End Get
        End Property
        Public Shared ReadOnly Property PRODUCTION_DEPT As Integer
            Get
                If GlobalSettings.Contains("PRODUCTION_DEPT") Then Return GlobalSettings("PRODUCTION_DEPT")
                Return 1000
            End Get
        End Property
        Public Shared ReadOnly Property INVEST_DEPT As Integer
            Get
                If GlobalSettings.Contains("INVEST_DEPT") Then Return GlobalSettings("INVEST_DEPT")
                Return 9020
            End Get
        End Property
        Public Shared ReadOnly Property PARTNERS_DEPT As Integer
            Get
                If GlobalSettings.Contains("PARTNERS_DEPT") Then Return GlobalSettings("PARTNERS_DEPT")
                Return 9900
            End Get
        End Property
    End Class

    Partial Public Class ComponentBarcode
        ''' <summary>
        ''' Plain data carrier for a component's barcode and label text; these properties have no
        ''' logic of their own.
        ''' </summary>
        Public Property ComponentID As String
        Public Property ClassID As String
        Public Property Barcode as string
        Public Property Description as string
        Public Property Description2 as string

        Public Property LabelProperty1 As String
        Public Property LabelProperty2 As String
        Public Property LabelProperty3 As String
        Public Property LabelProperty4 As String
    End Class


End Class
