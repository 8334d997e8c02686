Option Compare Text

Imports RKbaseCommon.CommonRes

''' <summary>
''' The scheduling task ("solution") the jobs, machines and operations belong to: the scheduling
''' method, the horizon start, the count of operations still to place, the jobs with an active
''' operation, and the rules the work centers ask it for (job order, due-date weight, release of the
''' jobs that wait on a finished one). Times are OLE Automation dates held as Double, 1.0 is one day.
''' </summary>
Public Class ZALDEREXTask
    Protected Shared mstrMethod As String = "a"
    Protected mStartBase As Date = Date.Now
    Protected miGlobalSchedNum As Integer
    Protected mMarkToRecalc As Boolean
    Protected mActiveJobs As New List(Of ZALDEREXJob)
    '
    ''' <summary>
    ''' "a" places an operation by first fit with gap filling (ZALDEREXWorkCenter.GetFitting); "b", "c"
    ''' and "d" by the cheapest machine (SelectBestMachine), "c" and "d" also re-weighting the next
    ''' operation's priority by its due date. Any other value is refused.
    ''' </summary>
    Public Shared Property Method() As String
        Get
            Return mstrMethod
        End Get
        Set(ByVal value As String)
            Select Case value
                Case "a", "b", "c", "d"
                    mstrMethod = value.ToLowerInvariant()
                Case Else
                    Throw New ArgumentException("Scheduling method must be a, b, c or d: " & value)
            End Select
        End Set
    End Property
    '
    ''' <summary>Start of the scheduling horizon: nothing is placed before it.</summary>
    Public Property StartBase() As Date
        Get
            Return mStartBase
        End Get
        Set(ByVal value As Date)
            mStartBase = value
        End Set
    End Property
    '
    ''' <summary>Operations still to place; each scheduled operation takes one off.</summary>
    Public Property GlobalSchedNum() As Integer
        Get
            Return miGlobalSchedNum
        End Get
        Set(ByVal value As Integer)
            miGlobalSchedNum = value
        End Set
    End Property
    '
    ''' <summary>Set when a placed operation's setup became fixed, so the sequences need recalculating.</summary>
    Public Property MarkToRecalc() As Boolean
        Get
            Return mMarkToRecalc
        End Get
        Set(ByVal value As Boolean)
            mMarkToRecalc = value
        End Set
    End Property
    '
    ''' <summary>Jobs that have an operation waiting to be placed.</summary>
    Public ReadOnly Property ActiveJobs() As List(Of ZALDEREXJob)
        Get
            Return mActiveJobs
        End Get
    End Property
    '
    ''' <summary>
    ''' Called when job has no operation left to place: it leaves the active jobs, every job waiting on
    ''' it (Succcessors) may start no earlier than its end, and a waiting job whose predecessors are now
    ''' all placed gets its first free operation active (its priority re-weighted for methods c and d)
    ''' and joins the active jobs.
    ''' </summary>
    Public Sub SetNextRunMinStartDate(ByVal job As ZALDEREXJob)
        Dim op As ZALDEREXOperation
        '
        mActiveJobs.Remove(job)
        For Each nextJob As ZALDEREXJob In job.Succcessors
            nextJob.MinStartDate = Math.Max(nextJob.MinStartDate, job.MaxScheduledTime)
            If mActiveJobs.Contains(nextJob) OrElse nextJob.ActiveOper IsNot Nothing Then Continue For
            If Not PredecessorsPlaced(nextJob) Then Continue For
            op = nextJob.GetNextAvailableOper(Nothing)
            If op Is Nothing OrElse op.SeqFlag = 2 Then Continue For
            op.SeqFlag = 1
            If Method = "c" Or Method = "d" Then
                op.PriorCoef1 = op.PriorCoef0 * FDueDateCoef2(op)
            End If
            mActiveJobs.Add(nextJob)
        Next nextJob
    End Sub
    '
    ''' <summary>
    ''' Due-date weight of op's priority, between 1 and 2: 1 + 1 / (1 + e^slack), where slack (days) is
    ''' the job's due date less the time op can start and less the work still to do on the job from op
    ''' on (processing plus technology setup). Example: slack 0 gives 1.5, three days late about 1.95,
    ''' three days to spare about 1.05. A job without a due date weighs 1.
    ''' </summary>
    Public Function FDueDateCoef2(ByVal op As ZALDEREXOperation) As Double
        Dim job As ZALDEREXJob = op.ParentJob
        Dim dReady As Double
        Dim dRemaining As Double
        Dim dSlack As Double
        '
        If job.DueDate <= 0 Then Return 1
        dReady = Math.Max(Math.Max(CDbl(job.JobPossibleSchedTime(op)), job.MinStartDate), mStartBase.ToOADate)
        For Each op2 As ZALDEREXOperation In job.CurrentOperations
            If op2.OperNo >= op.OperNo And op2.SeqFlag <> 2 Then
                dRemaining += op2.ProcessingTime + op2.TechnologySetupTime
            End If
        Next op2
        dSlack = job.DueDate - dReady - dRemaining
        Return 1 + 1 / (1 + Math.Exp(dSlack))
    End Function
    '
    ''' <summary>
    ''' Whether op may be placed now, ahead of its turn, to fill idle time: its job must be active, op
    ''' must be the job's active operation, and every job it waits on must be placed completely.
    ''' </summary>
    Public Function CheckJobOrder(ByVal op As ZALDEREXOperation) As Boolean
        Dim job As ZALDEREXJob = op.ParentJob
        '
        If job Is Nothing OrElse Not mActiveJobs.Contains(job) Then Return False
        If job.ActiveOper IsNot op Then Return False
        Return PredecessorsPlaced(job)
    End Function
    '
    ' True when every current operation of every predecessor job is placed or locked (SeqFlag 2).
    Private Function PredecessorsPlaced(ByVal job As ZALDEREXJob) As Boolean
        For Each prevJob As ZALDEREXJob In job.Predecessors
            For Each op As ZALDEREXOperation In prevJob.CurrentOperations
                If op.SeqFlag <> 2 Then Return False
            Next op
        Next prevJob
        Return True
    End Function
End Class
