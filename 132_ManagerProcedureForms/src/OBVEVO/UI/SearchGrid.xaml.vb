' Implements a find bar for an Xceed-based list control: SearchGrid is the WPF view, and its
' DataContext is a SearchGridState wrapped around the same grid. Every change to IsSearch,
' SearchText or SelectedColumn goes through DoSearchText. That method either filters the grid on
' the chosen column or clears the filter, then raises notifications for the visible-row count and
' its status text. Grid selection changes also refresh those counts.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports ManagerProcedureForms
Imports Xceed.Grid

Namespace OBVEVO.UI
''' <summary>
''' Interaction logic for SearchGrid.xaml
''' </summary>
Partial Public Class SearchGrid
    Private ReadOnly Property State As SearchGridState
        Get
            ' The constructor assigns this state, so the view's other methods depend on
            ' DataContext still holding a SearchGridState.
            Return CType(Me.DataContext, SearchGridState)
        End Get
    End Property

    Public Sub Update()
        State.Update()
    End Sub


    Public Sub New(grid As BaseXceedListControl)
        InitializeComponent()
        Me.DataContext = New SearchGridState(grid)
    End Sub

    Private Sub ClickClose(sender As System.Object, e As System.Windows.RoutedEventArgs)
        State.IsSearch = False
    End Sub

    Public Sub BeginSearch(searchText As String)
        State.SearchText = searchText
        State.IsSearch = True
        ' Puts the caret after the supplied text so that typing continues the query rather than
        ' replacing it.
        PART_SearchText.SelectionStart = PART_SearchText.Text.Length
        PART_SearchText.Focus()
    End Sub

    Private Sub ClickSearch(sender As System.Object, e As System.Windows.RoutedEventArgs)
        State.IsSearch = True
        ' Selects the whole previous query so that the next keystroke replaces it.
        PART_SearchText.SelectionStart = 0
        PART_SearchText.SelectionLength = PART_SearchText.Text.Length
        PART_SearchText.Focus()
    End Sub

    Public Sub RestoreSearch()
        ' Reapplies the stored text and refocuses the box only when a search was active; otherwise
        ' the grid is left as it is.
        If (State.IsSearch) Then
            BeginSearch(State.SearchText)
        End If

    End Sub
End Class

Public Class SearchGridState
    Inherits NotifyPropertyChanged

    Private _grid As BaseXceedListControl
    Private _is_loaded As Boolean = False
    Private _is_search As Boolean
    Private _columns() As Column
    Private _selected_column As Column
    Private _search_text As String

    Public Sub New(grid As BaseXceedListControl)
        _grid = grid
        ' LoadColumns sets SelectedColumn, whose setter calls DoSearchText. Because _is_loaded is
        ' still False, no grid call happens yet. The single explicit call afterwards clears the
        ' grid's search result, since IsSearch starts out False.
        LoadColumns()
        _is_loaded = True
        DoSearchText()
    End Sub

    Private Sub LoadColumns()
        Dim columns As New List(Of Column)
        For Each column As Column In _grid.Grid.Columns
            ' Only visible columns are offered, excluding the image_status and has_pinned_file
            ' fields.
            If column.Visible And column.FieldName <> "image_status" AndAlso column.FieldName <> "has_pinned_file" Then
                columns.Add(column)
            End If
        Next

        Me.Columns = columns.ToArray
        ' Picks the widest String column. With String columns of width 120 and 200, the 200 one is
        ' chosen. If there is no String column, the first column is used, and the result stays
        ' Nothing when the list is empty.
        Me.SelectedColumn = (From col In Me.Columns Order By col.Width Descending Where col.DataType Is GetType(String)).FirstOrDefault
        If Me.SelectedColumn Is Nothing Then
            Me.SelectedColumn = Me.Columns.FirstOrDefault
        End If

        ' Keeps the selection part of the status text current.
        AddHandler _grid.Grid.SelectedRowsChanged, AddressOf OnSelectionChanged
    End Sub


    Public Property IsSearch As Boolean
        Get
            Return _is_search
        End Get
        Set(value As Boolean)
            _is_search = value
            OnPropertyChanged("IsSearch")
            DoSearchText()
        End Set
    End Property

    Public Property Columns() As Column()
        Get
            Return _columns
        End Get
        Set(value As Column())
            _columns = value
            OnPropertyChanged("Columns")
        End Set
    End Property

    Public Property SelectedColumn() As Column
        Get
            Return _selected_column
        End Get
        Set(value As Column)
            _selected_column = value
            OnPropertyChanged("SelectedColumn")
            DoSearchText()
        End Set
    End Property

    Public Property SearchText() As String
        Get
            Return _search_text
        End Get
        Set(value As String)
            _search_text = value
            OnPropertyChanged("SearchText")
            DoSearchText()
        End Set
    End Property

    Public ReadOnly Property SearchCount As Integer
        Get
            Dim count As Integer = 0
            ' Counts visible data rows, subtracting one for each row that has a cell whose
            ' AddNewCellViewer, indexed by that cell, returns True. Exit For limits this to one
            ' decrement per row, so 5 visible rows with one such row give 4.
            For Each row As DataRow In _grid.Grid.DataRows.OfType(Of DataRow)().Where(Function(candidate) candidate.Visible)
                count += 1
                For Each dataCells As Cell In row.Cells.OfType(Of Cell)().Where(Function(i) TypeOf i.CellViewer Is AddNewCellViewer AndAlso CType(i.CellViewer, AddNewCellViewer)(i))
                    count -= 1
                    Exit For
                Next
            Next
            Return count
        End Get
    End Property

    Public ReadOnly Property SearchCountString As String
        Get
            ' Counts only the selected rows that are still visible under the current filter.
            Dim totalRowsCount = (From selectedRow In _grid.Grid.SelectedRows.OfType(Of Row)() Where selectedRow.Visible).Count
            Return StatusCount(SearchCount, totalRowsCount)
        End Get
    End Property


    Private Sub DoSearchText()
        If Not _is_loaded Then
            Exit Sub
        End If

        If Me.IsSearch Then
            ' Searching requires SelectedColumn to be set, which holds whenever the grid had at
            ' least one eligible column.
            _grid.DoSearchText(Me.SearchText, Me.SelectedColumn.FieldName)
        Else
            _grid.ClearSearchResult()
        End If

        Update()
    End Sub
    Public Sub Update()
        OnPropertyChanged("SearchCount")
        OnPropertyChanged("SearchCountString")
    End Sub

    Private Function GetCellValue(cell As Cell) As String
        If Not TypeOf cell.Value Is Boolean Then
            Return cell.GetTextToPaint
        Else
            Return IIf(CType(cell.Value, Boolean), "ДА", "НЕТ")
        End If
    End Function


    Private Sub OnSelectionChanged(sender As Object, e As EventArgs)
        Update()
    End Sub

    Private ReadOnly Property StatusCount(count As Integer, selectCount As Integer) As String
        Get
            Return GetStatusCount(count, selectCount)
        End Get
    End Property

    Private Function GetStatusCount(count As Integer, selectCount As Integer) As String
        ' With a selection, the result reads e.g. "всего элементов: 12, выделено: 3". Without one,
        ' it shows the count followed by one of the three given noun forms, chosen for that count
        ' by GetWordEnding.
        If selectCount > 0 Then
            Return String.Format("всего элементов: {0}, выделено: {1}", count, selectCount)
        Else
            Dim word = StringUtils.GetWordEnding(count, "элемент", "элемента", "элементов")
            Return String.Format("{0} {1}", count, word)
        End If
    End Function
End Class

End Namespace
