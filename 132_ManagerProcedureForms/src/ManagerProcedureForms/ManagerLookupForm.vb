' Shows every manager in a read-only grid sorted by last name, lets the user search one chosen
' column with highlighted matches, and exposes the picked manager's id through the view state.
' Load drives the whole setup in a fixed order: it creates the controller and state, fetches the
' data, and builds the column settings and grid style, which also wires the current-row handler.
' It then loads the grid, adds the search box, sizes the form, preselects the workspace's current
' manager and places the form beside its owner control. From then on, every change of the grid's
' current row, whether from the user, the preselection or a search, is copied into
' lookupState.Row.
Imports System.Windows.Forms
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Common.CS.USettings
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.Grid
Imports Xceed.Utils
Imports Xceed.Utils.Threading
Imports Xceed.Grid.Collections
Imports Xceed.SmartUI
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Grid.Data
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
Public Class ManagerLookupForm
    Implements IView

    Private lookupController As ManagerPropsController
    Private lookupState As ManagerState
    ''' <summary>
    ''' Set only by the constructor that takes an owner control; Load reads it to place the form's
    ''' top-left corner 400 pixels left of the control's right edge.
    ''' </summary>
    Private curControl As Control
    Private managersDS As ManagerDS = Nothing
    ''' <summary>
    ''' Built by InitGridSettings, then used both by DataLoad and to fill the search box's column
    ''' list.
    ''' </summary>
    Private _gridSettings As GridSettings
    Private searchControl As SearchControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Analytics
        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    Public Sub New(ByVal ownerControl As Control)
        ' Chaining to the parameterless constructor runs designer initialisation and the analytics
        ' call before the owner control is stored.
        Me.New()
        Me.curControl = ownerControl
    End Sub

