' A lookup form that lists all managers in a read-only, single-selection grid sorted by last name
' and opens next to an anchor control. On Load it creates its controller and state, then sets up
' the grid columns and the search toolbar, sizes itself to the row count and selects the
' workspace's current manager. Typing in the search box highlights the rows whose chosen column
' contains the text and moves to the first match. Each change of the grid's current row is copied
' into the shared state object.
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Helpers

Namespace CreditorClaims

Public Class ManagerLookupForm
    Inherits System.Windows.Forms.Form
    Implements OBVEVO.UIBase.IView

#Region "Var"

    Private _controller As ManagerPropsController
    Private _state As ManagerState
    Private _anchorControl As Control
    ''' <summary>
    ''' Dataset filled on Load with every manager; its Manager table is the grid's data source.
    ''' </summary>
    Private manager As ManagerDS = Nothing
    Private gridSettings As USettings.GridSettings
    Private _searchToolbar As OBVEVO.UIBase.SearchControl


#End Region

#Region "Init"

#Region "Windows"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Public Sub New(ByVal anchorControl As Control)
        Me.New()
        _anchorControl = anchorControl
    End Sub

    ''' <summary>
    ''' The setter casts with DirectCast, so assigning anything other than a ManagerPropsController
    ''' throws InvalidCastException. Load replaces this with a new instance anyway.
    ''' </summary>
    Public Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IController)
            _controller = DirectCast(Value, ManagerPropsController)
        End Set
    End Property

    ''' <summary>
    ''' The setter casts the same way to ManagerState; Load also replaces this value.
    ''' </summary>
    Public Property State() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return _state
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IState)
            _state = DirectCast(Value, ManagerState)
        End Set
    End Property

    Public ReadOnly Property ManagerID() As Guid
        Get
            Return _state.ManagerID
        End Get
    End Property

    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' The order matters: gridSettings must exist before DataLoad and before SearchToolBarInit
    ''' reads its visible columns, and ClientSizeInit needs the toolbar that SearchToolBarInit
    ''' creates.
    ''' </summary>
    Private Sub MManagerLookup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _controller = New ManagerPropsController(Me)
        _state = New ManagerState(Me)

        manager = BO.ManagerBO.GetAll(Nothing)

        GridSettingsInit()

        ManagerSelectorGrid.DataLoad(gridSettings, Controller, manager.Manager, False)

        SearchToolBarInit()

        ManagerSelectorGrid.RefreshView()

        ClientSizeInit()

        SelectCurrendManager()

        ' Places the form's top-left corner 400 pixels left of the anchor's right edge, level with
        ' the anchor's top, converted to screen coordinates.
        Me.DesktopLocation = _anchorControl.PointToScreen(New System.Drawing.Point(_anchorControl.Width - 400, 0))
    End Sub

#Region "SearchToolbar"

    ''' <summary>
    ''' The search toolbar offers one entry per visible grid column, as title and name. Its
    ''' SelectItemName later chooses which cell the search reads.
    ''' </summary>
    Private Sub SearchToolBarInit()
        _searchToolbar = New OBVEVO.UIBase.SearchControl
        ManagerSelectorToolbar.Items.Add(_searchToolbar)

        For Each column As USettings.ColumnSettings In gridSettings.GetVisibleColumns
            _searchToolbar.AddItem(column.Title, column.Name)
        Next

        AddHandler _searchToolbar.VirtualTextBox.TextChanged, AddressOf _searchToolbar_Changed
    End Sub
#End Region

#Region "GridInit"

    Private Sub GridSettingsInit()
        ManagerSelectorGrid.StartLoading()

        ColumnsSettingsInit()
        ManagerSelectorGridInit()

        ManagerSelectorGrid.EndLoading()
    End Sub

    ''' <summary>
    ''' The height is 18 per data row plus the toolbar height plus 8. For example, 10 managers give
    ''' 180 + toolbar + 8.
    ''' </summary>
    Private Sub ClientSizeInit()
        Dim gridHeight As Integer = 18 * ManagerSelectorGrid.Grid.DataRows.Count

        Me.ClientSize = New Size(Me.ClientSize.Width, ManagerSelectorToolbar.Height + gridHeight + 8)

        ' Narrows the second column by 15 pixels each time this runs.
        ManagerSelectorGrid.Grid.Columns(1).Width = ManagerSelectorGrid.Grid.Columns(1).Width - 15
        _searchToolbar.SetWidth(ManagerSelectorToolbar.Width - 8)
    End Sub

    ''' <summary>
    ''' Finds the row whose hidden manager_id matches WorkspaceState.CurrentManagerId, makes it the
    ''' only selected and current row, scrolls it into view and stops. If no row matches, the
    ''' selection is left as it is.
    ''' </summary>
    Private Sub SelectCurrendManager()
        For Each iDataRow As Xceed.Grid.DataRow In ManagerSelectorGrid.Grid.DataRows

            Dim m_id As Guid = CType(iDataRow.Cells("manager_id").Value, Guid)

            If m_id = WorkspaceState.CurrentManagerId Then
                ManagerSelectorGrid.Grid.SelectedRows.Clear()
                ManagerSelectorGrid.Grid.SelectedRows.Add(iDataRow)
                ManagerSelectorGrid.Grid.CurrentRow = iDataRow
                iDataRow.BringIntoView()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' ColorReset runs first so earlier highlights are cleared even when the search is off or the
    ''' text is blank. The match is a case-insensitive substring test on the displayed text of the
    ''' chosen column, so "iv" matches "Ivanov".
    ''' </summary>
    Private Sub _searchToolbar_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        ColorReset()

        If _searchToolbar.IsSearch Then
            If _searchToolbar.VirtualTextBox.Text.Trim <> String.Empty Then

                Dim searchResults As New ArrayList()

                For Each iDataRow As Xceed.Grid.DataRow In ManagerSelectorGrid.Grid.DataRows
                    If (iDataRow.Cells.Item(_searchToolbar.SelectItemName).GetTextToPaint.ToUpper.IndexOf(_searchToolbar.VirtualTextBox.Text.ToUpper) <> -1) Then

                        iDataRow.BackColor = SystemColors.Highlight
                        iDataRow.ForeColor = SystemColors.ActiveCaptionText

                        searchResults.Add(iDataRow)
                    End If
                Next

                SearchResultsSelect(searchResults)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Restores the default window colours on every row, undoing search highlights.
    ''' </summary>
    Private Sub ColorReset()
        For Each iDataRow As Xceed.Grid.DataRow In ManagerSelectorGrid.Grid.DataRows
            iDataRow.BackColor = SystemColors.Window
            iDataRow.ForeColor = SystemColors.ControlText
        Next
    End Sub

    ''' <summary>
    ''' The manager_id column is defined so its cell value can be read by name in
    ''' SelectCurrendManager. The last-name column gets sort index 0 and ascending order, which
    ''' makes it the primary sort key.
    ''' </summary>
    Private Sub ColumnsSettingsInit()

        gridSettings = New USettings.GridSettings("Manager Selector", "", "", True)
        GridHelper.MakeColumn(gridSettings, "lastname", "Фамилия", 150, False, True)
        GridHelper.MakeColumn(gridSettings, "firstname", "Имя", 100, False, True)
        GridHelper.MakeColumn(gridSettings, "middlename", "Отчество", 150, True, True)
        GridHelper.MakeColumn(gridSettings, "manager_id", "Индекс управляющего", 0, True, False)

        gridSettings.GetColumnSettings("lastname").SortDirection = Xceed.Grid.SortDirection.Ascending
        gridSettings.GetColumnSettings("lastname").SortIndex = 0

    End Sub

    ''' <summary>
    ''' Makes the grid read-only with single-row selection and no row selector or header rows. It
    ''' also wires current-row changes to the state.
    ''' </summary>
    Private Sub ManagerSelectorGridInit()

        ManagerSelectorGrid.Grid.AllowCellNavigation = False
        ManagerSelectorGrid.Grid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        ManagerSelectorGrid.Grid.GridLineBackColor = Color.WhiteSmoke
        ManagerSelectorGrid.Grid.GridLineColor = Color.WhiteSmoke
        ManagerSelectorGrid.Grid.ReadOnly = True

        ManagerSelectorGrid.Grid.RowSelectorPane.Visible = False
        ManagerSelectorGrid.Grid.RowSelectorPane.Width = 0

        ManagerSelectorGrid.Grid.SelectionMode = SelectionMode.One
        ManagerSelectorGrid.Grid.ShowTreeLines = False

        ManagerSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        ManagerSelectorGrid.Grid.FixedHeaderRows.Clear()

        AddHandler ManagerSelectorGrid.Grid.CurrentRowChanged, AddressOf ManagerSelectorGrid_CurrentRowChanged

    End Sub

    ''' <summary>
    ''' Keeps _state.Row in step with the grid, including Nothing when no row is current.
    ''' </summary>
    Private Sub ManagerSelectorGrid_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If ManagerSelectorGrid.Grid.CurrentRow Is Nothing Then
            _state.Row = Nothing
        Else
            _state.Row = DirectCast(ManagerSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    ''' <summary>
    ''' An empty match list leaves the current row and selection unchanged. Otherwise the first
    ''' match in grid order becomes current and the only selected row, and it is scrolled to the top
    ''' of the view.
    ''' </summary>
    Private Sub SearchResultsSelect(ByVal aResults As ArrayList)

        If aResults.Count = 0 Then Exit Sub

        ManagerSelectorGrid.Grid.CurrentRow = DirectCast(aResults.Item(0), Xceed.Grid.DataRow)

        ManagerSelectorGrid.Grid.SelectedRows.Clear()
        ManagerSelectorGrid.Grid.SelectedRows.Add(ManagerSelectorGrid.Grid.CurrentRow)

        ManagerSelectorGrid.Grid.FirstVisibleRow = ManagerSelectorGrid.Grid.CurrentRow
    End Sub

#End Region

#End Region

End Class

End Namespace
