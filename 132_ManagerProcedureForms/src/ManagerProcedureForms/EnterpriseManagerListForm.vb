' Shows every manager in a sortable, groupable grid, with a toolbar search box that highlights
' matching rows in one chosen column. On load it creates the view state, defines the grid columns,
' creates the controller, builds the toolbar and search box, loads the data, and can then run the
' "NewManager" command. Grid selection changes and search hit counts are written into the shared
' view state. RefreshManagers reloads the list and restores the selection from the manager id held
' in that state.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Namespace ManagerProcedureForms
Partial Public Class EnterpriseManagerListForm
    Implements OBVEVO.UIBase.IView

    Private _searchControl As OBVEVO.UIBase.SearchControl
    Private _groupByCombo As Xceed.SmartUI.Controls.ToolBar.ComboBoxTool

    Public _gridConfig As USettings.GridSettings
    Dim _managers As ManagerDS
    Dim _openNewManager As Boolean = False
    Private _controller As ManagerListController
    Private _state As ManagerListViewState

    Public Sub New(Optional ByVal openNewManager As Boolean = False)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _openNewManager = openNewManager

        'Add any initialization after the InitializeComponent() call

        Call OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As OBVEVO.UIBase.IController)
            _controller = CType(value, ManagerListController)
        End Set
    End Property

    Public Property State() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return _state
        End Get

        Set(ByVal value As OBVEVO.UIBase.IState)
            _state = CType(value, ManagerListViewState)
        End Set
    End Property

    Private Sub FormManagerList_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The state is created first because the CurrentRowChanged handler added in SetupGrid
        ' writes into it.
        _state = New ManagerListViewState(Me)
        ManagerList.StartLoading()

        SetupGrid()

        ' The controller must exist before Toolbar runs, since the toolbar reads its
        ' _toolbarActions and its ParentControl grid settings.
        _controller = New ManagerListController(Me)

        Toolbar()
        LoadData()
        ManagerList.EndLoading()

        If _openNewManager Then
            ' This runs after EndLoading, so the command acts on a fully loaded list.
            Controller.DoCommand("NewManager")
        End If
    End Sub

    Private Sub LoadData()

        ' Each call replaces _managers with a freshly fetched dataset; both the initial load and
        ' RefreshManagers come through here.
        _managers = BO.ManagerBO.GetAll(Nothing)
        ManagerList.DataLoad(_gridConfig, _controller, _managers.Manager, True)


    End Sub

    Private Sub SetupGrid()
        AddHandler ManagerList.Grid.CurrentRowChanged, AddressOf Me.Grid_CurrentRowChanged
        ' The columns are defined here, before LoadData passes _gridConfig to DataLoad.
        _gridConfig = New USettings.GridSettings("EnterpriseManagerList", "", "", True)

        UI.Helpers.GridHelper.MakeColumn(_gridConfig, "lastname", "Фамилия", 100, True, True)
        ' Sort index 0 makes last name the primary ascending sort.
        _gridConfig.GetColumnSettings("lastname").SortIndex = 0
        _gridConfig.GetColumnSettings("lastname").SortDirection = Xceed.Grid.SortDirection.Ascending
        UI.Helpers.GridHelper.MakeColumn(_gridConfig, "firstname", "Имя", 100, True, True)
        UI.Helpers.GridHelper.MakeColumn(_gridConfig, "middlename", "Отчество", 100, True, True)
        UI.Helpers.GridHelper.MakeColumn(_gridConfig, "memberof", "СРО", 150, True, True)
        UI.Helpers.GridHelper.MakeColumn(_gridConfig, "full_address", "Адрес", 320, True, True)
    End Sub


    Private Sub Toolbar()
        ToolBarHelper.SetUpToolBar(toolbarMain, _controller._toolbarActions, Me, (New IconList).GetType())
        SetupSearchControl()
    End Sub

    Private Sub SetupSearchControl()
        _searchControl = New OBVEVO.UIBase.SearchControl
        _searchControl.SetWidth(250)
        toolbarMain.Items.Add(_searchControl)
        ' Moves the newly appended search box three positions earlier among the toolbar items.
        _searchControl.SetIndex(_searchControl.Index - 3)

        AddHandler _searchControl.VirtualTextBox.TextChanged, AddressOf Me.SearchText_TextChanged
        AddHandler _searchControl.SelectItemEvent, AddressOf Me.SearchControl_SelectItem

        ' The search box offers the visible columns from the parent control's manager grid
        ' settings. Each entry shows the column title and stores the column name, which DoSearch
        ' uses to look up the cell.
        For Each column As OBVEVO.Common.CS.USettings.ColumnSettings In _controller.ParentControl.ManagerGridSettings.GetVisibleColumns
            _searchControl.AddItem(column.Title, column.Name)
        Next

        ' Expects a toolbar item keyed "GroupBy" that is a ComboBoxTool; the cast throws if it is
        ' another tool type.
        _groupByCombo = CType(toolbarMain.Items("GroupBy"), Xceed.SmartUI.Controls.ToolBar.ComboBoxTool)
        _groupByCombo.Width = 220
        _groupByCombo.EnsureVisible()
        AddHandler _groupByCombo.SelectedItemChanged, AddressOf Me.GroupBy_SelectedItemChanged

        If _groupByCombo.Items.Count > 0 Then
            ' The handler is attached just above, so this selection already runs that item's
            ' grouping command through the controller during setup.
            _groupByCombo.SelectedItem = _groupByCombo.Items(1)
        End If
    End Sub

    Private Sub GroupBy_SelectedItemChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Each combo item's Tag must hold an Action, and its Command string is what the controller
        ' executes.
        Dim action As OBVEVO.UIBase.Action = CType(CType(sender, Xceed.SmartUI.Controls.ToolBar.ComboBoxTool).SelectedItem.Tag, OBVEVO.UIBase.Action)
        _controller.DoCommand(action.Command)
    End Sub

    Private Sub SearchText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DoSearch()
    End Sub

    Private Sub SearchControl_SelectItem()
        DoSearch()
    End Sub

    Private Sub DoSearch()
        ' Old highlights are cleared on every call, so switching search off or emptying the text
        ' also removes them.
        ClearHighlight()

        ' Both sides are upper-cased, so matching is a case-insensitive substring test. For
        ' example, " ива " becomes "ИВА" and matches a cell painted "Иванов" (upper-cased
        ' "ИВАНОВ").
        Dim searchText As String = _searchControl.VirtualTextBox.Text.Trim.ToUpper

        ' Search needs search mode on, non-blank text and a chosen column; otherwise the count is
        ' reset to 0.
        If _searchControl.IsSearch AndAlso searchText <> String.Empty AndAlso _searchControl.SelectItemIndex <> -1 Then
            Dim foundRows As New System.Collections.ArrayList
            For Each row As Xceed.Grid.DataRow In ManagerList.Grid.DataRows

                Dim cell As Xceed.Grid.Cell = row.Cells(_searchControl.SelectItemName)

                Dim cellText As String
                ' Boolean cells are compared as "ДА"/"НЕТ", so typing "да" finds true values.
                If TypeOf cell.Value Is Boolean Then
                    If CBool(cell.Value) Then
                        cellText = "ДА"
                    Else
                        cellText = "НЕТ"
                    End If
                Else
                    ' The displayed text is searched, so formatting applied by the grid counts,
                    ' not the raw value.
                    cellText = cell.GetTextToPaint.ToUpper
                End If

                If cellText.IndexOf(searchText) <> -1 Then
                    row.BackColor = System.Drawing.SystemColors.Highlight
                    foundRows.Add(row)
                End If
            Next

            SelectFirstVisibleRow(foundRows)

            ' The count includes matches hidden inside collapsed groups.
            _state.FoundRowsCount = foundRows.Count
        Else
            _state.FoundRowsCount = 0
        End If
    End Sub

    Private Sub ClearHighlight()
        For Each row As Xceed.Grid.DataRow In ManagerList.Grid.DataRows
            row.BackColor = System.Drawing.SystemColors.Window
        Next
    End Sub

    Private Sub Grid_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If ManagerList.Grid.CurrentRow Is Nothing Then
            _state.CurrentRow = Nothing
        Else
            _state.CurrentRow = CType(ManagerList.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    Public Sub RefreshManagers()
        LoadData()

        ' An empty id means nothing was selected before, so there is nothing to restore.
        If _state.CurrentManagerId <> Guid.Empty Then
            SelectManager(_state.CurrentManagerId)
        End If
    End Sub

    Private Sub SelectFirstVisibleRow(ByVal rows As ArrayList)
        Dim row As Xceed.Grid.DataRow
        For Each row In rows
            ' Rows inside a collapsed group are skipped. If every match is collapsed, the current
            ' row stays unchanged.
            If row.ParentGroup Is Nothing OrElse Not row.ParentGroup.Collapsed Then
                ManagerList.Grid.CurrentRow = row
                ManagerList.Grid.SelectedRows.Clear()
                ManagerList.Grid.SelectedRows.Add(ManagerList.Grid.CurrentRow)
                ' Scrolls the grid so the chosen row is the top visible one.
                ManagerList.Grid.FirstVisibleRow = ManagerList.Grid.CurrentRow

                Return
            End If
        Next
    End Sub

    Private Sub SelectManager(ByVal managerId As Guid)
        Dim row As Xceed.Grid.DataRow
        For Each row In ManagerList.Grid.DataRows
            ' Each grid row is mapped to the data table by its Index. If no row has the id, the
            ' selection is left unchanged.
            If CType(ManagerList.Grid.DataSource, ManagerDS.ManagerDataTable)(row.Index).manager_id = managerId Then
                ManagerList.Grid.CurrentRow = row
                ManagerList.Grid.SelectedRows.Clear()
                ManagerList.Grid.SelectedRows.Add(row)

                Return
            End If
        Next
    End Sub
End Class
End Namespace
