' Stand-in for the ERP's grids (RKbaseControlLib.RKbaseGrid and RKbaseFilterGrid): plain WinForms
' DataGridViews that show their DataSource through a BindingSource (BindingData), so Filter (a DataView
' RowFilter) and SortFields (a sort expression) apply to the rows; AllowNew, AllowDelete and
' AllowMultiselect switch adding, deleting and multi-row selection. Once the form defines columns of its own,
' the grid shows only those (no columns made from the data source).
Imports System.Windows.Forms
Imports System.Drawing

Namespace RKbaseControlLib

    Public Class RKbaseGrid
        Inherits DataGridView

        Private ReadOnly mBindingData As New RKbaseBindingData()
        Private mDataSource As Object
        Private mFilter As String
        Private mSortFields As String
        Private mBinding As Boolean
        Private ReadOnly mGenerated As New HashSet(Of DataGridViewColumn)

        Public Property _Name As String
        Public Property AllowPasteRows As Boolean
        Public Property Caption As String
        Public Property ChildGrid As RKbaseGrid
        Public Property MasterGrid As RKbaseGrid
        Public Property IsChildGrid As Boolean
        Public Property DBTable As String
        Public Property EnabledInput As Boolean = True
        Public Property ParentHolder As RKbaseDynHolder
        Public Property ShowCopyMenu As Boolean
        Public Property ShowRowHeaderNumbers As Boolean
        Public Property ShowSummaryTooltip As Boolean

        ''' <summary>The BindingSource between the grid and its DataSource.</summary>
        Public ReadOnly Property BindingData As RKbaseBindingData
            Get
                Return mBindingData
            End Get
        End Property

        ''' <summary>What the grid shows (a DataTable, DataView, list …), as the caller gave it.</summary>
        Public Shadows Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(ByVal value As Object)
                mDataSource = value
                mBindingData.DataSource = value
                ApplyFilterAndSort()
                MyBase.DataSource = If(value Is Nothing, Nothing, mBindingData)
            End Set
        End Property

        ''' <summary>A row filter (DataView RowFilter syntax) on the rows shown.</summary>
        Public Property Filter As String
            Get
                Return mFilter
            End Get
            Set(ByVal value As String)
                mFilter = value
                ApplyFilterAndSort()
            End Set
        End Property

        ''' <summary>A sort expression ("Field [DESC], …") on the rows shown.</summary>
        Public Property SortFields As String
            Get
                Return mSortFields
            End Get
            Set(ByVal value As String)
                mSortFields = value
                ApplyFilterAndSort()
            End Set
        End Property

        Private Sub ApplyFilterAndSort()
            If mDataSource Is Nothing OrElse Not mBindingData.SupportsFiltering Then Return
            mBindingData.Filter = If(String.IsNullOrEmpty(mFilter), Nothing, mFilter)
            If mBindingData.SupportsSorting Then mBindingData.Sort = If(String.IsNullOrEmpty(mSortFields), Nothing, mSortFields)
        End Sub

        Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
            Binding(Sub() MyBase.OnDataSourceChanged(e))
        End Sub

        Protected Overrides Sub OnDataMemberChanged(ByVal e As EventArgs)
            Binding(Sub() MyBase.OnDataMemberChanged(e))
        End Sub

        Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
            Binding(Sub() MyBase.OnBindingContextChanged(e))
        End Sub

        ''' <summary>Columns added while the grid binds are made from the data source.</summary>
        Private Sub Binding(ByVal bind As Action)
            If Columns.Cast(Of DataGridViewColumn).Any(Function(c) Not mGenerated.Contains(c)) Then AutoGenerateColumns = False
            mBinding = True
            Try
                bind()
            Finally
                mBinding = False
            End Try
        End Sub

        Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
            If mBinding AndAlso AutoGenerateColumns Then
                mGenerated.Add(e.Column)
            ElseIf mGenerated.Count > 0 Then
                ' The form's own column: the ones made from the data source go.
                AutoGenerateColumns = False
                For Each c In mGenerated.Where(Function(x) x.DataGridView Is Me).ToList()
                    Columns.Remove(c)
                Next
                mGenerated.Clear()
            End If
            MyBase.OnColumnAdded(e)
        End Sub

        Public Property AllowNew As Boolean
            Get
                Return AllowUserToAddRows
            End Get
            Set(ByVal value As Boolean)
                AllowUserToAddRows = value
            End Set
        End Property

        Public Property AllowDelete As Boolean
            Get
                Return AllowUserToDeleteRows
            End Get
            Set(ByVal value As Boolean)
                AllowUserToDeleteRows = value
            End Set
        End Property

        Public Property AllowMultiselect As Boolean
            Get
                Return MultiSelect
            End Get
            Set(ByVal value As Boolean)
                MultiSelect = value
            End Set
        End Property

    End Class

    ''' <summary>The BindingSource of a grid; EndCurrentEdit commits the row being edited.</summary>
    Public Class RKbaseBindingData
        Inherits BindingSource

        Public Sub EndCurrentEdit()
            EndEdit()
        End Sub
    End Class

    Public Class RKbaseFilterGrid
        Inherits RKbaseGrid
    End Class

End Namespace
