' Stand-in for what the ERP hands a grid action (RKbaseCommon.ActionData): the grid's rows as a DataView, the
' selected rows, the current row, the action's parameters and the grid's filters.
Namespace RKbaseCommon

    Public Class ActionData
        Public Property Data As DataView
        Public Property SelectedRows As New List(Of DataRowView)
        Public Property CurrentRow As DataRowView
        Public Property Parameters As New List(Of Parameter)
        Public Property Filters As New Dictionary(Of String, Object)

        Public Sub New()
        End Sub

        ''' <summary>All rows of the view, every one selected, the first current.</summary>
        Public Sub New(ByVal view As DataView)
            Data = view
            SelectedRows = view.Cast(Of DataRowView).ToList()
            CurrentRow = SelectedRows.FirstOrDefault()
        End Sub

        Public Function GetParameter(ByVal name As String) As Parameter
            Return Parameters.FirstOrDefault(Function(p) String.Equals(p.Name.Value, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>How the prompt asks for a parameter.</summary>
    Public Enum PromptType
        Text
        StringBox
        Number
        Checkbox
        [Date]
        Date1
        DateOnly
        DateCalendar
        KDatePeriod
        DropDown
        DropDown_List
        SelectList
        LookupSparse
    End Enum

    ''' <summary>A choice of a drop-down parameter.</summary>
    Public Class DropDownItem
        Public Property Value As Object
        Public Property Text As String

        Public Sub New(ByVal value As Object, ByVal text As String)
            Me.Value = value
            Me.Text = text
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>A parameter the ERP asks for before it runs an action.</summary>
    Public Class Parameter
        Public Property Name As ParameterName
        Public Property Prompt As String
        Public Property Mandatory As Boolean
        Public Property PromptType As PromptType
        ''' <summary>The choices of a DropDown or SelectList parameter.</summary>
        Public Property DropDownItems As New List(Of DropDownItem)
        ''' <summary>The look-up a LookupSparse parameter chooses from (table or SQL) and its filter.</summary>
        Public Property RowMember As String
        Public Property Filter As String
        Protected mValue As Object
        Protected mValue2 As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal prompt As String, ByVal type As PromptType)
            Me.Name = prompt
            Me.Prompt = prompt
            Me.PromptType = type
        End Sub

        Public Overridable Function GetValue() As Object
            Return mValue
        End Function

        Public Overridable Sub SetValue(ByVal value As Object)
            mValue = value
        End Sub

        ''' <summary>The second value of a period (KDatePeriod): its end.</summary>
        Public Function GetValue2() As Object
            Return mValue2
        End Function

        Public Sub SetValue2(ByVal value As Object)
            mValue2 = value
        End Sub
    End Class

    Public Class Parameter(Of T)
        Inherits Parameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal prompt As String, ByVal type As PromptType)
            MyBase.New(prompt, type)
        End Sub

        ''' <summary>The value; unset, T's default (Nothing for a nullable T, which callers assign as 0).</summary>
        Public Shadows Function GetValue() As Object
            Return If(mValue Is Nothing OrElse IsDBNull(mValue), CObj(CType(Nothing, T)), CType(mValue, T))
        End Function

        Public Property Value As T
            Get
                Return CType(GetValue(), T)
            End Get
            Set(value As T)
                mValue = value
            End Set
        End Property
    End Class

End Namespace
