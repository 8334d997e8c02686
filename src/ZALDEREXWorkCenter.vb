' Groups one work center's machines with the queue of operations waiting for it, and chooses which
' machine runs a queued operation and when. GetFitting, GetFitting2 and SelectBestMachine score
' candidate machines by how long the machine or the job would wait. Each may first schedule
' another queued operation, a filler, into an idle stretch through its job's ScheduleOper2 before
' returning the requested operation's start. MinStartTimeOnWC gives the earliest start across all
' machines and is the reference point for costs. CheckConcurentMachines caps how many machines may
' run the same run and operation number.
Option Compare Text
Option Explicit On
Imports RKbaseCommon.commonres

Public Class ZALDEREXWorkCenter
    Protected mstrWCID As String
    Protected mMachines As New List(Of ZALDEREXMachine)
    Protected mOperToDo As New List(Of ZALDEREXOperation)
    Protected mProperties As New RKbaseDictionary
    Protected mIsVendor As Boolean
    'to be accessed by the C# heuristic algorithm switches
    Protected mWorkLoad As Double
    Protected mWorkLoad2 As Double
    Protected mTempWorkLoad As Double
    Protected mTempWorkLoad2 As Double
    Protected mSetupTempWorkLoad As Double
    Protected mWorkLoadDetail As New Dictionary(Of Integer, Double())
    'To be accessed by Dispatch logic C#
    'declaring properties
    Public ReadOnly Property WorkLoadDetail() As Dictionary(Of Integer, Double())
        Get
            Return mWorkLoadDetail
        End Get
    End Property
    Public Property SetupTempWorkLoad() As Double
        Get
            Return mSetupTempWorkLoad
        End Get
        Set(ByVal Value As Double)
            mSetupTempWorkLoad = Value
        End Set
    End Property
    Public Property TempWorkLoad() As Double
        Get
            Return mTempWorkLoad
        End Get
        Set(ByVal Value As Double)
            mTempWorkLoad = Value
        End Set
    End Property
    Public Property TempWorkLoad2() As Double
        Get
            Return mTempWorkLoad2
        End Get
        Set(ByVal Value As Double)
            mTempWorkLoad2 = Value
        End Set
    End Property
    Public Property WorkLoad() As Double
        Get
            Return mWorkLoad
        End Get
        Set(ByVal Value As Double)
            mWorkLoad = Value
        End Set
    End Property
    Public Property WorkLoad2() As Double
        Get
            Return mWorkLoad2
        End Get
        Set(ByVal Value As Double)
            mWorkLoad2 = Value
        End Set
    End Property
    Public Property IsVendor() As Boolean
        Get
            Return mIsVendor
        End Get
        Set(ByVal value As Boolean)
            mIsVendor = value
        End Set
    End Property
    'Propertita read
    Public ReadOnly Property WCProperties() As RKbaseDictionary
        Get
            Return mProperties
        End Get
    End Property
    Public ReadOnly Property OperToDo() As List(Of ZALDEREXOperation)
        Get
            Return mOperToDo
        End Get
    End Property
    Public ReadOnly Property Machines() As List(Of ZALDEREXMachine)
        Get
            Return mMachines
        End Get
    End Property
    'propertita R/W
    Public Property WorkcenterID() As String
        Get
            Return mstrWCID
        End Get
        Set(ByVal value As String)
            mstrWCID = value
        End Set
    End Property
    'Functions
    Public Sub AddOperToDo(ByVal op As ZALDEREXOperation)
        ' Queues op and back-links it to this work center so its later placement can reach the
        ' work center's machines.
        Me.OperToDo.Add(op)
        op.WorkCenter = Me
    End Sub
    Public Function NumOfTempStoppedWUs() As Integer
        Dim Machine As ZALDEREXMachine
        Dim i As Integer
        For Each Machine In Me.Machines
            If Machine.TempStopped Then i += 1
        Next
        Return i
    End Function
    ''' <summary>
    ''' Returns the machine that becomes free earliest. On ties the first in the list wins, and with
    ''' no machines the result is Nothing.
    ''' </summary>
    Public Function GetMachine() As ZALDEREXMachine
        'Връща кодът на машината с най-малка максимална възможна дата!
        Dim Machine As ZALDEREXMachine
        Dim MinMax As Double = Double.maxvalue
        Dim LastMachine As ZALDEREXMachine = Nothing
        For Each Machine In mMachines
            If MinMax > Machine.MaxScheduledTime Then
                MinMax = Machine.MaxScheduledTime
                LastMachine = Machine
            End If
        Next
        Return LastMachine
    End Function
    ''' <summary>
    ''' Only operations with SeqFlag = 1 compete, ranked by their job's MaxScheduledTime, with the
    ''' first kept on ties. If none qualifies, MinOper keeps the caller's value and dMinStart stays
    ''' Double.MaxValue.
    ''' </summary>
    Public Sub GetEarliestPossibleOper(ByRef MinOper As ZALDEREXOperation, ByRef dMinStart As Double)
        'Връща операцията която може да започне порано от всички останали
        'както и к момента в който това е възможно
        Dim op As ZALDEREXOperation
        dMinStart = Double.MaxValue
        For Each op In mOperToDo
            If op.SeqFlag = 1 Then
                If dMinStart > op.ParentJob.MaxScheduledTime Then
                    dMinStart = op.ParentJob.MaxScheduledTime
                    MinOper = op
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Chooses a machine and start time for op. A machine offering a gap after its first scheduled
    ''' operation wins outright, as does one that frees up between 0 and MaxDelay days before op's
    ''' job is ready. Otherwise each machine gets a delay score and the lowest wins. Index is set to
    ''' -1 and never changed.
    ''' </summary>
    Public Sub GetFitting(ByVal op As ZALDEREXOperation, ByRef Machine As ZALDEREXMachine, ByRef StartTime As Double, ByRef Index As Integer)
        Dim Machine2 As ZALDEREXMachine
        Dim OptimumMachine As ZALDEREXMachine = Nothing
        Dim GapSched As Double, GapUnsched As Double
        Dim MaxDelay As Double = 30
        Dim PossibleSD As Double
        Dim dGap As Double
        Dim opFitting As ZALDEREXOperation
        Dim opOptimumFitting As ZALDEREXOperation = Nothing
        Dim TotalDelay As Double = Double.MaxValue
        Dim MinGap As Double = Double.maxvalue
        Dim MinTardiness As Double = Double.MaxValue
        Dim TempDelay As Double
        Dim dPossibleStartTime As Double
        Dim op2 As ZALDEREXOperation
        Dim InterspaceInd As Integer
        Dim OptimumGap As Double = Double.MaxValue
        Dim st22 As Double, StartTime2 As Double
        Index = -1
        For Each Machine2 In mMachines
            'if gap..
            dPossibleStartTime = Machine2.PossibleSchedTime(op, InterspaceInd, dGap)
            ' Only InterspaceInd > 0 counts here, so a gap in front of a machine's first operation
            ' is not taken this way.
            If InterspaceInd > 0 Then
                Machine = Machine2
                StartTime = dPossibleStartTime
                Return
            End If
            ' A positive MinGap means the machine would idle that long waiting for op's job; a
            ' negative one means the job would wait for the machine.
            MinGap = op.ParentJob.MaxScheduledTime - Machine2.MaxScheduledTime
            'min tardiness
            TotalDelay = Math.Abs(MinGap)
            opFitting = Nothing
            ' With a long idle gap, each other queued SeqFlag-1 operation whose job is ready
            ' earlier is tried as a filler. Its score is the idle time before and after it, damped
            ' by Min(x, 30*(1-e^-x)), plus any overrun past op's ready time. Example: MinGap is 40
            ' and a filler is ready when the machine frees and lasts 10. That leaves 30 idle,
            ' damped to just under 30, which beats 40.
            If MinGap > MaxDelay Then
                For Each op2 In Me.OperToDo
                    If op2.SeqFlag = 1 And op2 <> op Then
                        st22 = op2.ParentJob.MaxScheduledTime
                        If st22 < op.ParentJob.MaxScheduledTime Then
                            StartTime2 = Math.Max(op2.ParentJob.MaxScheduledTime, Machine2.MaxScheduledTime)
                            PossibleSD = StartTime2 + op2(Machine2)
                            GapUnsched = StartTime2 - Machine2.MaxScheduledTime + Math.Max(0, op.ParentJob.MaxScheduledTime - PossibleSD)
                            GapSched = Math.Max(0, PossibleSD - op.ParentJob.MaxScheduledTime)
                            GapUnsched = Math.Min(Math.Abs(GapUnsched), MaxDelay * (1 - Math.Exp(-GapUnsched)))

                            TempDelay = GapUnsched + GapSched

                            If TempDelay < TotalDelay Then
                                TotalDelay = TempDelay
                                opFitting = op2
                                OptimumGap = TotalDelay
                            End If
                        End If
                    End If
                Next
                If opFitting Is Nothing Then
                    ' Without a filler, the idle time itself is damped, so it approaches but never
                    ' exceeds MaxDelay.
                    TempDelay = Math.Min(MinGap, MaxDelay * (1 - Math.Exp(-MinGap)))
                Else
                    TempDelay = OptimumGap
                End If
            Else
                If MinGap > 0 And MinGap <= MaxDelay Then
                    Machine = Machine2
                    StartTime = op.ParentJob.MaxScheduledTime
                    Return
                Else
                    ' Here MinGap is zero or negative, so the score is how long the job waits for
                    ' the machine.
                    TempDelay = Math.Abs(MinGap)
                End If
            End If
            If MinTardiness > TempDelay Then
                MinTardiness = TempDelay
                opOptimumFitting = opFitting
                OptimumMachine = Machine2
            End If
        Next
        ' The chosen filler is scheduled at once, which moves OptimumMachine's MaxScheduledTime.
        ' op then starts at the later of the filler's end and its own job's ready time.
        If Not opOptimumFitting Is Nothing Then
            opOptimumFitting.ParentJob.ScheduleOper2(opOptimumFitting, OptimumMachine, Math.Max(opOptimumFitting.ParentJob.MaxScheduledTime, OptimumMachine.MaxScheduledTime))
            StartTime = Math.Max(opOptimumFitting.EndTime(OptimumMachine, -1), op.ParentJob.MaxScheduledTime)
        Else
            StartTime = Math.Max(OptimumMachine.MaxScheduledTime, op.ParentJob.MaxScheduledTime)
        End If
        Machine = OptimumMachine
    End Sub
    ''' <summary>
    ''' Makes the same choice as GetFitting except for the extra filler condition in the inner loop.
    ''' </summary>
    Public Sub GetFitting2(ByVal op As ZALDEREXOperation, ByRef Machine As ZALDEREXMachine, ByRef StartTime As Double, ByRef Index As Integer)
        Dim Machine2 As ZALDEREXMachine
        Dim OptimumMachine As ZALDEREXMachine = Nothing
        Dim GapSched As Double, GapUnsched As Double
        Dim MaxDelay As Double = 30
        Dim PossibleSD As Double
        Dim dGap As Double
        Dim opFitting As ZALDEREXOperation
        Dim opOptimumFitting As ZALDEREXOperation = Nothing
        Dim TotalDelay As Double = Double.maxvalue
        Dim MinGap As Double = Double.maxvalue
        Dim MinTardiness As Double = Double.MaxValue
        Dim TempDelay As Double
        Dim dPossibleStartTime As Double
        Dim op2 As ZALDEREXOperation
        Dim InterspaceInd As Integer
        Dim OptimumGap As Double = Double.maxvalue
        Dim st22 As Double, StartTime2 As Double
        Index = -1
        For Each Machine2 In mMachines
            'if gap..
            dPossibleStartTime = Machine2.PossibleSchedTime(op, InterspaceInd, dGap)
            If InterspaceInd > 0 Then
                Machine = Machine2
                StartTime = dPossibleStartTime
                Return
            End If
            MinGap = op.ParentJob.MaxScheduledTime - Machine2.MaxScheduledTime
            'min tardiness
            TotalDelay = Math.Abs(MinGap)
            opFitting = Nothing
            If MinGap > MaxDelay Then
                For Each op2 In Me.OperToDo
                    If op2.SeqFlag = 1 And op2 <> op Then
                        st22 = op2.ParentJob.MaxScheduledTime
                        ' A filler is also skipped when MinStartTimeOnWC shows it could start
                        ' somewhere in the work center more than 40 days before this machine
                        ' frees. This keeps operations that have an earlier slot elsewhere from
                        ' being pulled onto this machine.
                        If st22 < op.ParentJob.MaxScheduledTime AndAlso Me.MinStartTimeOnWC(op2) >= Machine2.MaxScheduledTime - 40 Then
                            StartTime2 = Math.Max(op2.ParentJob.MaxScheduledTime, Machine2.MaxScheduledTime)
                            PossibleSD = StartTime2 + op2(Machine2)
                            GapUnsched = StartTime2 - Machine2.MaxScheduledTime + Math.Max(0, op.ParentJob.MaxScheduledTime - PossibleSD)
                            GapSched = Math.Max(0, PossibleSD - op.ParentJob.MaxScheduledTime)
                            GapUnsched = Math.Min(Math.Abs(GapUnsched), MaxDelay * (1 - Math.Exp(-GapUnsched)))

                            TempDelay = GapUnsched + GapSched

                            If TempDelay < TotalDelay Then
                                TotalDelay = TempDelay
                                opFitting = op2
                                OptimumGap = TotalDelay
                            End If
                        End If
                    End If
                Next
                If opFitting Is Nothing Then
                    TempDelay = Math.Min(MinGap, MaxDelay * (1 - Math.Exp(-MinGap)))
                Else
                    TempDelay = OptimumGap
                End If
            Else
                If MinGap > 0 And MinGap <= MaxDelay Then
                    Machine = Machine2
                    StartTime = op.ParentJob.MaxScheduledTime
                    Return
                Else
                    TempDelay = Math.Abs(MinGap)
                End If
            End If
            If MinTardiness > TempDelay Then
                MinTardiness = TempDelay
                opOptimumFitting = opFitting
                OptimumMachine = Machine2
            End If
        Next
        If Not opOptimumFitting Is Nothing Then
            opOptimumFitting.ParentJob.ScheduleOper2(opOptimumFitting, OptimumMachine, Math.Max(opOptimumFitting.ParentJob.MaxScheduledTime, OptimumMachine.MaxScheduledTime))
            StartTime = Math.Max(opOptimumFitting.EndTime(OptimumMachine, -1), op.ParentJob.MaxScheduledTime)
        Else
            StartTime = Math.Max(OptimumMachine.MaxScheduledTime, op.ParentJob.MaxScheduledTime)
        End If
        Machine = OptimumMachine
    End Sub
    ''' <summary>
    ''' Gives the earliest moment op could start anywhere in the work center. For each machine it
    ''' takes the later of the machine's free time and op's snapped job-ready time, keeps the
    ''' minimum over machines, then raises it to the job's MinStartDate snapped on the winning
    ''' machine. With no machines it throws SchedulingException naming OperationDetailID and the
    ''' work center.
    ''' </summary>
    Public Function MinStartTimeOnWC(ByVal op As ZALDEREXOperation) As Double
        Dim ret As Double = Double.MaxValue
        Dim Machine As ZALDEREXMachine
        Dim RetMachine As ZALDEREXMachine = Nothing
        For Each Machine In Me.Machines
            If ret > Math.Max(Machine.MaxScheduledTime, Machine.GetStartTimeOnMachine(op.ParentJob.MaxScheduledTime)) Then
                ret = Math.Max(Machine.MaxScheduledTime, Machine.GetStartTimeOnMachine(op.ParentJob.MaxScheduledTime))
                RetMachine = Machine
            End If
        Next
        If RetMachine Is Nothing Then
            Throw New SchedulingException("Операция " & op.OperProperties("OperationDetailID") & " не можа да се планира в група " & Me.WorkcenterID)
        End If

        Return Math.Max(ret, RetMachine.GetStartTimeOnMachine(op.ParentJob.MinStartDate))

    End Function
    ''' <summary>
    ''' Picks machine, start time, gap position and optional filler for op. A vendor work center
    ''' always uses its first machine, at the later of the calendar-adjusted task start and the
    ''' job's release. Otherwise a preferred machine that is not permanently stopped is returned as
    ''' soon as the loop reaches it. Failing that, the lowest gap-weighted cost wins, with ties
    ''' going to the earlier machine.
    ''' </summary>
    Public Sub SelectBestMachine(ByVal op As ZALDEREXOperation, ByRef Machine As ZALDEREXMachine, ByRef StartTime As Double, ByRef InterspaceInd As Integer, ByRef FittingOper As ZALDEREXOperation)

        Dim m As ZALDEREXMachine
        Dim dStartTimeOnM As Double
        Dim FitOper As ZALDEREXOperation
        Dim Gap As Double
        Dim DeltaGap As Double
        Dim DeltaGap2 As Double
        Dim SchedulingCost(Machines.Count - 1) As Double
        Dim OperOutInd2 As Integer
        Dim InterspaceInd2(Machines.Count - 1) As Integer
        Dim GapInSchedCost2 As Double
        Dim StartTimeOnM As Double
        Dim StartTime2(Machines.Count - 1) As Double
        Dim StartTimeOnM2 As Double
        Dim FittingOperOnM(Machines.Count - 1) As ZALDEREXOperation
        Dim PreemptCost As Double
        Dim bcc(Machines.Count - 1) As Boolean
        Dim MaxPreemptCoeff As Double = Double.MaxValue
        Dim FittingOper2 As ZALDEREXOperation = Nothing
        Dim BestSchedCost2 As Double = Double.maxvalue
        Dim SetupTime2 As Double
        Dim CoeffGap As Double
        Dim dStartTimeOnM2 As Double
        Dim EndTime2 As Double
        Dim i As Integer
        InterspaceInd = -1
        If Not Me.IsVendor Then
            For i = 0 To Machines.Count - 1
                InterspaceInd2(i) = -1
                m = mMachines(i)
                If m.PermStopped Then Continue For
                dStartTimeOnM = m.PossibleSchedTime(op, InterspaceInd2(i), Gap)
                StartTimeOnM = Me.MinStartTimeOnWC(op)
                If op.PreferredMachineID = m.MachineID Then
                    Machine = m
                    StartTime = dStartTimeOnM
                    InterspaceInd = InterspaceInd2(i)
                    FittingOper = Nothing
                    Return
                End If
                ' Machines whose concurrency limit is reached are still costed, but the selection
                ' loop skips them.
                bcc(i) = CheckConcurentMachines(op, m)
                ' Cost is the delay over the work-center earliest start, plus op's duration, plus
                ' 3*Gap*e^-Gap, since 1-(1-e^-Gap) equals e^-Gap. That idle penalty peaks at Gap =
                ' 1 (about 1.10) and fades for both small and large gaps: 0.05 gives about 0.14
                ' and 5 about 0.10.
                SchedulingCost(i) = dStartTimeOnM - StartTimeOnM + op(m, InterspaceInd2(i)) + Gap * 3 * (1 - (1 - Math.Exp(-Gap)))
                StartTime2(i) = dStartTimeOnM
                ' Only appends that leave more than 0.05 days idle look for a filler.
                If InterspaceInd2(i) < 0 And Gap > 0.05 Then
                    MaxPreemptCoeff = Double.MaxValue
                    FittingOper2 = Nothing
                    'verification if filling gap is beneficial!
                    For Each FitOper In Me.OperToDo
                        If FitOper.SeqFlag = 1 AndAlso FitOper <> op Then
                            ' A filler must be releasable on m earlier than op. It must not be
                            ' able to start elsewhere in the work center more than 0.05 before m
                            ' frees, and it must pass the task's CheckJobOrder.
                            If FitOper.ParentJob.PossibleSchedTime(m, FitOper) < op.ParentJob.PossibleSchedTime(m, op) AndAlso Me.MinStartTimeOnWC(FitOper) >= m.MaxScheduledTime - 0.05 Then
                                If op.ParentJob.ParentTask.CheckJobOrder(FitOper) Then
                                    dStartTimeOnM2 = m.PossibleSchedTime(FitOper, OperOutInd2, GapInSchedCost2)
                                    ' StartTimeOnM2 holds the filler's end time, not its start.
                                    StartTimeOnM2 = FitOper.EndTime(m, dStartTimeOnM2, OperOutInd2)
                                    ' EndTime2 is when op can start after the filler. DeltaGap is
                                    ' the idle working time between the filler's end and that
                                    ' point, and DeltaGap2 is the working time op is pushed past
                                    ' its own possible start. The filler's cost adds both, the
                                    ' damped gap before the filler, and op's duration to the delay
                                    ' over the work-center earliest start.
                                    EndTime2 = Math.Max(StartTimeOnM2, dStartTimeOnM)
                                    DeltaGap = m.WorkingTimeOfInterval(StartTimeOnM2, EndTime2 - StartTimeOnM2)
                                    DeltaGap2 = m.WorkingTimeOfInterval(dStartTimeOnM, EndTime2 - dStartTimeOnM)
                                    PreemptCost = EndTime2 - StartTimeOnM + GapInSchedCost2 * 3 * (1 - (1 - Math.Exp(-GapInSchedCost2))) + DeltaGap * 3 * (1 - (1 - Math.Exp(-DeltaGap))) + DeltaGap2 + op(m, -1)
                                    If MaxPreemptCoeff > PreemptCost Then
                                        MaxPreemptCoeff = PreemptCost
                                        FittingOper2 = FitOper
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The filler's cost replaces the machine's plain cost only when it is cheaper.
                    If MaxPreemptCoeff < SchedulingCost(i) Then
                        SchedulingCost(i) = MaxPreemptCoeff
                        FittingOperOnM(i) = FittingOper2
                    End If
                End If
            Next
            For i = 0 To Machines.Count - 1
                If Not bcc(i) Or Machines(i).PermStopped Then Continue For
                ' Inserting into an existing gap is favoured. The cost is multiplied by 0.8 for a
                ' tight fit, rising as 1 - 0.2*e^(-0.5*slack/duration) with the slack left before
                ' the next operation. Example: slack equal to op's duration gives about 0.88, and
                ' appending uses 1.
                If InterspaceInd2(i) >= 0 Then
                    SetupTime2 = 0
                    CoeffGap = 0.8
                    If Machines(i).SchedOpers.Count - 1 > InterspaceInd2(i) Then
                        SetupTime2 = Machines(i).SchedOpers(InterspaceInd2(i) + 1).StartTime - op.EndTime(Machines(i), StartTime2(i), InterspaceInd2(i))
                    End If
                    If SetupTime2 > 0 Then
                        CoeffGap = 1 - (1 - 0.8) * (1 - (1 - Math.Exp(-0.5 * (SetupTime2 / op(Machines(i))))))
                    ElseIf SetupTime2 < 0 Then
                        MsgBox("Error")
                    End If
                Else
                    CoeffGap = 1
                End If
                If BestSchedCost2 > SchedulingCost(i) * CoeffGap Then
                    BestSchedCost2 = SchedulingCost(i) * CoeffGap
                    Machine = Machines(i)
                    InterspaceInd = InterspaceInd2(i)
                    FittingOper = FittingOperOnM(i)
                    StartTime = StartTime2(i)

                End If
            Next
            ' Scheduling the filler first moves the machine's free time, so op starts at the later
            ' of the filler's end and op's snapped job-ready time. A filler job with no remaining
            ' active operation is dropped from the task's ActiveJobs.
            If Not FittingOper Is Nothing Then
                FittingOper.ParentJob.ScheduleOper2(FittingOper, Machine, Math.Max(Machine.GetStartTimeOnMachine(FittingOper.ParentJob.MaxScheduledTime), Machine.MaxScheduledTime))
                StartTime = Math.Max(FittingOper.EndTime(Machine, -1), Machine.GetStartTimeOnMachine(op.ParentJob.MaxScheduledTime))
                If FittingOper.ParentJob.ActiveOper Is Nothing Then
                    FittingOper.ParentJob.ParentTask.ActiveJobs.Remove(FittingOper.ParentJob)
                End If

            End If
        Else
            Machine = Machines(0)
            FittingOper = Nothing
            StartTime = Math.Max(Math.Max(Machine.GetMachineStartTime(op.ParentJob.ParentTask.StartBase).ToOADate, op.ParentJob.ParentTask.StartBase.ToOADate), op.ParentJob.PossibleSchedTime(Machine, op))
        End If
    End Sub
    ''' <summary>
    ''' Once op is placed, its successor on the machine is marked FixedSetup if two things hold. Its
    ''' setup must differ from its technology setup by more than 1e-7, and it must belong to another
    ''' run or operation number.
    ''' </summary>
    Public Sub CheckNextOperation(ByVal op As ZALDEREXOperation)
        Dim opM As ZALDEREXOperation
        opM = op.Machine.GetNextOperation(op)
        If Not opM Is Nothing Then
            If Math.Abs(opM.SetupTime - opM.TechnologySetupTime) > Math.Pow(10, -7) Then
                If opM.ParentJob.RunID <> op.ParentJob.RunID Or opM.OperNo <> op.OperNo Then opM.FixedSetup = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False when op's ConcurrentMachines is positive and at least that many other machines
    ''' already hold an operation of the same run and operation number. Zero or less means no limit.
    ''' Example: with a limit of 2 and two other machines already running that pair, the result is
    ''' False.
    ''' </summary>
    Public Function CheckConcurentMachines(ByVal op As ZALDEREXOperation, ByVal m As ZALDEREXMachine) As Boolean
        Dim mach As ZALDEREXMachine
        Dim OpTemp As ZALDEREXOperation
        Dim s As Integer
        Dim opcheck As Boolean
        For Each mach In Machines
            opcheck = False
            If mach.MachineID <> m.MachineID Then
                For Each OpTemp In mach.SchedOpers
                    If op.ParentJob.RunID = OpTemp.ParentJob.RunID And op.OperNo = OpTemp.OperNo Then opcheck = True
                Next
                If opcheck Then s += 1
            End If
        Next
        If op.ConcurrentMachines > 0 And s >= op.ConcurrentMachines Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Counts scheduled operations whose job has RunID, summed over all machines, so one machine
    ''' holding three such operations adds three.
    ''' </summary>
    Private Function GetSchedMachinesForRun(ByVal RunID As Integer) As Integer
        Dim Machine As ZALDEREXMachine
        Dim Operat As ZALDEREXOperation
        Dim cnt As Integer
        For Each Machine In Machines
            For Each Operat In Machine.SchedOpers
                If Operat.ParentJob.RunID = RunID Then cnt += 1
            Next
        Next
        Return cnt
    End Function
End Class
