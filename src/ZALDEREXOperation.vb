' Describes one job operation and computes its timing on a machine. FullTime adds processing time
' divided by the machine's Capacity to a setup time; GetMachineSetupTime sets that setup to zero
' when the operation before it on the machine is similar. EndTime walks the machine's working
' intervals from a start time until that full time is used up. The Locked, Started and SeqFlag
' setters also update the parent job's active operation. ResetCompleted moves the operation
' between the job's current list and the machine's scheduled and completed lists.
Option Compare Text

Imports RKbaseCommon.CommonRes

Public Class ZALDEREXOperation
    ' basic properties
    Protected mdSetupTime As Double ' Setup Time
    Protected mdProcTime As Double  ' Processing time
    Protected mstrMachID As String
    Protected mstrWCID As String
    Protected miJobID As Long
    Protected miOperNo As Integer
    '
    ' Scheduling props
    Protected mdStartTime As Double ' Start Time
    ''' <summary>
    ''' 0 by default. The SeqFlag setter reacts to 1 and 2, while the Locked setter writes 2 here
    ''' directly.
    ''' </summary>
    Protected miSeqFlag As Integer
    Protected mdPriorCoef1 As Double
    ''' <summary>
    ''' The job's scheduling methods derive PriorCoef1 from this by multiplying it with the task's
    ''' FDueDateCoef2.
    ''' </summary>
    Protected mdPriorCoef0 As Double
    '
    ' parent objects
    Protected mParentJob As ZALDEREXJob ' Parent ZALDEREXJob
    Protected mMachine As ZALDEREXMachine ' Machine
    Protected mWorkCenter As ZALDEREXWorkCenter
    '
    ' additional properties
    Protected mProperties As New RKbaseDictionary
    '
    ' start / completed flags
    Protected mStarted As Boolean
    ''' <summary>
    ''' Locked operations are skipped when the job picks its next operation to activate.
    ''' </summary>
    Protected mLocked As Boolean
    Protected mCompleted As Boolean
    '
    ' Add. config params
    Protected miConcurrentMachines As Integer
    Protected mstrPrefMachID As String
    Protected mdTechSetupTime As Double
    '
    Protected mCompletedQty As Integer
    '
    Protected mFixedSetup As Boolean
    '
    Public Sub New(ByVal JobID As Long, ByVal OperNo As Integer, ByVal WCID As String)
        miJobID = JobID
        miOperNo = OperNo
        mstrWCID = WCID
    End Sub
    '
    Public Property FixedSetup As Boolean
        Get
            Return mFixedSetup
        End Get
        Set(value As Boolean)
            mFixedSetup = value
            ' Turning the fixed setup on flags the task for recalculation, so ParentJob and its
            ' ParentTask must be set before True is assigned.
            If value Then
                Me.ParentJob.ParentTask.MarkToRecalc = True
            End If
        End Set
    End Property
    '
    Public Property TechnologySetupTime As Double
        Get
            Return mdTechSetupTime
        End Get
        Set(value As Double)
            mdTechSetupTime = value
        End Set
    End Property
    '
    Public Property PreferredMachineID As String
        Get
            Return mstrPrefMachID
        End Get
        Set(value As String)
            mstrPrefMachID = value
        End Set
    End Property
    '
    Public Property ConcurrentMachines As Integer
        Get
            Return miConcurrentMachines
        End Get
        Set(value As Integer)
            miConcurrentMachines = value
        End Set
    End Property
    '
    Public Property Started As Boolean
        Get
            Return mStarted
        End Get
        Set(value As Boolean)
            mStarted = value
            ' Starting an operation locks it, and locking sets the flag to 2. Assigning False
            ' changes neither Locked nor the flag.
            If value Then Locked = value
        End Set
    End Property
    '
    Public Property Locked As Boolean
        Get
            Return mLocked
        End Get
        Set(value As Boolean)
            mLocked = value
            ' Writes the field rather than the SeqFlag property, so locking leaves the job's
            ' ActiveOper unchanged.
            If value Then miSeqFlag = 2
        End Set
    End Property
    '
    Public Property Completed As Boolean
        Get
            Return mCompleted
        End Get
        Set(value As Boolean)
            mCompleted = value
        End Set
    End Property
    '
    Public Property CompletedQty As Integer
        Get
            Return mCompletedQty
        End Get
        Set(value As Integer)
            mCompletedQty = value
        End Set
    End Property
    '
    Public Sub ResetCompleted(ByVal value As Boolean)
        ' Machine and ParentJob must be set. Completing takes the operation out of the job's
        ' current list and the machine's scheduled list and appends it to the machine's completed
        ' list. Reopening reverses each of these steps.
        Dim i As Integer, op As ZALDEREXOperation
        '
        Completed = value
        If value Then
            Me.ParentJob.CurrentOperations.Remove(Me)
            Me.Machine.SchedOpers.Remove(Me)
            Me.Machine.AddCompletedOper(Me, -1)
        Else
            ' check add to current opers
            For i = 0 To ParentJob.CurrentOperations.Count - 1
                op = ParentJob.CurrentOperations(i)
                ' Stops at the first current operation with a higher OperNo, which keeps the list
                ' in OperNo order. For example, with 10, 20 and 30 and this at 25, the loop stops
                ' at index 2. If none is higher, or the list is empty, i ends at Count and the
                ' insert appends.
                If op.OperNo > OperNo Then Exit For
            Next i
            ParentJob.CurrentOperations.Insert(i, Me)
            ' add to SchedOpers but not calculate
            Me.Machine.AddOper(Me, -1)
            ' remove oper from completed opers
            Me.Machine.CompletedOpers.Remove(Me)
        End If
    End Sub
    Public ReadOnly Property OperProperties() As RKbaseDictionary
        Get
            Return mProperties
        End Get
    End Property
    '
    Public ReadOnly Property OperationTime() As Double
        Get
            If Me.Machine IsNot Nothing Then
                ' Wall-clock span on the assigned machine, so idle calendar gaps are included.
                ' Returns 0 when no machine is assigned.
                Return Me.EndTime(Me.Machine, -1) - Me.StartTime
            End If
        End Get
    End Property
    '
    Public ReadOnly Property ProductionStartTime() As Double
        Get
            If Me.Machine IsNot Nothing Then
                ' With no machine, the getter returns 0.
                Return Me.Machine.GetStartTimeOfWorkInterval(Me.StartTime, Me.SetupTime) ' ProcessingTime = setup)
            Else
            End If
        End Get
    End Property
    '
    Public Property WorkCenter() As ZALDEREXWorkCenter
        Get
            Return mWorkCenter
        End Get
        Set(ByVal value As ZALDEREXWorkCenter)
            mWorkCenter = value
        End Set
    End Property
    '
    Public Shared Operator =(ByVal v1 As ZALDEREXOperation, ByVal v2 As ZALDEREXOperation) As Boolean
        ' Equality compares JobID and OperNo rather than references, so two distinct objects for
        ' the same job step compare equal.
        Return v1.JobID = v2.JobID And v1.OperNo = v2.OperNo
    End Operator
    Public Shared Operator <>(ByVal v1 As ZALDEREXOperation, ByVal v2 As ZALDEREXOperation) As Boolean
        Return v1.JobID <> v2.JobID Or v1.OperNo <> v2.OperNo
    End Operator
    '
    Public Property ParentJob() As ZALDEREXJob
        Get
            Return mParentJob
        End Get
        Set(ByVal value As ZALDEREXJob)
            mParentJob = value
        End Set
    End Property
    Public Property PriorCoef1() As Double
        Get
            Return mdPriorCoef1
        End Get
        Set(ByVal value As Double)
            mdPriorCoef1 = value
        End Set
    End Property
    Public Property PriorCoef0() As Double
        Get
            Return mdPriorCoef0
        End Get
        Set(ByVal value As Double)
            mdPriorCoef0 = value
        End Set
    End Property
    Public Property SeqFlag() As Integer
        Get
            Return miSeqFlag
        End Get
        Set(ByVal value As Integer)
            miSeqFlag = value
            ' 1 makes this the job's active operation. 2 clears the active operation if it has the
            ' same ID property. Other values are only stored. ParentJob must be set for 1 and 2.
            If value = 1 Then
                ParentJob.ActiveOper = Me
            ElseIf value = 2 Then
                If ParentJob.ActiveOper IsNot Nothing Then
                    If ParentJob.ActiveOper.OperProperties("ID") = Me.OperProperties("ID") Then
                        ParentJob.ActiveOper = Nothing
                    End If
                End If
            End If
        End Set
    End Property
    '
    Public Function EndTime(ByVal m As ZALDEREXMachine, ByVal Ind As Integer) As Double
        ' Runs FullTime(m, Ind) through the machine's StartHours/EndHours intervals from
        ' StartTime. For example: start 1.0, lookup giving 1.25 at index 0, intervals 1.25–1.5 and
        ' 2.25–2.5, full time 0.4. The wait adds 0.25, the first interval 0.25 (0.15 left), the
        ' gap 0.75, then 0.15 of the second interval, so the result is 1.0 + 1.4 = 2.4.
        Dim dTime As Double
        Dim StartIndex As Integer, i As Integer
        Dim dProdTime As Double, dProdTimeSum As Double
        Dim dFinishTime As Double = Double.MaxValue
        '
        Try
            dProdTime = Me.FullTime(m, Ind)
            ' Work cannot begin before StartTime even if the lookup returns an earlier point. Any
            ' wait up to the interval start counts toward the sum.
            dTime = Math.Max(m.GetMachineStartTime(Date.FromOADate(Me.StartTime), StartIndex).ToOADate, Me.StartTime)
            dProdTimeSum = dTime - Me.StartTime
            '
            For i = StartIndex To m.StartHours.Count - 1
                ' From the second interval on, the idle gap since the previous end is added. This
                ' guard means the initial MaxValue of dFinishTime is never read.
                If i > StartIndex Then
                    dTime = m.StartHours(i).ToOADate
                    dProdTimeSum += dTime - dFinishTime
                End If
                dFinishTime = m.EndHours(i).ToOADate
                dProdTime = dProdTime - (dFinishTime - dTime)
                ' A whole interval counts while work remains. In the last one, dProdTime is
                ' negative by the unused amount, so only the used part counts.
                dProdTimeSum += IIf(dProdTime >= 0, dFinishTime - dTime, dFinishTime - dTime + dProdTime)
                If dProdTime <= 0 Then
                    Exit For
                End If
            Next i
            ' Running out of intervals with work left throws, and the Catch below turns this into
            ' a message box and a fresh SchedulingException.
            If dProdTime > 0 Then
                Throw New SchedulingException()
            End If
            Return Me.StartTime + dProdTimeSum
        Catch ex As Exception
            ' Every failure inside the Try shows a modal message before rethrowing, so callers
            ' only receive SchedulingException.
            MsgBox("Операция # " & OperProperties("ID") & " не може да бъде планирана в рамките на текущия работен календар.", MsgBoxStyle.OkOnly, "Scheduling")
            Throw New SchedulingException()
        End Try
    End Function
    '
    Public Function EndTime(ByVal m As ZALDEREXMachine, ByVal dStartTime As Double, ByVal Ind As Integer) As Double
        ' Same calendar walk from dStartTime, leaving StartTime untouched. The failure message
        ' names the run and manufacturing order taken from the job properties.
        Dim dTime As Double
        Dim StartIndex As Integer, i As Integer
        Dim dProdTime As Double, dProdTimeSum As Double
        Dim dFinishTime As Double = Double.MaxValue
        '
        Try
            dProdTime = Me.FullTime(m, Ind)
            dTime = Math.Max(m.GetMachineStartTime(Date.FromOADate(dStartTime), StartIndex).ToOADate, dStartTime)
            dProdTimeSum = dTime - dStartTime
            '
            For i = StartIndex To m.StartHours.Count - 1
                If i > StartIndex Then
                    dTime = m.StartHours(i).ToOADate
                    dProdTimeSum += dTime - dFinishTime
                End If
                dFinishTime = m.EndHours(i).ToOADate
                dProdTime = dProdTime - (dFinishTime - dTime)
                dProdTimeSum += IIf(dProdTime >= 0, dFinishTime - dTime, dFinishTime - dTime + dProdTime)
                If dProdTime <= 0 Then
                    Exit For
                End If
            Next i
            If dProdTime > 0 Then
                Throw New SchedulingException()
            End If
            Return dStartTime + dProdTimeSum
        Catch ex As Exception
            MsgBox("Operation #" & Me.OperNo & " of Run #" & ParentJob.JobProperties("RunNo") & " MfgOrd #" & ParentJob.JobProperties("MfgOrderNo") & " cannot be scheduled on current Work Calendar.", MsgBoxStyle.OkOnly, "Scheduling")
            Throw New SchedulingException()
        End Try
    End Function
    Public Function EndTime() As Double
        ' Uses the assigned machine with index -1, so Machine must already be set.
        Return EndTime(Machine, -1)
    End Function
    '
    Public Property Machine() As ZALDEREXMachine
        Get
            Return mMachine
        End Get
        Set(ByVal value As ZALDEREXMachine)
            mMachine = value
        End Set
    End Property
    Public Property StartTime() As Double
        Get
            Return mdStartTime
        End Get
        Set(ByVal value As Double)
            mdStartTime = value
        End Set
    End Property
    Public Property SetupTime() As Double
        Get
            Return mdSetupTime
        End Get
        Set(ByVal value As Double)
            mdSetupTime = value
        End Set
    End Property
    Public Property ProcessingTime() As Double
        Get
            Return mdProcTime
        End Get
        Set(ByVal value As Double)
            mdProcTime = value
        End Set
    End Property
    Default Public ReadOnly Property FullTime(ByVal m As ZALDEREXMachine, ByVal Ind As Integer) As Double
        Get
            ' For example, ProcessingTime 8, Capacity 2 and a non-similar predecessor with
            ' TechnologySetupTime 1 give 8 / 2 + 1 = 5.
            Return ProcessingTime / m.Capacity + GetMachineSetupTime(m, Ind)
        End Get
    End Property
    Default Public ReadOnly Property FullTime(ByVal m As ZALDEREXMachine) As Double
        Get
            ' Ignores m and uses the stored SetupTime with undivided processing time: the same
            ' values give 8 + 1 = 9.
            Return Me.ProcessingTime + Me.SetupTime
        End Get
    End Property
    '
    ' Non-editable fields    
    Public Property MachineID() As String
        Get
            Return mstrMachID
        End Get
        Set(ByVal value As String)
            mstrMachID = value
        End Set
    End Property
    Public Property WorkcenterID() As String
        Get
            Return mstrWCID
        End Get
        Set(ByVal value As String)
            mstrWCID = value
        End Set
    End Property
    Public Property JobID() As Long
        Get
            Return miJobID
        End Get
        Set(ByVal value As Long)
            miJobID = value
        End Set
    End Property
    Public Property OperNo() As Integer
        Get
            Return miOperNo
        End Get
        Set(ByVal value As Integer)
            miOperNo = value
        End Set
    End Property
    ''' <summary>
    ''' Returns zero when CheckSetupSimilarity holds for the operation before this one on m, and
    ''' TechnologySetupTime otherwise. FixedSetup always returns TechnologySetupTime.
    ''' </summary>
    Public Function GetMachineSetupTime(ByVal m As ZALDEREXMachine, ByVal Ind As Integer) As Double
        Dim op As ZALDEREXOperation
        '
        If Me.FixedSetup Then
            Return TechnologySetupTime
        End If
        ' Not yet on a machine: Ind names a planned slot in m's scheduled list. -1 means after the
        ' last entry, and a positive value means after entry Ind - 1.
        If Me.Machine Is Nothing Then ' temporary 
            If m.SchedOpers.Count > 0 Then
                If Ind = -1 Then
                    op = m.SchedOpers(m.SchedOpers.Count - 1)
                ElseIf Ind > 0 Then
                    op = m.SchedOpers(Ind - 1)
                Else
                    ' Slot 0 has no scheduled predecessor, so the machine's last completed
                    ' operation is compared instead. With none, the full setup applies.
                    If m.CompletedOpers.Count > 0 Then
                        op = m.CompletedOpers(m.CompletedOpers.Count - 1)
                        If CheckSetupSimilarity(op) Then
                            Return 0
                        End If
                    End If
                    Return Me.TechnologySetupTime
                End If
                If CheckSetupSimilarity(op) Then
                    Return 0
                Else
                    Return Me.TechnologySetupTime
                End If
            Else
                If m.CompletedOpers.Count > 0 Then
                    op = m.CompletedOpers(m.CompletedOpers.Count - 1)
                    If CheckSetupSimilarity(op) Then
                        Return 0
                    Else
                        Return Me.TechnologySetupTime
                    End If
                Else
                    Return Me.TechnologySetupTime
                End If
            End If
        Else
            ' Already on a machine: the passed Ind is replaced by the actual position. Position 0,
            ' or -1 when absent, falls back to the last completed operation.
            Ind = m.SchedOpers.IndexOf(Me)
            If Ind > 0 Then
                op = m.SchedOpers(Ind - 1)
                If Me.CheckSetupSimilarity(op) Then
                    Return 0
                Else
                    Return Me.TechnologySetupTime
                End If
            Else
                If m.CompletedOpers.Count > 0 Then
                    op = m.CompletedOpers(m.CompletedOpers.Count - 1)
                    If CheckSetupSimilarity(op) Then
                        Return 0
                    End If
                End If
                Return Me.TechnologySetupTime
            End If
        End If
    End Function
    '
    Private Function CheckSetupSimilarity(ByVal op As ZALDEREXOperation) As Boolean
        ' Similar when both jobs have the same RunID and the operations share OperNo, or when the
        ' jobs share ComponentFinish and the operations share OperationID. Under Option Compare
        ' Text, string values compare without regard to case.
        If op.ParentJob.RunID = Me.ParentJob.RunID And op.OperNo = Me.OperNo Then
            Return True
        ElseIf op.ParentJob.JobProperties("ComponentFinish") = ParentJob.JobProperties("ComponentFinish") And _
            op.OperProperties("OperationID") = OperProperties("OperationID") Then
            Return True
        End If
        Return False
    End Function
End Class
