' Models one machine's schedule on a work calendar. The calendar is two parallel, sorted lists of
' interval start and end hours, and times are handled as OLE Automation day numbers.
' GetMachineStartTime maps any moment to a working interval by binary search over the end hours.
' GetStartTimeOnMachine, WorkingTimeOfInterval and GetStartTimeOfWorkInterval build on it to snap
' times into working time and to measure or step over working time. PossibleSchedTime searches the
' ordered scheduled-operation list for a fitting gap or the tail, and AddOper inserts there while
' refreshing the setup times of the operations that follow.
Option Compare Text
Option Explicit On
Imports RKbaseCommon.CommonRes

Public Class ZALDEREXMachine
    Protected mstrMachID As String
    Protected mstrWCID As String
    Protected mSchedOpers As New List(Of ZALDEREXOperation)
    Protected mCompletedOpers As New List(Of ZALDEREXOperation)
    ''' <summary>
    ''' mStartHours(k) and mEndHours(k) together form the k-th working interval. Both lists must
    ''' stay sorted and equally long, because lookups binary-search mEndHours and then read
    ''' mStartHours at the same index.
    ''' </summary>
    Protected mStartHours As New List(Of DateTime) 'no break start hours
    Protected mEndHours As New List(Of DateTime) 'no break end hours
    Protected mProperties As New RKbaseDictionary 'machine properties dictionary
    ''' <summary>
    ''' Supplies StartBase, the floor below which MaxScheduledTime, GetStartTimeOnMachine and
    ''' PossibleSchedTime never place anything.
    ''' </summary>
    Protected mParentTask As ZALDEREXTask 'parent solution
    'added for SchedulerGenetic
    Protected miIndex As Integer
    Protected mTempStopped As Boolean
    Protected mCapacity As Double = 1
    Protected mPermStopped As Boolean
    'precustomized functionality
    Public Property Capacity() As Double
        Get
            Return mCapacity
        End Get
        Set(ByVal value As Double)
            mCapacity = value
        End Set
    End Property
    Public Property TempStopped() As Boolean
        Get
            Return mTempStopped
        End Get
        Set(ByVal value As Boolean)
            mTempStopped = value
        End Set
    End Property
    Public Property PermStopped() As Boolean
        Get
            Return mPermStopped
        End Get
        Set(ByVal value As Boolean)
            mPermStopped = value
        End Set
    End Property
    Public Property Index() As Integer
        Get
            Return miIndex
        End Get
        Set(ByVal value As Integer)
            miIndex = value
        End Set
    End Property
    Sub New(ByVal Task As ZALDEREXTask)
        mParentTask = Task
        mCapacity = 1
    End Sub
    'Readonly
    Public ReadOnly Property MachineProperties() As RKbaseDictionary
        Get
            Return mProperties
        End Get
    End Property
    Public ReadOnly Property StartHours() As List(Of DateTime)
        Get
            Return mStartHours
        End Get
    End Property
    Public ReadOnly Property EndHours() As List(Of DateTime)
        Get
            Return mEndHours
        End Get
    End Property
    Public ReadOnly Property SchedOpers() As List(Of ZALDEREXOperation)
        Get
            Return mSchedOpers
        End Get
    End Property
    Public ReadOnly Property CompletedOpers() As List(Of ZALDEREXOperation)
        Get
            Return mCompletedOpers
        End Get
    End Property
    'R/W
    Public Property WorkcenterID() As String
        Get
            Return mstrWCID
        End Get
        Set(ByVal value As String)
            mstrWCID = value
        End Set
    End Property
    Public Property MachineID() As String
        Get
            Return mstrMachID
        End Get
        Set(ByVal value As String)
            mstrMachID = value
        End Set
    End Property
    ''' <summary>
    ''' Gives the earliest moment the machine is free for an operation appended at the end. That is
    ''' the last scheduled operation's end plus three minutes (1/24/60*3 of a day), snapped into
    ''' working time. With nothing scheduled it is the later of the task StartBase and the calendar
    ''' start found for it. It relies on mSchedOpers being in time order.
    ''' </summary>
    Public ReadOnly Property MaxScheduledTime() As Double
        Get
            Dim LastOper As ZALDEREXOperation = Nothing
            If mSchedOpers.Count > 0 Then
                LastOper = mSchedOpers.Item(mSchedOpers.Count - 1)
                Return GetStartTimeOnMachine(LastOper.EndTime(Me, -1) + 1 / 24 / 60 * 3)
            Else
                Return Math.Max(GetMachineStartTime(mParentTask.StartBase).ToOADate, mParentTask.StartBase.ToOADate)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the start of the working interval that contains StartBase, or of the next interval
    ''' if StartBase falls in a break, and writes that interval's index to Ind. The result can lie
    ''' before StartBase, so callers take a Math.Max with the original time. An empty calendar shows
    ''' a message box and throws SchedulingException, and running past the last interval also
    ''' throws.
    ''' </summary>
    Public Function GetMachineStartTime(ByVal StartBase As Date, Optional ByRef Ind As Integer = -1) As Date
        Dim idx As Integer
        If mEndHours.count = 0 Or mStartHours.Count = 0 Then
            MsgBox("WorkCalendar for Machine " & Me.MachineID & " is empty!")
            Throw New SchedulingException
        End If
        'специален случай
        idx = mEndHours.BinarySearch(StartBase)
        If idx >= 0 Then
            Ind = idx + 1
            If Ind > mStartHours.Count - 1 Then Throw New SchedulingException("Work Calendar for Machine # " & Me.MachineID & " is too short")
            Return mStartHours(idx + 1)
        Else
            ' Now idx is the first interval ending after StartBase. For 12:30 that is index 1, and
            ' 12:30 lies between end(0)=12:00 and start(1)=13:00, so the result is 13:00. For
            ' 14:00 the containing interval's start, 13:00, is returned.
            idx = Not idx
            Ind = idx
            'start base is before the first interval
            If idx = 0 Then Return mStartHours(idx)
            'на края на календара сме!
            If idx > mStartHours.Count - 1 Then
                Throw New SchedulingException("Work Calendar for Machine # " & Me.MachineID & " is too short")
            End If
            If StartBase >= mStartHours(idx) And StartBase <= mEndHours(idx) Then
                Return mStartHours(idx)
            ElseIf StartBase <= mStartHours(idx) And StartBase >= mEndHours(idx - 1) Then
                Return mStartHours(idx)
            Else
                Return Date.MinValue
            End If
        End If
    End Function
    ''' <summary>
    ''' Snaps StartBase forward into working time without going below the task's own earliest start.
    ''' The result is the largest of three values: the calendar start for StartBase, StartBase
    ''' itself, and the calendar-adjusted task StartBase.
    ''' </summary>
    Public Function GetStartTimeOnMachine(ByVal StartBase As Double) As Double
        'Календарът на машината не може да започне после от timebase на операцията!
        Dim Ind As Integer
        Dim CalendarStartDate As Double
        CalendarStartDate = GetMachineStartTime(Date.FromOADate(StartBase), Ind).ToOADate
        Return Math.Max(Math.Max(CalendarStartDate, StartBase), Math.Max(GetMachineStartTime(mParentTask.StartBase).ToOADate, mParentTask.StartBase.ToOADate))
    End Function
    ''' <summary>
    ''' Finds op's earliest start on this machine. Index receives the position of the scheduled
    ''' operation that op fits in front of, or -1 to append. Gap receives the working time the
    ''' machine would idle waiting for op's job. Each pass tests the window from the later of the
    ''' machine-free time and the job's release up to the next scheduled start against op's
    ''' duration.
    ''' </summary>
    Public Function PossibleSchedTime(ByVal op As ZALDEREXOperation, ByRef Index As Integer, ByRef Gap As Double) As Double
        Dim PrevOper As ZALDEREXOperation
        Dim i As Integer
        Dim OperDur As Double
        Dim PrevoperReleaseTime As Double
        Dim ret As Double
        Dim DumInd As Integer
        ret = Math.Max(GetMachineStartTime(mParentTask.StartBase, DumInd).ToOADate, mParentTask.StartBase.ToOADate)
        Index = -1
        For i = 0 To SchedOpers.Count - 1
            PrevOper = SchedOpers.Item(i)
            ' The release time depends only on op and this machine, not on i, so it is the same on
            ' every pass.
            PrevoperReleaseTime = op.ParentJob.PossibleSchedTime(Me, op)
            OperDur = op(Me, i)
            ' Only calendar working time is counted, so a window spanning a break still fits if
            ' its working part is long enough.
            If WorkingTimeOfInterval(Math.Max(ret, PrevoperReleaseTime), PrevOper.StartTime - Math.Max(ret, PrevoperReleaseTime)) >= OperDur Then
                Index = i
                Gap = Math.Max(0, WorkingTimeOfInterval(ret, PrevoperReleaseTime - ret))
                Return Math.Max(ret, op.ParentJob.PossibleSchedTime(Me, op))
            End If
            ' The next window opens three minutes after this operation ends, snapped into working
            ' time, the same way MaxScheduledTime does it.
            ret = GetStartTimeOnMachine(PrevOper.EndTime(Me, -1) + 1 / 24 / 60 * 3)
        Next
        ' No gap fitted, so op goes after the last operation. WorkingTimeOfInterval returns a
        ' non-positive interval unchanged, and Math.Max(0, ...) turns an already-released job into
        ' zero idle time.
        Gap = Math.Max(0, WorkingTimeOfInterval(Me.MaxScheduledTime, op.ParentJob.PossibleSchedTime(Me, op) - Me.MaxScheduledTime))
        Return Math.Max(Me.MaxScheduledTime, op.ParentJob.PossibleSchedTime(Me, op))
    End Function
    ''' <summary>
    ''' Measures how much of [StartTime, StartTime+Interval] lies inside working intervals.
    ''' InternalPeriod is the calendar time still to cover; each pass removes the break since the
    ''' previous end (held in RealIntervalDuration), then the interval, adding its full or partial
    ''' length. Example on 8:00-12:00 and 13:00-17:00, from 11:00 for 3 hours: one hour until noon,
    ''' a one-hour break, one more hour to 14:00, giving 2 hours.
    ''' </summary>
    Public Function WorkingTimeOfInterval(ByVal StartTime As Double, ByVal Interval As Double) As Double
        Dim RealStartDate As Double = 0
        Dim ind As Integer, i As Integer
        Dim InternalPeriod As Double
        Dim RealIntervalDuration As Double = Double.MaxValue
        Dim RealIntervalWorkingDuration As Double
        ' Non-positive intervals, negatives included, are returned unchanged, so callers clamp the
        ' result.
        If Interval <= 0 Then Return Interval
        InternalPeriod = Interval
        RealStartDate = Math.Max(GetMachineStartTime(Date.FromOADate(StartTime), ind).ToOADate, StartTime)
        InternalPeriod -= RealStartDate - StartTime
        i = ind
        Do While InternalPeriod > 0
            If i > ind Then
                RealStartDate = mStartHours(i).ToOADate
                InternalPeriod -= RealStartDate - RealIntervalDuration
                If InternalPeriod <= 0 Then Exit Do
            End If
            RealIntervalDuration = mEndHours(i).ToOADate
            InternalPeriod -= RealIntervalDuration - RealStartDate
            RealIntervalWorkingDuration += IIf(InternalPeriod >= 0, RealIntervalDuration - RealStartDate, RealIntervalDuration - RealStartDate + InternalPeriod)
            i += 1
        Loop
        Return RealIntervalWorkingDuration
    End Function
    ''' <summary>
    ''' Steps from StartTime through Interval of working time and returns the calendar moment
    ''' reached, counting breaks as elapsed time. Example: 2 hours from 11:00 on the 8:00-12:00 and
    ''' 13:00-17:00 calendar adds one worked hour, one break hour and one more worked hour,
    ''' returning 14:00. A negative Interval walks earlier intervals, entering them at their end
    ''' hours, and stops once the index drops below zero.
    ''' </summary>
    Public Function GetStartTimeOfWorkInterval(ByVal StartTime As Double, ByVal Interval As Double) As Double
        'Връща стартовата дата на интервала с дадена продължителност!
        Dim RealStartDate As Double = 0
        Dim ind As Integer, i As Integer
        Dim InternalPeriod As Double
        Dim RealIntervalDuration As Double = Double.MaxValue
        Dim RealIntervalWorkingDuration As Double
        Dim Sign As Integer = 1
        If Interval < 0 Then Sign = -1
        InternalPeriod = Math.Abs(Interval)
        RealStartDate = Math.Max(GetMachineStartTime(Date.FromOADate(StartTime), ind).ToOADate, StartTime)
        ' Time skipped from StartTime to the start of working time counts as elapsed on forward
        ' steps.
        If Interval > 0 Then RealIntervalWorkingDuration = RealStartDate - StartTime
        i = ind
        Do While InternalPeriod > 0 And i >= 0
            If i <> ind Then
                If Sign > 0 Then RealStartDate = mStartHours(i).ToOADate Else RealStartDate = mEndHours(i).ToOADate
                RealIntervalWorkingDuration += Sign * (RealStartDate - RealIntervalDuration)
            End If
            If Sign > 0 Then RealIntervalDuration = mEndHours(i).ToOADate Else RealIntervalDuration = mStartHours(i).ToOADate
            InternalPeriod -= Sign * (RealIntervalDuration - RealStartDate)
            RealIntervalWorkingDuration += IIf(InternalPeriod >= 0, Sign * (RealIntervalDuration - RealStartDate), Sign * (RealIntervalDuration - RealStartDate) + InternalPeriod)
            i += Sign
        Loop
        Return StartTime + RealIntervalWorkingDuration * Sign
    End Function
    ''' <summary>
    ''' Binds op to this machine and inserts it into the schedule. Without Index, an op with a
    ''' positive StartTime goes before the first operation starting strictly later, so equal starts
    ''' go after; an op without a StartTime is appended. Setup time depends on the preceding
    ''' operation, so every later operation's setup is recomputed, and any whose setup grew by more
    ''' than 1e-9 is marked FixedSetup.
    ''' </summary>
    Public Sub AddOper(ByVal op As ZALDEREXOperation, Optional ByVal Index As Integer = -1)
        Dim i As Integer
        Dim OperOnMachine As ZALDEREXOperation
        Dim j As Integer
        Dim newSetupTime As Double
        op.MachineID = mstrMachID
        op.Machine = Me
        If Index = -1 Then
            If op.StartTime > 0 Then
                For i = 0 To SchedOpers.Count - 1
                    If op.StartTime < mSchedOpers.Item(i).StartTime Then Exit For
                Next
                Me.mSchedOpers.Insert(i, op)
                op.SetupTime = op.GetMachineSetupTime(Me, i)
                For j = i + 1 To mSchedOpers.Count - 1
                    OperOnMachine = mSchedOpers.Item(j)
                    newSetupTime = OperOnMachine.GetMachineSetupTime(Me, j)
                    If newSetupTime - OperOnMachine.SetupTime > 10 ^ -9 Then OperOnMachine.FixedSetup = True
                    OperOnMachine.SetupTime = newSetupTime
                Next
            Else
                mSchedOpers.Add(op)
                op.SetupTime = op.GetMachineSetupTime(Me, mSchedOpers.Count - 1)
            End If
        Else
            mSchedOpers.Insert(Index, op)
            op.SetupTime = op.GetMachineSetupTime(Me, Index)
            For j = Index + 1 To mSchedOpers.Count - 1
                OperOnMachine = mSchedOpers.Item(j)
                newSetupTime = OperOnMachine.GetMachineSetupTime(Me, j)
                If newSetupTime - OperOnMachine.SetupTime > 10 ^ -9 Then OperOnMachine.FixedSetup = True
                OperOnMachine.SetupTime = newSetupTime
            Next
        End If
    End Sub
    ''' <summary>
    ''' Orders the completed list the same way AddOper orders the schedule, but recalculates no
    ''' setup times.
    ''' </summary>
    Public Sub AddCompletedOper(ByVal op As ZALDEREXOperation, Optional ByVal Index As Integer = -1)
        Dim i As Integer
        Dim OperOnMachine As ZALDEREXOperation
        Dim j As Integer
        op.MachineID = mstrMachID
        op.Machine = Me
        If Index = -1 Then
            If op.StartTime > 0 Then
                For i = 0 To CompletedOpers.Count - 1
                    If op.StartTime < mCompletedOpers.Item(i).StartTime Then Exit For
                Next
                Me.mCompletedOpers.Insert(i, op)
            Else
                mCompletedOpers.Add(op)
            End If
        Else
            mCompletedOpers.Insert(Index, op)
            For j = Index To mCompletedOpers.Count - 1
                OperOnMachine = mCompletedOpers.Item(j)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Inserts op before the first scheduled operation whose OrderOnMachine exceeds i, appending
    ''' otherwise, so ties go after existing ones. Unlike AddOper, it sets neither op.Machine,
    ''' op.MachineID nor setup times.
    ''' </summary>
    Public Sub AddLoadedOper(ByVal op As ZALDEREXOperation, ByVal i As Integer)
        Dim j As Integer
        Dim bInserted As Boolean
        For j = 0 To Me.SchedOpers.Count - 1
            If Me.SchedOpers(j).OperProperties("OrderOnMachine") > i Then
                Me.SchedOpers.Insert(j, op)
                bInserted = True
                Exit For
            End If
        Next
        If Not bInserted Then Me.SchedOpers.Add(op)
    End Sub
    ''' <summary>
    ''' Locates op by JobID and OperNo and returns the operation scheduled right after it. Returns
    ''' Nothing if op is last or not on this machine.
    ''' </summary>
    Public Function GetNextOperation(ByVal op As ZALDEREXOperation) As ZALDEREXOperation
        Dim opMach As ZALDEREXOperation
        Dim j As Integer
        For j = 0 To mSchedOpers.Count - 1
            opMach = mSchedOpers.Item(j)
            If opMach.JobID = op.JobID And opMach.OperNo = op.OperNo Then
                If j < mSchedOpers.Count - 1 Then Return mSchedOpers.Item(j + 1)
            End If
        Next
        Return Nothing
    End Function
End Class
