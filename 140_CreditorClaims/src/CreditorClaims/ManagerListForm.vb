' Shows all managers in a grid with a toolbar, a column-restricted search box and a grouping
' combo, acting as the view for a ManagerListController. Load builds the pieces in a fixed order:
' view state, grid columns, controller, toolbar and search, then data. Grid row changes and search
' hit counts are pushed into the shared ManagerListViewState. RefreshManagers reloads the data and
' reselects the manager whose id the state holds.
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.CS
Imports Xceed.Grid
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar
Imports OBVEVO.Common.CS.UI.Helpers

Namespace CreditorClaims
Public Class ManagerListForm
    Inherits Windows.Forms.Form
    Implements IView

#Region "Свойства"
    Private _searchControl As SearchControl
    Private _groupByCombo As ComboBoxTool
    Public ManagerGridSettings As GridSettings
    Private _managers As ManagerDS
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The createNewOnLoad flag is only stored here and is acted on at the end of Load, once the
    ''' list is ready.
    ''' </summary>
    Public Sub New(Optional ByVal createNewOnLoad As Boolean = False)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyClass._createNewOnLoad = createNewOnLoad
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

#End Region

    Private _controller As ManagerListController
    Private _state As ManagerListViewState
    Private _createNewOnLoad As Boolean = False

    Public Property Controller As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As IController)
            ' CType throws InvalidCastException for any controller that is not a
            ' ManagerListController, while Nothing passes through.
            _controller = CType(value, ManagerListController)
        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As IState)
            _state = CType(value, ManagerListViewState)
        End Set
    End Property

    Private Sub ManagerListForm_Load(ByVal Sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The state must exist before the grid is loaded, because Grid_CurrentRowChanged writes
        ' into it as soon as the grid gets a current row.
        _state = New ManagerListViewState(Me)

        Me.ManagerList.StartLoading()

        Me.SetUpGrid()

        ' Created after SetUpGrid and before SetUpToolBar: the toolbar needs the controller's
        ' toolbar actions, and the search list reads ManagerGridSettings back through the
        ' controller's ParentControl.
        _controller = New ManagerListController(Me)

        Me.SetUpToolBar()
        Me.LoadManagers()

        Me.ManagerList.EndLoading()

        ' Runs last so that the "NewManager" command acts on a fully built and loaded list.
        If MyClass._createNewOnLoad Then
            Me.Controller.DoCommand("NewManager")
        End If
    End Sub


#Region "Загрузка данных"

    Private Sub LoadManagers()
        ' Each call replaces the whole dataset and rebinds the grid, which is what RefreshManagers
        ' relies on.
        Me._managers = ManagerBO.GetAll(Nothing)
        Me.ManagerList.DataLoad(Me.ManagerGridSettings, Me._controller, Me._managers.Manager, True)
    End Sub

#End Region

#Region "Обновление настроек таблицы"

    Private Sub SetUpGrid()
        AddHandler Me.ManagerList.Grid.CurrentRowChanged, AddressOf Me.Grid_CurrentRowChanged
        MyClass.ManagerGridSettings = New GridSettings("EnterpriseManagerList", "", "", True)
        GridHelper.MakeColumn(Me.ManagerGridSettings, "lastname", "Фамилия", 100, True, True)
        ' SortIndex 0 makes last name the first sort key, so the list opens sorted by last name
        ' ascending.
        Me.ManagerGridSettings.GetColumnSettings("lastname").SortIndex = 0
        Me.ManagerGridSettings.GetColumnSettings("lastname").SortDirection = Xceed.Grid.SortDirection.Ascending
        GridHelper.MakeColumn(Me.ManagerGridSettings, "firstname", "Имя", 100, True, True)
        GridHelper.MakeColumn(Me.ManagerGridSettings, "middlename", "Отчество", 100, True, True)
        GridHelper.MakeColumn(Me.ManagerGridSettings, "memberof", "СРО", 150, True, True)
        GridHelper.MakeColumn(Me.ManagerGridSettings, "full_address", "Адрес", 320, True, True)
    End Sub

#End Region

#Region "Панель кнопок"

    Private Sub SetUpToolBar()
        ToolBarHelper.SetUpToolBar(Me.toolbarMain, Me._controller._toolbarActions, Me, (New IconList).GetType)
        Me.SetUpSearchControl()
    End Sub

    Private Sub SetUpSearchControl()
        Me._searchControl = New SearchControl
        Me._searchControl.SetWidth(250)
        Me.toolbarMain.Items.Add(Me._searchControl)
        ' Moves the newly appended search control three places earlier in the toolbar; for
        ' example, from position 7 to position 4.
        Me._searchControl.SetIndex(Me._searchControl.Index - 3)
        AddHandler CType(Me._searchControl, TextBoxTool).VirtualTextBox.TextChanged, AddressOf Me.SearchText_TextChanged
        AddHandler Me._searchControl.SelectItemEvent, AddressOf Me.SearchControl_SelectItem

        ' Each visible column becomes a search option, and its Name is later used as the cell key
        ' in Search.
        Dim columns As ArrayList = Me._controller.ParentControl.ManagerGridSettings.GetVisibleColumns
        For Each column As ColumnSettings In columns
            Me._searchControl.AddItem(column.Title, column.Name)
        Next

        Me._groupByCombo = CType(Me.toolbarMain.Items.Item("GroupBy"), ComboBoxTool)
        Me._groupByCombo.Width = 220
        Me._groupByCombo.EnsureVisible()
        AddHandler Me._groupByCombo.SelectedItemChanged, AddressOf Me.GroupBy_SelectedItemChanged
        If Me._groupByCombo.Items.Count > 0 Then
            ' The handler is attached before this assignment, so selecting an item here already
            ' sends its grouping command at startup.
            Me._groupByCombo.SelectedItem = Me._groupByCombo.Items(1)
        End If
    End Sub

    Private Sub GroupBy_SelectedItemChanged(ByVal Sender As Object, ByVal e As EventArgs)
        ' Each combo item's Tag carries an Action, and only its Command string is forwarded to the
        ' controller.
        Dim action As Action = Me._groupByCombo.SelectedItem.Tag
        Me._controller.DoCommand(action.Command)
    End Sub

#Region "Поиск"
    Private Sub SearchText_TextChanged(ByVal Sender As Object, ByVal e As EventArgs)
        Me.Search()
    End Sub

    Private Sub SearchControl_SelectItem()
        Me.Search()
    End Sub

    Private Sub Search()
        ' Highlights are cleared before the early exit, so turning search off or emptying the text
        ' also removes old highlights.
        Me.ClearHighlight()

        ' Both sides are uppercased, which makes the match case-insensitive; for example, "  иван
        ' " becomes "ИВАН" and matches "Иванов".
        Dim searchString As String = CType(Me._searchControl, TextBoxTool).VirtualTextBox.Text.Trim.ToUpper
        ' Nothing is searched when search mode is off, the text is blank or no column is chosen,
        ' and the found count is reset to 0.
        If Me._searchControl.IsSearch = False OrElse searchString = String.Empty OrElse Me._searchControl.SelectItemIndex = -1 Then

            Me._state.FoundRowsCount = 0
            Exit Sub
        End If

        Dim foundRows As ArrayList = New ArrayList
        Dim row As Xceed.Grid.DataRow
        For Each row In Me.ManagerList.Grid.DataRows
            Dim cell As Cell = row.Cells(Me._searchControl.SelectItemName)
            Dim textCell As String
            ' Non-Boolean cells are matched on their displayed text, so formatting counts. Boolean
            ' cells are matched as "ДА" or "НЕТ", so typing "да" finds the true values.
            If Not TypeOf cell.Value Is Boolean Then
                textCell = cell.GetTextToPaint.ToUpper
            Else
                If CBool(cell.Value) Then
                    textCell = "ДА"
                Else
                    textCell = "НЕТ"
                End If
            End If

            ' A hit is any substring occurrence, not a whole-value match.
            If textCell.IndexOf(searchString) <> -1 Then
                row.BackColor = System.Drawing.SystemColors.Highlight
                foundRows.Add(row)
            End If
        Next

        Me.SelectFirstVisibleRow(foundRows)

        Me._state.FoundRowsCount = foundRows.Count
    End Sub

    Private Sub ClearHighlight()
        Dim row As Xceed.Grid.DataRow
        For Each row In Me.ManagerList.Grid.DataRows
            row.BackColor = System.Drawing.SystemColors.Window
        Next
    End Sub
#End Region

#End Region

#Region "Обновление состояния"

    ''' <summary>
    ''' The state mirrors the grid's current row and becomes Nothing when no row is current.
    ''' </summary>
    Private Sub Grid_CurrentRowChanged(ByVal Sender As Object, ByVal e As EventArgs)
        If Me.ManagerList.Grid.CurrentRow Is Nothing Then
            Me._state.CurrentRow = Nothing
        Else
            Me._state.CurrentRow = Me.ManagerList.Grid.CurrentRow
        End If
    End Sub

#End Region

#Region "RefreshListControl"

    Public Sub RefreshManagers()
        Me.LoadManagers()
        ' Reselection is tried only when the state holds a real id, because reloading rebinds the
        ' grid and loses the previous current row.
        If Not Me._state.SelectedManagerId = Guid.Empty Then
            Me.SelectManager(_state.SelectedManagerId)
        End If
    End Sub

#End Region

#Region "Выделение(фокус) строки"

    Private Sub SelectFirstVisibleRow(ByVal foundRows As ArrayList)
        Dim row As Xceed.Grid.DataRow
        For Each row In foundRows
            ' Rows inside collapsed groups are skipped. If every hit is hidden, the current row
            ' and selection stay as they were.
            If row.ParentGroup Is Nothing OrElse row.ParentGroup.Collapsed = False Then
                Me.ManagerList.Grid.CurrentRow = row
                Me.ManagerList.Grid.SelectedRows.Clear()
                Me.ManagerList.Grid.SelectedRows.Add(Me.ManagerList.Grid.CurrentRow)
                ' Scrolls the grid so that the chosen hit becomes the top visible row.
                Me.ManagerList.Grid.FirstVisibleRow = Me.ManagerList.Grid.CurrentRow
                Exit Sub
            End If
        Next row

    End Sub

    Private Sub SelectManager(ByVal managerId As Guid)
        Dim row As Xceed.Grid.DataRow
        For Each row In Me.ManagerList.Grid.DataRows
            ' Each grid row is bound to a DataRowView over a ManagerRow, so the id is read from
            ' that underlying row. The first match wins, and if there is no match nothing changes.
            If CType(CType(row.SourceObject, System.Data.DataRowView).Row, ManagerDS.ManagerRow).manager_id = managerId Then
                Me.ManagerList.Grid.CurrentRow = row
                Me.ManagerList.Grid.SelectedRows.Clear()
                Me.ManagerList.Grid.SelectedRows.Add(row)
                Exit Sub
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
