' Provides a search bar for a grid. The control's DataContext is a SearchGridState built from the
' grid, and the buttons and public methods only change that state's SearchText and IsSearch. Each
' setter of SearchText, SelectedColumn and IsSearch reruns the grid search or clears it, then
' raises notifications so the bound count text is read again. The state collects the searchable
' columns once, picks a default column, and subscribes to the grid's selection changes so the
' selected-row count stays current.
Imports System.Windows

Namespace OBVEVO.UI
''' <summary> 
''' Строка поиска по гриду 
''' </summary> 
Public Class SearchGrid

    Private ReadOnly Property State As SearchGridState
        Get
            ' Relies on the constructor having set DataContext to a SearchGridState; the implicit
            ' conversion fails if anything else is assigned there.
            Return DataContext
        End Get
    End Property

    Public Sub Update()
        State.Update()
    End Sub

    Public Sub New(Grid As OBVEVO.UIBase.BaseXceedListControl)

        InitializeComponent()

        Me.DataContext = New SearchGridState(Grid)

    End Sub

    Private Sub ClickClose(sender As Object, e As RoutedEventArgs)
        State.IsSearch = False
    End Sub

    Public Sub BeginSearch(Id As String)
        ' SearchText is set first, while IsSearch may still be false, so that setter only clears
        ' results; setting IsSearch next runs the real search with the final text.
        State.SearchText = Id
        State.IsSearch = True
        ' Puts the caret after the prefilled text so typing continues it.
        PART_SearchText.SelectionStart = PART_SearchText.Text.Length
        PART_SearchText.Focus()
    End Sub

    Private Sub ClickSearch(sender As Object, e As RoutedEventArgs)
        State.IsSearch = True
        ' Selects the whole query so the next keystroke replaces it.
        PART_SearchText.SelectionStart = 0
        PART_SearchText.SelectionLength = PART_SearchText.Text.Length
        PART_SearchText.Focus()
    End Sub

    Public Sub RestoreSearch()

        ' Only an active search is re-applied; passing the same text back still reruns the grid
        ' search through the setters.
        If State.IsSearch Then
            BeginSearch(State.SearchText)
        End If

    End Sub

End Class
''' <summary> 
''' Отображаемое состояние строки поиска 
''' </summary> 
Public Class SearchGridState : Inherits NotifyPropertyChanged

    Private _grid As OBVEVO.UIBase.BaseXceedListControl
    Private _is_loaded As Boolean = False

    Public Sub New(Grid As OBVEVO.UIBase.BaseXceedListControl)

        ' Must precede LoadColumns, which reads the grid's columns.
        _grid = Grid

        LoadColumns()

        ' While _is_loaded is false, the SelectedColumn setter in LoadColumns does no search; the
        ' call after it runs with IsSearch false, so it clears results and refreshes the counts.
        _is_loaded = True

        DoSearchText()

    End Sub

#Region "ColumnList"

    Private Sub LoadColumns()

        Dim l = New List(Of Xceed.Grid.Column)()
        For Each col As Xceed.Grid.Column In _grid.Grid.Columns

            ' Skips hidden columns and the two named status fields.
            If col.Visible And col.FieldName <> "image_status" _
                           AndAlso col.FieldName <> "has_pinned_file" Then
                l.Add(col)
            End If

        Next
        Me.Columns = l.ToArray

        ' Defaults to the widest string column, e.g. string widths 80 and 150 pick 150; with no
        ' string column the first listed one is used.
        Me.SelectedColumn = Columns.OrderByDescending(Function(c) c.Width).
            FirstOrDefault(Function(c) c.DataType Is GetType(String))

        If Me.SelectedColumn Is Nothing Then
            Me.SelectedColumn = Columns.FirstOrDefault()
        End If

        AddHandler _grid.Grid.SelectedRowsChanged, AddressOf OnSelectionChanged

    End Sub

    Private _columns As Xceed.Grid.Column()
    ''' <summary> 
    ''' Список колонок известных гриду 
    ''' </summary> 
    Public Property Columns As Xceed.Grid.Column()
        Get
            Return Me._columns
        End Get
        Set(value As Xceed.Grid.Column())
            Me._columns = value
            Me.OnPropertyChanged("Columns")
        End Set
    End Property

    Private _selected_column As Xceed.Grid.Column
    ''' <summary> 
    ''' Выбранная колонка 
    ''' </summary> 
    Public Property SelectedColumn As Xceed.Grid.Column
        Get
            Return Me._selected_column
        End Get
        Set(value As Xceed.Grid.Column)
            Me._selected_column = value
            Me.OnPropertyChanged("SelectedColumn")
            ' Switching columns reruns the current query against the new field.
            DoSearchText()
        End Set
    End Property

    Private _search_text As String
    Public Property SearchText As String
        Get
            Return Me._search_text
        End Get
        Set(value As String)
            Me._search_text = value
            Me.OnPropertyChanged("SearchText")
            DoSearchText()
        End Set
    End Property

