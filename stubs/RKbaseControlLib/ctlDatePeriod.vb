' Stand-in for the ERP's period control (RKbaseControlLib.ctlDatePeriod): a WinForms UserControl with a
' "from" and a "to" date picker (only "from" in the single-date mode). Init sets a named period: "td" today,
' "yd" yesterday, "tw" this week, "tm" this month, "lm" last month, "tq" this quarter, "ty" this year,
' "ly" last year, on the dates the caller has not given.
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class ctlDatePeriod
        Inherits UserControl

        Public Enum DisplayModeEnum
            DateRange = 0
            SingleDate = 1
        End Enum

        Public Event PeriodChanged As EventHandler

        Private ReadOnly dtFrom As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
        Private ReadOnly dtTo As New DateTimePicker With {.Format = DateTimePickerFormat.Short}
        Private mDisplayMode As DisplayModeEnum = DisplayModeEnum.DateRange
        Private mFromGiven, mToGiven As Boolean

        Public Property WaitForDateToChange As Boolean

        Public Sub New()
            Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}
            panel.Controls.Add(dtFrom)
            panel.Controls.Add(dtTo)
            Controls.Add(panel)
            Size = New Size(240, 28)
            AddHandler dtFrom.ValueChanged, Sub() RaiseEvent PeriodChanged(Me, EventArgs.Empty)
            AddHandler dtTo.ValueChanged, Sub() RaiseEvent PeriodChanged(Me, EventArgs.Empty)
        End Sub

        Public Property DisplayMode As DisplayModeEnum
            Get
                Return mDisplayMode
            End Get
            Set(ByVal value As DisplayModeEnum)
                mDisplayMode = value
                dtTo.Visible = value = DisplayModeEnum.DateRange
            End Set
        End Property

        ''' <summary>The width of each date picker.</summary>
        Public Property PeriodControlWidth As Integer
            Get
                Return dtFrom.Width
            End Get
            Set(ByVal value As Integer)
                dtFrom.Width = value
                dtTo.Width = value
            End Set
        End Property

        Public Property DateFrom As Date
            Get
                Return dtFrom.Value.Date
            End Get
            Set(ByVal value As Date)
                dtFrom.Value = value
                mFromGiven = True
            End Set
        End Property

        ''' <summary>The last day of the period (the "from" date in the single-date mode).</summary>
        Public Property DateTo As Date
            Get
                Return If(mDisplayMode = DisplayModeEnum.DateRange, dtTo.Value.Date, dtFrom.Value.Date)
            End Get
            Set(ByVal value As Date)
                dtTo.Value = value
                mToGiven = True
            End Set
        End Property

        Public Sub Init(ByVal period As String)
            Dim today = Date.Today
            Dim first As Date = today, last As Date = today
            Select Case If(period, "").Trim().ToLowerInvariant()
                Case "yd"
                    first = today.AddDays(-1) : last = first
                Case "tw"
                    first = today.AddDays(-((CInt(today.DayOfWeek) + 6) Mod 7)) : last = first.AddDays(6)
                Case "tm"
                    first = New Date(today.Year, today.Month, 1) : last = first.AddMonths(1).AddDays(-1)
                Case "lm"
                    first = New Date(today.Year, today.Month, 1).AddMonths(-1) : last = first.AddMonths(1).AddDays(-1)
                Case "tq"
                    first = New Date(today.Year, ((today.Month - 1) \ 3) * 3 + 1, 1) : last = first.AddMonths(3).AddDays(-1)
                Case "ty"
                    first = New Date(today.Year, 1, 1) : last = New Date(today.Year, 12, 31)
                Case "ly"
                    first = New Date(today.Year - 1, 1, 1) : last = New Date(today.Year - 1, 12, 31)
            End Select
            If Not mFromGiven Then dtFrom.Value = first
            If Not mToGiven Then dtTo.Value = last
        End Sub

    End Class

End Namespace
