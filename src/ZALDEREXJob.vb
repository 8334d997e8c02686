' Holds one job's operations, its links to related jobs and manufacturing orders, and its
' scheduling state, and places its operations on machines one at a time. ScheduleOper lets the
' work center pick the machine and slot according to the task-wide Method, while ScheduleOper2
' takes both from the caller. Each one snaps the start to the machine, adds the operation, stores
' its end in MaxScheduledTime and hands the active role to the next unlocked operation.
' JobPossibleSchedTime reads that state when working out later starts.
Option Compare Text

Imports RKbaseCommon.CommonRes

Public Class ZALDEREXJob
    ''' <summary>
    ''' All operations of the job, completed or not. JobStartTime reads the first entry and
    ''' JobEndTime reads the last.
    ''' </summary>
    Protected mAllOperations As New List(Of ZALDEREXOperation)
    ''' <summary>
    ''' Operations that are not completed. An operation's ResetCompleted removes itself from here or
    ''' reinserts itself in OperNo order. GetNextAvailableOper and JobPossibleSchedTime scan only
    ''' this list.
    ''' </summary>
    Protected mCurrentOperations As New List(Of ZALDEREXOperation)
    Protected mDueDate As Double
    ''' <summary>
    ''' Set to the end time of the operation most recently placed by ScheduleOper or ScheduleOper2.
    ''' JobPossibleSchedTime uses it as a lower bound for the next start.
    ''' </summary>
    Protected mdMaxScheduledTime As Double ' max scheduled operation on the job
    Protected mWorkCenters As List(Of ZALDEREXWorkCenter)
    Protected miJobID As Long
    Protected mParentTask As ZALDEREXTask
    Protected miJobQuantity As Integer
    Protected mProperties As New RKbaseDictionary
    Protected miRunID As Integer
    Protected miLotNo As Integer
    Protected miPriority As Integer
    Protected mMinStartDate As Double
    Protected mCompleted As Boolean
    Protected mPredecessors As New List(Of ZALDEREXJob)
    Protected mSuccessors As New List(Of ZALDEREXJob)
    Protected miLotID As Long
    Protected mMfgOrders As New List(Of Integer) ' vsichki MfgOrders za sek. rabotata
    Protected mChildMfgOrders As New List(Of Integer) ' Po-nadoleni MfgOrders
    Protected mParentMfgOrders As New List(Of Integer) ' Po-nagore MfgOrders
    Protected mSiblings As New List(Of ZALDEREXJob)
    ''' <summary>
    ''' Each entry is itself a list of jobs, so linked jobs are held in groups; mParentJobs has the
    ''' same shape.
    ''' </summary>
    Protected mChildJobs As New List(Of List(Of ZALDEREXJob)) ' Po-nadoleni operacii
    Protected mParentJobs As New List(Of List(Of ZALDEREXJob)) ' Po-nagore operacii
    ''' <summary>
    ''' Kept in step by the operations' SeqFlag setter. Setting 1 makes an operation active here,
    ''' and setting 2 clears this field when it holds that operation. IsScheduled relies on this
    ''' being Nothing.
    ''' </summary>
    Protected mActiveOper As ZALDEREXOperation
    Protected mSourceMfgOrders As New List(Of Integer)
    Protected mConsumerMfgOrders As New List(Of Integer)
    '
    Public Sub New(ByVal JobID As Long)
        miJobID = JobID
    End Sub
    Public ReadOnly Property SourceMfgOrders As List(Of Integer)
        Get
            Return mSourceMfgOrders
        End Get
    End Property
    Public ReadOnly Property ConsumerMfgOrders As List(Of Integer)
        Get
            Return mConsumerMfgOrders
        End Get
    End Property
    Public Property ActiveOper As ZALDEREXOperation
        Get
            Return mActiveOper
        End Get
        Set(value As ZALDEREXOperation)
            mActiveOper = value
        End Set
    End Property
    Public Property ParentJobs As List(Of List(Of ZALDEREXJob))
        Get
            Return mParentJobs
        End Get
        Set(value As List(Of List(Of ZALDEREXJob)))
            mParentJobs = value
        End Set
    End Property
    Public Property ChildJobs As List(Of List(Of ZALDEREXJob))
        Get
            Return mChildJobs
        End Get
        Set(value As List(Of List(Of ZALDEREXJob)))
            mChildJobs = value
        End Set
    End Property
    Public ReadOnly Property MfgOrders As List(Of Integer)
        Get
            Return mMfgOrders
        End Get
    End Property
    Public ReadOnly Property ChildMfgOrders As List(Of Integer)
        Get
            Return mChildMfgOrders
        End Get
    End Property
    Public ReadOnly Property ParentMfgOrders As List(Of Integer)
        Get
            Return mParentMfgOrders
        End Get
    End Property
    Public ReadOnly Property Predecessors As List(Of ZALDEREXJob)
        Get
            Return mPredecessors
        End Get
    End Property
    Public ReadOnly Property Siblings As List(Of ZALDEREXJob)
        Get
            Return mSiblings
        End Get
    End Property
    Public ReadOnly Property Succcessors As List(Of ZALDEREXJob)
        Get
            Return mSuccessors
        End Get
    End Property
    Public Property MinStartDate() As Double
        Get
            Return mMinStartDate
        End Get
        Set(ByVal value As Double)
            mMinStartDate = value
        End Set
    End Property
    Public Property Priority As Integer
        Get
            Return miPriority
        End Get
        Set(value As Integer)
            miPriority = value
        End Set
    End Property
    Public Property LotNo As Integer
        Get
            Return miLotNo
        End Get
        Set(value As Integer)
            miLotNo = value
        End Set
    End Property
    Public Property LotID As Long
        Get
            Return miLotID
        End Get
        Set(value As Long)
            miLotID = value
        End Set
    End Property
    Public Property RunID As Integer
        Get
            Return miRunID
        End Get
        Set(value As Integer)
            miRunID = value
        End Set
    End Property
    Public ReadOnly Property JobProperties() As RKbaseDictionary
        Get
            Return mProperties
        End Get
    End Property
    Public Property JobQuantity As Integer
        Get
            Return miJobQuantity
        End Get
        Set(value As Integer)
            miJobQuantity = value
        End Set
    End Property
    Public Property ParentTask() As ZALDEREXTask
        Get
            Return mParentTask
        End Get
        Set(value As ZALDEREXTask)
            mParentTask = value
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
    Public Property WorkCenters As List(Of ZALDEREXWorkCenter)
        Get
            Return mWorkCenters
        End Get
        Set(value As List(Of ZALDEREXWorkCenter))
            mWorkCenters = value
        End Set
    End Property
    ''' <summary>
    ''' True only when there is no active operation and at least one operation exists. Otherwise the
    ''' function falls through and returns the default False, so a job with no operations is never
    ''' scheduled.
    ''' </summary>
    Public Function IsScheduled() As Boolean
        If ActiveOper Is Nothing And AllOperations.Count > 0 Then
            Return True
        End If
    End Function
    Public Property MaxScheduledTime As Double
        Get
            Return mdMaxScheduledTime
        End Get
        Set(value As Double)
            mdMaxScheduledTime = value
        End Set
    End Property
    Public ReadOnly Property JobStartTime() As Double
        Get
            ' With no operations the getter falls through and returns 0.
            If mAllOperations.Count > 0 Then
                Return mAllOperations(0).StartTime
            End If
        End Get
    End Property
    Public Property DueDate() As Double
        Get
            Return mDueDate
        End Get
        Set(ByVal value As Double)
            mDueDate = value
        End Set
    End Property
    Public Property Completed() As Boolean
        Get
            Return mCompleted
        End Get
        Set(ByVal value As Boolean)
            mCompleted = value
        End Set
    End Property
    Public ReadOnly Property AllOperations() As List(Of ZALDEREXOperation)
        Get
            Return mAllOperations
        End Get
    End Property
    Public ReadOnly Property CurrentOperations() As List(Of ZALDEREXOperation)
        Get
            Return mCurrentOperations
        End Get
    End Property
    Public Function FindOperation(ByVal iOperNo As Integer) As ZALDEREXOperation
        ' Linear search by OperNo over all operations. The first match wins, and Nothing is
        ' returned when none matches.
        For Each op As ZALDEREXOperation In Me.AllOperations
            If op.OperNo = iOperNo Then
                Return op
            End If
        Next op
        Return Nothing
    End Function
    Public Function PossibleSchedTime(ByVal m As ZALDEREXMachine, ByVal op As ZALDEREXOperation) As Double
        ' Takes the later of two times, each first passed through the machine's
        ' GetStartTimeOnMachine: the job readiness from JobPossibleSchedTime and the job's
        ' MinStartDate. For example, mapped values 5.25 and 5.5 give 5.5.
        Return Math.Max(m.GetStartTimeOnMachine(JobPossibleSchedTime(op)), m.GetStartTimeOnMachine(Me.MinStartDate))
    End Function
    '
    Public Sub ScheduleOper(ByVal op As ZALDEREXOperation)
        ' The work center call returns the machine, start time and insertion index. The operation
        ' is then timed, added to the machine, and the job's active operation moves on.
        Dim ind As Integer, dStartTime As Double
        Dim mach As ZALDEREXMachine
        Dim op2 As ZALDEREXOperation
        Dim op0 As ZALDEREXOperation
        Dim wc As ZALDEREXWorkCenter = op.WorkCenter
        '
        Select Case ZALDEREXTask.Method
            ' "a" uses GetFitting, and "b", "c" and "d" use SelectBestMachine. Any other Method
            ' value leaves mach as Nothing, which the check below turns into a SchedulingException
            ' carrying the operation's ID property.
            Case "a"
                wc.GetFitting(op, mach, dStartTime, ind)
            Case "b", "c", "d"
                wc.SelectBestMachine(op, mach, dStartTime, ind, op0)
        End Select
        If mach Is Nothing Then
            Throw New SchedulingException("Проблем с операция " & op.OperProperties("ID"))
        End If
        ' StartTime must be set before EndTime is called below, because EndTime walks the machine
        ' calendar forward from it.
        op.StartTime = mach.GetStartTimeOnMachine(dStartTime)
        ' rebuild all scheduled opers after inserting oper
        op.SeqFlag = 2
        ' Uses the index reported by the work center. ScheduleOper2 passes -1, which
        ' GetMachineSetupTime treats as after the last scheduled entry.
        mach.AddOper(op, ind)
        MaxScheduledTime = op.EndTime(mach, -1)
        op.ParentJob.ParentTask.GlobalSchedNum -= 1
        ' SeqFlag 2 above cleared this operation as the job's active one, and setting 1 on the
        ' next unlocked operation makes that one active. When none remains, the task resets the
        ' next run's minimum start date from this job.
        op2 = GetNextAvailableOper(op)
        If op2 Is Nothing Then ' reset next start date
            ParentTask.SetNextRunMinStartDate(Me)
        Else
            op2.SeqFlag = 1
            ' The next operation's PriorCoef1 is rebuilt from its base PriorCoef0 times the task's
            ' FDueDateCoef2 for it.
            If ZALDEREXTask.Method = "c" Or ZALDEREXTask.Method = "d" Then
                op2.PriorCoef1 = op2.PriorCoef0 * ParentTask.FDueDateCoef2(op2)
            End If
        End If
    End Sub
    Public Function GetNextAvailableOper(ByVal op As ZALDEREXOperation) As ZALDEREXOperation
        ' If op is not in the list, IndexOf gives -1, so the scan starts at the first entry.
        ' Locked operations are skipped.
        Dim ind As Integer = mCurrentOperations.IndexOf(op)
        '
        For i As Integer = ind + 1 To mCurrentOperations.Count - 1
            If Not mCurrentOperations(i).Locked Then
                Return mCurrentOperations(i)
            End If
        Next i
        Return Nothing
    End Function

    Public Sub ScheduleOper2(ByVal op As ZALDEREXOperation, ByVal m As ZALDEREXMachine, ByVal StartTime As Double)
        ' Same steps as ScheduleOper after machine selection, but the caller supplies the machine
        ' and start, and the operation is added with index -1.
        Dim op2 As ZALDEREXOperation
        '
        op.StartTime = m.GetStartTimeOnMachine(StartTime)
        ' rebuild all scheduled opers after inserting oper
        op.SeqFlag = 2
        m.AddOper(op, -1)
        MaxScheduledTime = op.EndTime(m, -1)
        op.ParentJob.ParentTask.GlobalSchedNum -= 1
        op2 = GetNextAvailableOper(op)
        If op2 Is Nothing Then ' reset next start date
            ParentTask.SetNextRunMinStartDate(Me)
        Else
            op2.SeqFlag = 1
            If ZALDEREXTask.Method = "c" Then
                op2.PriorCoef1 = op2.PriorCoef0 * ParentTask.FDueDateCoef2(op2)
            End If
        End If
    End Sub
    '
    Public Function JobEndTime() As Double
        ' Reads the last operation of AllOperations, so the list must not be empty. That operation
        ' also needs a machine for EndTime.
        Return AllOperations(AllOperations.Count - 1).EndTime
    End Function
    '
    Public Function JobPossibleSchedTime(ByVal op As ZALDEREXOperation)
        Dim dMaxEndTime As Double
        '
        For Each op2 As ZALDEREXOperation In CurrentOperations
            ' Only lower-numbered operations already placed (SeqFlag 2 with a machine) count. For
            ' example, with operations 10 and 20 ending at 3.4 and 3.6 and MaxScheduledTime 3.5,
            ' operation 30 gets 3.6. Completed operations are absent from CurrentOperations and
            ' add nothing.
            If op2.OperNo < op.OperNo And op2.SeqFlag = 2 And op2.Machine IsNot Nothing Then
                dMaxEndTime = Math.Max(dMaxEndTime, op2.EndTime)
            End If
        Next op2
        Return Math.Max(MaxScheduledTime, dMaxEndTime)
    End Function
End Class