#End Region

#Region "Search"

    Private _is_search As Boolean
    Public Property IsSearch As Boolean
        Get
            Return Me._is_search
        End Get
        Set(value As Boolean)
            Me._is_search = value
            Me.OnPropertyChanged("IsSearch")
            DoSearchText()
        End Set
    End Property

    Public ReadOnly Property SearchCount As Integer
        Get
            Dim i = 0
            ' Counts visible data rows, minus any row where an AddNewRow viewer reports an add-new
            ' cell; Exit For subtracts each row at most once, so 5 visible rows with one such row
            ' give 4.
            For Each row In _grid.Grid.DataRows.OfType(Of Xceed.Grid.DataRow)().Where(Function(r) r.Visible)
                i += 1
                For Each cell In row.Cells.OfType(Of Xceed.Grid.Cell)().Where(Function(c) TypeOf c.CellViewer Is CreditorClaims.AddNewRow)
                    If CType(cell.CellViewer, CreditorClaims.AddNewRow).IsAddNew(cell) Then
                        i -= 1
                        Exit For
                    End If
                Next
            Next
            Return i
        End Get
    End Property

    Private Sub DoSearchText()

        ' Suppresses searching while the constructor is still loading columns.
        If _is_loaded Then

            If Me.IsSearch Then
                _grid.DoSearchText(Me.SearchText, Me.SelectedColumn.FieldName)
            Else
                _grid.ClearSearchResult()
            End If

            Update()

        End If

    End Sub

    ''' <summary>
    ''' Both counts are computed on read, so these notifications are what make bound text refresh.
    ''' </summary>
    Public Sub Update()
        OnPropertyChanged("SearchCount")
        OnPropertyChanged("SearchCountString")
    End Sub

    Private Function GetCellValue(Cell As Xceed.Grid.Cell) As String
        If (TypeOf Cell.Value Is Boolean) Then
            Return IIf(Cell.Value, "ДА", "НЕТ")
        End If
        Return Cell.GetTextToPaint()

    End Function

    Private Sub OnSelectionChanged(sender As Object, e As EventArgs)
        Update()
    End Sub
#End Region

#Region "Information"

    Public ReadOnly Property SearchCountString As String
        Get
            ' Only visible selected rows are counted.
            Dim i As Integer = Me._grid.Grid.SelectedRows.OfType(Of Xceed.Grid.Row)().Count(Function(r) r.Visible)
            Return Me.StatusCount(Me.SearchCount, i)
        End Get
    End Property

    Private ReadOnly Property StatusCount(Status As Integer, Selected As Integer) As String
        Get
            Return GetStatusCount(Status, Selected)
        End Get
    End Property

    Private Function GetStatusCount(Status As Integer, Selected As Integer) As String
        Dim text As String

        ' With a selection the total and selected count are both shown, e.g. 12 and 3; otherwise
        ' only the total, with one of three noun forms chosen from the count.
        If Selected > 0 Then
            text = String.Format("всего элементов: {0}, выделено: {1}", Status, Selected)

        Else
            Dim item = Common.StringUtils.GetWordEnding(Status, "элемент", "элемента", "элементов")
            text = String.Format("{0} {1}", Status, item)

        End If
        Return text
    End Function

#End Region

End Class
End Namespace
