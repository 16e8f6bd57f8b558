' Shows a pop-up lookup of the manager's debtors, taken from the workspace state. The form
' preselects the current debtor, highlights rows matching the toolbar search box, and on OK
' records the chosen name and sends "BEnter" to its controller. Load fixes the order of setup. It
' creates the controller and state, binds the data, builds the toolbar from the controller's
' actions and configures the grid. Only then does it fill the grid, size the form from the row
' count, select the current debtor and place the form next to the parent. A CurrentRowChanged
' handler keeps the state's _currentRow matching the grid's current row.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Common.CS.USettings
Imports Xceed.SmartUI.Controls.ToolBar
Imports OBVEVO.Common.CS
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class DebtorSelectorForm
    Implements IView


#Region " Конструктор "
    Public Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        'Добавьте любой код инициализации после вызова InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private _parent As Control
    ''' <summary>
    ''' Supplies the control that Load uses to place the form 44 pixels right of that control's
    ''' top-left corner, in screen coordinates.
    ''' </summary>
    Public Sub New(ByVal parent As Control)
        Me.New()
        Me._parent = parent
    End Sub

#End Region

#Region " Реализация IView "
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return Me.m_Controller
        End Get
        Set(ByVal Value As IController)
            ' The setter casts to DebtorLookupController, so any other IController type raises
            ' InvalidCastException here.
            Me.m_Controller = CType(Value, DebtorLookupController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return Me.m_State
        End Get
        Set(ByVal Value As IState)
            Me.m_State = CType(Value, LookupState)
        End Set
    End Property
#End Region

#Region " Вспомогательные свойства, упрощающие обработку данных модели "
    ''' <summary>
    ''' DebtorID and ProcedureID both read the LookupState that Load creates.
    ''' </summary>
    Public ReadOnly Property DebtorID() As System.Guid
        Get
            Return Me.m_State.DebtorID
        End Get
    End Property

    Public ReadOnly Property ProcedureID() As System.Guid
        Get
            Return Me.m_State.ProcedureID
        End Get
    End Property
#End Region

#Region " Поля "
    Private m_Controller As DebtorLookupController
    Private m_State As LookupState
#End Region

#Region " Установка свойств контролов "
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return (CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)).AMAState
        End Get
    End Property

    Private Sub FormDeptorSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The controller and state are created on Load, not in the constructor, and both receive
        ' this form. SetUpToolBar reads m_Controller._actions, so this line has to come first.
        m_Controller = New DebtorLookupController(Me) : m_State = New LookupState(Me)
        Call Me.BindingDataSource()
        Call Me.SetUpToolBar()
        Call Me.SetUpGrids()
        ' Needs the settings built by SetUpGrids and the DS set by BindingDataSource, so both must
        ' run before this.
        DeptorSelectorGrid.DataLoad(Me.m_GridSettings, Controller, DS.Deptor, False)
        ' Sizing comes after loading because the height is derived from the number of loaded rows.
        Call Me.SetSizeForm()
        DeptorSelectorGrid.RefreshView()
        CarryingOutSelectionOfCurrentCompany()
        Me.DesktopLocation = _parent.PointToScreen(New Point(44, 0))
    End Sub

    ''' <summary>
    ''' Selects the first row whose deptor_id equals the workspace's current DebtorID and scrolls it
    ''' into view. If no row matches, the selection is left as it was.
    ''' </summary>
    Private Sub CarryingOutSelectionOfCurrentCompany()
        For Each row As Xceed.Grid.DataRow In Me.DeptorSelectorGrid.Grid.DataRows
            Dim rowID As Guid = CType(row.Cells("deptor_id").Value, Guid)
            If rowID = Me.AMAState.DebtorID Then
                Me.DeptorSelectorGrid.Grid.SelectedRows.Clear()
                Me.DeptorSelectorGrid.Grid.SelectedRows.Add(row)
                Me.DeptorSelectorGrid.Grid.CurrentRow = row
                row.BringIntoView()
                Exit For
            End If
        Next
    End Sub
    Dim DS As OBVEVO.Data.DeptorDS = Nothing

    Private Sub BindingDataSource()
        DS = AMAState.ManagerDeptors
    End Sub

    ''' <summary>
    ''' Counts at most 7 rows plus one more row of height, at 18 pixels each. With 3 debtors that
    ''' gives 18 * 4 = 72, and the client height becomes toolbar height + 72 - 2. Any count of 7 or
    ''' more gives 144.
    ''' </summary>
    Private Sub SetSizeForm()
        Dim nPageSize As Integer = Me.DeptorSelectorGrid.Grid.DataRows.Count
        If nPageSize > 7 Then nPageSize = 7

        Dim newHeight As Integer = 18 * (nPageSize + 1)

        Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, Me.DeptorSelectorToolbar.Height + newHeight - 2)

        ' With more than 30 rows, the first column is narrowed by 17 pixels.
        If Me.DeptorSelectorGrid.Grid.DataRows.Count > 30 Then
            Me.DeptorSelectorGrid.Grid.Columns(0).Width = Me.DeptorSelectorGrid.Grid.Columns(0).Width - 17
        End If
    End Sub

    Private m_GridSettings As USettings.GridSettings

    ''' <summary>
    ''' Only "name" gets a width of 375. The two id columns are created with width 0 but stay in the
    ''' settings, so their cells can still be read by name, as CarryingOutSelectionOfCurrentCompany
    ''' does with deptor_id. Rows are sorted ascending by name.
    ''' </summary>
    Private Sub SetUpDeptorSelectorGrid()
        m_GridSettings = New USettings.GridSettings("Deptor Selector", "", "", True)
        GridHelper.MakeColumn(m_GridSettings, "name", "Предприятие", 375, True, True)
        GridHelper.MakeColumn(m_GridSettings, "procedure_id", "Индекс процедуры", 0, True, False)
        GridHelper.MakeColumn(m_GridSettings, "deptor_id", "Индекс должника", 0, True, False)
        m_GridSettings.GetColumnSettings("name").SortDirection = Xceed.Grid.SortDirection.Ascending
        m_GridSettings.GetColumnSettings("name").SortIndex = 0
    End Sub

    Private _searchString As TextBoxTool

    ''' <summary>
    ''' Resets all highlighting first, so a blank or all-space search leaves every row plain.
    ''' Otherwise it does a case-insensitive substring match on the displayed name. The untrimmed
    ''' text is used for matching, so "bank" matches "First Bank" but " bank" with a leading space
    ''' does not match "Bank".
    ''' </summary>
    Private Sub _searchTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.ClearFormatting()

        If _searchString.VirtualTextBox.Text.Trim = String.Empty Then Exit Sub
        Dim dataRowList As New ArrayList
        For Each dr As Xceed.Grid.DataRow In Me.DeptorSelectorGrid.Grid.DataRows
            Dim text As String = dr.Cells("name").GetTextToPaint
            If text.ToUpper.IndexOf(Me._searchString.VirtualTextBox.Text.ToUpper) <> -1 Then
                CType(dr, Xceed.Grid.GridElement).BackColor = SystemColors.HotTrack
                CType(dr, Xceed.Grid.GridElement).ForeColor = SystemColors.ActiveCaptionText
                dataRowList.Add(dr)
            End If
        Next dr
        Me.SetCurrent(dataRowList)
    End Sub

    ''' <summary>
    ''' With no matches nothing changes. Otherwise the first match becomes the current row and the
    ''' only selected row, and it is scrolled to the top of the view.
    ''' </summary>
    Private Sub SetCurrent(ByVal array As ArrayList)
        If array.Count = 0 Then Exit Sub

        Me.DeptorSelectorGrid.Grid.CurrentRow = CType(array(0), Xceed.Grid.DataRow)
        Me.DeptorSelectorGrid.Grid.SelectedRows.Clear()
        Me.DeptorSelectorGrid.Grid.SelectedRows.Add(Me.DeptorSelectorGrid.Grid.CurrentRow)
        Me.DeptorSelectorGrid.Grid.FirstVisibleRow = Me.DeptorSelectorGrid.Grid.CurrentRow
    End Sub

    Private Sub ClearFormatting()
        For Each row As Xceed.Grid.DataRow In Me.DeptorSelectorGrid.Grid.DataRows
            CType(row, Xceed.Grid.GridElement).BackColor = SystemColors.Window
            CType(row, Xceed.Grid.GridElement).ForeColor = SystemColors.ControlText
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the grid's current row into the state, storing Nothing when no row is current.
    ''' </summary>
    Private Sub GridChangedDeptor(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.DeptorSelectorGrid.Grid.CurrentRow Is Nothing Then
            Me.m_State._currentRow = Nothing
        Else
            Me.m_State._currentRow = CType(Me.DeptorSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    Private Sub SetUpGridProperties()
        DeptorSelectorGrid.Grid.AllowCellNavigation = False
        DeptorSelectorGrid.Grid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DeptorSelectorGrid.Grid.GridLineBackColor = Color.WhiteSmoke
        DeptorSelectorGrid.Grid.GridLineColor = Color.WhiteSmoke
        DeptorSelectorGrid.Grid.ReadOnly = True

        DeptorSelectorGrid.Grid.RowSelectorPane.Visible = False
        DeptorSelectorGrid.Grid.RowSelectorPane.Width = 0

        DeptorSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        DeptorSelectorGrid.Grid.ShowTreeLines = False

        DeptorSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        DeptorSelectorGrid.Grid.FixedHeaderRows.Clear()

        ' The handler is attached each time SetUpGrids runs, and that happens once per Load.
        AddHandler DeptorSelectorGrid.Grid.CurrentRowChanged, AddressOf GridChangedDeptor
    End Sub

    Private Sub SetUpGrids()
        ' Column and property setup is bracketed by StartLoading and EndLoading on the grid.
        DeptorSelectorGrid.StartLoading()
        Call Me.SetUpDeptorSelectorGrid()
        Call Me.SetUpGridProperties()
        DeptorSelectorGrid.EndLoading()
    End Sub

    Private Sub SetUpToolBar()
        ' Toolbar items come from the controller's actions. The item named "Search" is cast to
        ' TextBoxTool, so it must exist with that type.
        Call ToolBarHelper.SetUpToolBar(Me.DeptorSelectorToolbar, Me.m_Controller._actions, CType(Me, IView), New IconList().GetType())

        'Поиск текстового поля
        _searchString = CType(Me.DeptorSelectorToolbar.Items("Search"), TextBoxTool)
        ' The search box fills the toolbar width less 4 pixels, and its text changes drive the row
        ' highlighting.
        _searchString.Width = Me.DeptorSelectorToolbar.Width - 4
        AddHandler _searchString.VirtualTextBox.TextChanged, AddressOf _searchTextBox_TextChanged
    End Sub

#End Region
    
#Region " Вспомогательные контролы "
    Private Sub Cancel_Execute(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Does nothing when no row is current. Otherwise it stores the displayed name before sending
    ''' "BEnter" and closing, so the caller can read SelectedDebtorName after the form has closed.
    ''' </summary>
    Public Sub OnOkClicked(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim row As Xceed.Grid.DataRow = CType(Me.DeptorSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        If row Is Nothing Then Exit Sub
        SelectedDebtorName = row.Cells("name").GetTextToPaint
        Me.m_Controller.DoCommand("BEnter")
        Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Stays an empty string when the form is cancelled or closed without a current row.
    ''' </summary>
    Public SelectedDebtorName As String = ""
End Class
End Namespace
