Imports CustCommon

' The finite-capacity scheduler (ZALDEREX*) on machines working 08-12 and 13-17 from 4 March 2024.
Public Class SchedulingTests
    Private Shared ReadOnly Day As Date = #2024-03-04#

    Private Shared Function At(d As Integer, h As Double) As Double
        Return Day.AddDays(d).AddHours(h).ToOADate()
    End Function

    Private Shared Function Machine(task As ZALDEREXTask, wc As ZALDEREXWorkCenter, id As String) As ZALDEREXMachine
        Dim m As New ZALDEREXMachine(task) With {.MachineID = id}
        For d = 0 To 4
            m.StartHours.AddRange({Day.AddDays(d).AddHours(8), Day.AddDays(d).AddHours(13)})
            m.EndHours.AddRange({Day.AddDays(d).AddHours(12), Day.AddDays(d).AddHours(17)})
        Next
        wc.Machines.Add(m)
        Return m
    End Function

    ' A job of operations with the given processing and setup hours, its first operation active.
    Private Shared Function Job(task As ZALDEREXTask, wc As ZALDEREXWorkCenter, id As Integer, ParamArray hours As Double()()) As ZALDEREXJob
        Dim j As New ZALDEREXJob(id) With {.ParentTask = task, .RunID = id}
        j.JobProperties("ComponentFinish") = "P" & id
        For i = 0 To hours.Length - 1
            Dim op As New ZALDEREXOperation(id, i + 1, wc.WorkcenterID) With {.ParentJob = j, .ProcessingTime = hours(i)(0) / 24, .TechnologySetupTime = hours(i)(1) / 24}
            op.OperProperties("ID") = id * 10 + i
            op.OperProperties("OperationID") = i
            j.AllOperations.Add(op)
            j.CurrentOperations.Add(op)
            wc.AddOperToDo(op)
        Next
        j.CurrentOperations(0).SeqFlag = 1
        task.ActiveJobs.Add(j)
        task.GlobalSchedNum += hours.Length
        Return j
    End Function

    <Fact>
    Public Sub FirstFitPlacesTheOperationsInWorkingTimeAndReleasesTheWaitingJob()
        ZALDEREXTask.Method = "a"
        Dim task As New ZALDEREXTask With {.StartBase = Day.AddHours(7)}
        Dim wc As New ZALDEREXWorkCenter With {.WorkcenterID = "WC"}
        Dim m1 = Machine(task, wc, "M1"), m2 = Machine(task, wc, "M2")
        Dim j1 = Job(task, wc, 1, {5, 1}, {2, 0})
        Dim j2 = Job(task, wc, 2, {1, 0})
        j1.Succcessors.Add(j2) : j2.Predecessors.Add(j1)
        j2.ActiveOper = Nothing : task.ActiveJobs.Remove(j2)
        Dim op1 = j1.AllOperations(0), op2 = j1.AllOperations(1)
        j1.ScheduleOper(op1)
        ' 1 h setup and 5 h work from 08:00 across the lunch break end at 15:00
        Assert.Same(m1, op1.Machine)
        Assert.Equal({At(0, 8), At(0, 15)}, {op1.StartTime, op1.EndTime()}, New DoubleEq())
        Assert.Same(op2, j1.ActiveOper)
        ' the idle machine is taken from the time the job is ready
        j1.ScheduleOper(op2)
        Assert.Same(m2, op2.Machine)
        Assert.Equal({At(0, 15), At(0, 17)}, {op2.StartTime, op2.EndTime()}, New DoubleEq())
        Assert.Equal(1, task.GlobalSchedNum)
        Assert.True(j1.IsScheduled())
        ' the job waiting on the finished one is active, not before its end
        Assert.Equal({j2}, task.ActiveJobs)
        Assert.Equal(At(0, 17), j2.MinStartDate, 6)
        Assert.Same(j2.AllOperations(0), j2.ActiveOper)
    End Sub

    <Fact>
    Public Sub BestMachineWeighsLatenessAndSetupAndAWorkCenterWithoutMachinesFails()
        ZALDEREXTask.Method = "b"
        Dim task As New ZALDEREXTask With {.StartBase = Day.AddHours(8)}
        Dim wc As New ZALDEREXWorkCenter With {.WorkcenterID = "WC"}
        Dim m1 = Machine(task, wc, "M1"), m2 = Machine(task, wc, "M2")
        Dim j1 = Job(task, wc, 1, {3, 1})
        Dim j2 = Job(task, wc, 2, {2, 1})
        Dim j3 = Job(task, wc, 3, {2, 1})
        j1.ScheduleOper(j1.AllOperations(0))
        j2.ScheduleOper(j2.AllOperations(0))
        Assert.Equal({"M1", "M2"}, {j1.AllOperations(0).MachineID, j2.AllOperations(0).MachineID})
        ' M2 frees first (11:03); a job that may start only tomorrow starts then on the machine
        j3.MinStartDate = At(1, 9)
        j3.ScheduleOper(j3.AllOperations(0))
        Assert.Equal(At(1, 9), j3.AllOperations(0).StartTime, 6)
        Assert.Equal(0, task.GlobalSchedNum)
        ZALDEREXTask.Method = "a"
        Dim empty As New ZALDEREXWorkCenter With {.WorkcenterID = "NONE"}
        Dim j4 = Job(task, empty, 4, {1, 0})
        ZALDEREXTask.Method = "b"
        Assert.Throws(Of SchedulingException)(Sub() j4.ScheduleOper(j4.AllOperations(0)))
        Assert.Throws(Of ArgumentException)(Sub() ZALDEREXTask.Method = "x")
        ZALDEREXTask.Method = "a"
    End Sub

    ' Working time in a span and the time reached after some working time, from the lunch break or a shift's end.
    <Fact>
    Public Sub WorkingTimeSkipsTheBreaksAroundAStartOrAnEndOutsideTheShift()
        Dim task As New ZALDEREXTask With {.StartBase = Day}
        Dim m = Machine(task, New ZALDEREXWorkCenter With {.WorkcenterID = "WC"}, "M")
        ' 12:30-14:30 holds 1.5 working hours, 11:00-12:30 one
        Assert.Equal({1.5 / 24, 1 / 24}, {m.WorkingTimeOfInterval(At(0, 12.5), 2 / 24), m.WorkingTimeOfInterval(At(0, 11), 1.5 / 24)}, New DoubleEq())
        ' an hour's work from 12:30 ends at 14:00, from the day's end at 09:00 the next day
        Assert.Equal({At(0, 14), At(1, 9)}, {m.GetStartTimeOfWorkInterval(At(0, 12.5), 1 / 24), m.GetStartTimeOfWorkInterval(At(0, 17), 1 / 24)}, New DoubleEq())
        ' an operation of two hours started in the lunch break ends at 15:00
        Dim op = Job(task, New ZALDEREXWorkCenter With {.WorkcenterID = "WC"}, 1, {2, 0}).AllOperations(0)
        op.StartTime = At(0, 12.5)
        Assert.Equal({At(0, 15), At(0, 15)}, {op.EndTime(m, -1), op.EndTime(m, At(0, 12.5), -1)}, New DoubleEq())
    End Sub

    Private Class DoubleEq
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(x As Double, y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Math.Abs(x - y) < 0.000001
        End Function
        Public Overloads Function GetHashCode(obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            Return 0
        End Function
    End Class
End Class