#Region "Properties"
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return Me.lookupController
        End Get
        Set(ByVal Value As IController)
            ' Any controller other than a ManagerPropsController fails this cast.
            Me.lookupController = CType(Value, ManagerPropsController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return Me.lookupState
        End Get
        Set(ByVal Value As IState)
            Me.lookupState = CType(Value, ManagerState)
        End Set
    End Property

    Public ReadOnly Property ManagerID() As Guid
        Get
            ' Reads straight from lookupState, which exists only after Load has run.
            Return Me.lookupState.ManagerID
        End Get
    End Property
#End Region

#Region "Private methods"
    Private ReadOnly Property CurrentAmaState() As WorkspaceState
        Get
            ' Casts the shared controller instance to MainController; any other controller type
            ' makes this cast fail.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Private Sub FormManagerLookup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load creates a fresh controller and state, replacing any that were assigned earlier
        ' through the Controller and State properties.
        Me.lookupController = New ManagerPropsController(Me)
        Me.lookupState = New ManagerState(Me)
        Me.managersDS = ManagerBO.GetAll(Nothing)
        ' Обрабатываем грид
        Me.InitGridControl()
        Me.ManagerSelectorGrid.DataLoad(Me._gridSettings, Me.Controller, Me.managersDS.Manager, False)
        ' Must come after InitGridControl, since the search items are taken from the visible
        ' columns of _gridSettings.
        Me.InitSearchToolbarButton()
        Me.ManagerSelectorGrid.RefreshView()
        Me.SetMinAppropriateIntegralContainerSize()
        ' Runs after the grid is loaded and refreshed, so the loop has data rows to compare
        ' against.
        Me.SelectManager()

        ' Позиционируем стартовый центр формы относительно контрола
        Me.DesktopLocation = curControl.PointToScreen(New System.Drawing.Point(curControl.Width - 400, 0))

    End Sub

    Private Sub InitSearchToolbarButton()
        Me.searchControl = New SearchControl()
        Me.ManagerSelectorToolbar.Items.Add(Me.searchControl)

        ' заполняем расстановку кнопок
        For Each column As ColumnSettings In Me._gridSettings.GetVisibleColumns()
            ' The title is what the user sees; the name comes back later as SelectItemName and
            ' picks the cell to search in each row.
            Me.searchControl.AddItem(column.Title, column.Name)
        Next

        ' The cast requires SearchControl to be a TextBoxTool; every text change reruns the whole
        ' search.
        AddHandler DirectCast(Me.searchControl, TextBoxTool).VirtualTextBox.TextChanged, AddressOf Me.OnSearchTextChanged
    End Sub

    ''' <summary>
    '''     Заполняет данными грид управляющих.
    ''' </summary>
    Private Sub InitGridControl()
        ' Settings and styling are applied between StartLoading and EndLoading as one batch.
        ManagerSelectorGrid.StartLoading()

        ' проставляем настройки столбцов
        Me.InitGridSettings()

        ' проставляем настройки грида
        Me.InitGridContolSettings()

        ManagerSelectorGrid.EndLoading()
    End Sub

    ''' <summary>
    '''     Устанавливает размеры формы
    ''' </summary>
    Private Sub SetMinAppropriateIntegralContainerSize()
        ' The height allows 18 pixels per row, so 10 rows with a 25-pixel toolbar give a client
        ' height of 25 + 180 + 8 = 213.
        Dim integralContainerMinHeight As Integer = 18 * ManagerSelectorGrid.Grid.DataRows.Count
        Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, ManagerSelectorToolbar.Height + integralContainerMinHeight + 8)
        ' Column index 1 loses 15 pixels on each call; Load calls this once.
        ManagerSelectorGrid.Grid.Columns(1).Width = ManagerSelectorGrid.Grid.Columns(1).Width - 15
        Me.searchControl.SetWidth(ManagerSelectorToolbar.Width - 8)
    End Sub

    ''' <summary>
    '''     Устанавливает курсор на текущего управляющего
    ''' </summary>
    Private Sub SelectManager()
        For Each row As Xceed.Grid.DataRow In Me.ManagerSelectorGrid.Grid.DataRows
            ' Each row's manager_id cell is cast to Guid, so a cell holding anything else throws
            ' here.
            If (CType(row.Cells("manager_id").Value, Guid) = WorkspaceState.CurrentManagerId) Then
                Me.ManagerSelectorGrid.Grid.SelectedRows.Clear()
                Me.ManagerSelectorGrid.Grid.SelectedRows.Add(row)
                ' Setting CurrentRow raises CurrentRowChanged, so lookupState.Row follows
                ' this preselection. If no row holds the current manager's id, nothing is
                ' selected.
                Me.ManagerSelectorGrid.Grid.CurrentRow = row
                row.BringIntoView()
                ' Only the first row with a matching id is selected.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    '''     Фильтрует записи по нажатой клавиши
    ''' </summary>
    Private Sub OnSearchTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Обнуляем цвета
        Me.ClearSearchResult()

        ' When searching is off or the text is blank, the only effect is the colour reset above.
        ' Trim applies only to this emptiness test: the match below uses the raw text, so a
        ' trailing space must also be present in the cell.
        If (searchControl.IsSearch AndAlso searchControl.VirtualTextBox.Text.Trim() <> String.Empty) Then
            Dim matchingRows As ArrayList = New ArrayList()
            For Each currentRow As Xceed.Grid.DataRow In Me.ManagerSelectorGrid.Grid.DataRows
                ' The match is a case-insensitive substring test on the painted cell text; for
                ' example, "ива" matches "Иванов" because both sides are upper-cased first.
                If (currentRow.Cells(searchControl.SelectItemName).GetTextToPaint().ToUpper().IndexOf(searchControl.VirtualTextBox.Text.ToUpper()) <> -1) Then
                    currentRow.BackColor = System.Drawing.SystemColors.Highlight
                    currentRow.ForeColor = System.Drawing.SystemColors.ActiveCaptionText

                    matchingRows.Add(currentRow)
                End If
            Next

            ' Matches are collected in DataRows order, so the first one found becomes the current
            ' row.
            Me.CorrectCurentRow(matchingRows)
        End If
    End Sub

    ''' <summary>
    '''     Очищает результаты поиска
    ''' </summary>
    Private Sub ClearSearchResult()
        For Each row As Xceed.Grid.DataRow In Me.ManagerSelectorGrid.Grid.DataRows
            ' Every row returns to the default colours, so highlights from an earlier search never
            ' pile up.
            row.BackColor = System.Drawing.SystemColors.Window
            row.ForeColor = System.Drawing.SystemColors.ControlText
        Next
    End Sub

    ''' <summary>
    '''     Настраивает структуру грида
    ''' </summary>
    Private Sub InitGridSettings()
        _gridSettings = New GridSettings("Manager Selector", String.Empty, String.Empty, True)

        GridHelper.MakeColumn(_gridSettings, "lastname", "Фамилия", 150, False, True)
        GridHelper.MakeColumn(_gridSettings, "firstname", "Имя", 100, False, True)
        GridHelper.MakeColumn(_gridSettings, "middlename", "Отчество", 150, True, True)
        GridHelper.MakeColumn(_gridSettings, "manager_id", "Индекс управляющего", 0, True, False)

        ' сортируем грид
        _gridSettings.GetColumnSettings("lastname").SortDirection = SortDirection.Ascending
        ' Sort index 0 makes last name the primary sort key, in ascending order.
        _gridSettings.GetColumnSettings("lastname").SortIndex = 0
    End Sub

    ''' <summary>
    '''     Устанавливает стиль грида
    ''' </summary>
    Private Sub InitGridContolSettings()
        ' Together with single selection and read-only mode, this makes the grid act as a list of
        ' whole rows.
        ManagerSelectorGrid.Grid.AllowCellNavigation = False

        ManagerSelectorGrid.Grid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        ManagerSelectorGrid.Grid.GridLineBackColor = System.Drawing.Color.WhiteSmoke
        ManagerSelectorGrid.Grid.GridLineColor = System.Drawing.Color.WhiteSmoke
        ManagerSelectorGrid.Grid.ReadOnly = True
        ManagerSelectorGrid.Grid.RowSelectorPane.Visible = False
        ManagerSelectorGrid.Grid.RowSelectorPane.Width = 0
        ManagerSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        ManagerSelectorGrid.Grid.ShowTreeLines = False
        ManagerSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        ManagerSelectorGrid.Grid.FixedHeaderRows.Clear()

        ' This keeps lookupState.Row in step with the grid, and ManagerID is read from that
        ' state.
        AddHandler ManagerSelectorGrid.Grid.CurrentRowChanged, AddressOf Me.OnCurrentRowChanged
    End Sub

    ''' <summary>
    '''     Переключает select-ы
    ''' </summary>
    Private Sub OnCurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' With no current row, the state's Row is cleared rather than left on the previous
        ' manager.
        If (Me.ManagerSelectorGrid.Grid.CurrentRow Is Nothing) Then
            Me.lookupState.Row = Nothing
        Else
            Me.lookupState.Row = CType(Me.ManagerSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    ''' <summary>
    '''     Установка текущей строки
    ''' </summary>
    Private Sub CorrectCurentRow(ByVal matchingRows As ArrayList)
        If (matchingRows.Count <> 0) Then
            ' CurrentRow is set first so that CurrentRowChanged moves lookupState to the first
            ' match; selection and scrolling then follow. An empty list leaves the current row
            ' unchanged.
            ManagerSelectorGrid.Grid.CurrentRow = CType(matchingRows(0), Xceed.Grid.DataRow)
            ManagerSelectorGrid.Grid.SelectedRows.Clear()
            ManagerSelectorGrid.Grid.SelectedRows.Add(ManagerSelectorGrid.Grid.CurrentRow)
            ManagerSelectorGrid.Grid.FirstVisibleRow = ManagerSelectorGrid.Grid.CurrentRow
        End If
    End Sub

#End Region

End Class
End Namespace
