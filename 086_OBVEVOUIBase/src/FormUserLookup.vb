' Shows the enterprise users in a grid so one can be picked, starting on the state's current user,
' and highlights users whose name matches text typed in the toolbar search box. The Load handler
' creates the controller and state, fetches the users, builds the toolbar and the column settings,
' loads the grid, sizes the form to the row count, selects the current user and places the form
' next to the calling control. Current-row changes are copied into the state, and UserId reads the
' state's current user.
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Helpers
Imports Xceed.Grid
Imports Xceed.SmartUI.Controls.ToolBar
Imports System.Drawing

Public Class FormUserLookup
    Inherits System.Windows.Forms.Form
    Implements IView

#Region "Data"
    Private mController As UserLookupController = Nothing
    Private mModel As UserLookupState = Nothing

    Private mCallControl As System.Windows.Forms.Control
    Private mDs As Data.UserDS = Nothing

    Private mSettings As USettings.GridSettings
    Private SearchTextBox As TextBoxTool
#End Region

    Public Sub New()
        MyBase.New()

        'Required by the Windows Form Designer
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Load reads mCallControl to place the form, so the form must be built through this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal callcontrol As Control)
        Me.New()
        mCallControl = callcontrol
    End Sub

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return mController
        End Get
        Set(ByVal Value As IController)
            mController = CType(Value, UserLookupController)
        End Set
    End Property
    Public Property [State]() As IState Implements IView.State
        Get
            Return mModel
        End Get
        Set(ByVal Value As IState)
            mModel = CType(Value, UserLookupState)
        End Set
    End Property

    ''' <summary>
    ''' Reads the state's current user, which may differ from the highlighted grid row.
    ''' </summary>
    Public ReadOnly Property UserId() As Guid
        Get
            Return CType(Me.State, UserLookupState).CurrentUser.user_id
        End Get
    End Property

    ''' <summary>
    ''' The steps run in a set order: the controller must exist before SetUpToolBar reads its
    ''' actions, and mSettings must exist before DataLoad. The grid must be loaded before SetUpView
    ''' counts rows and SelectCurrentUser scans them.
    ''' </summary>
    Private Sub FormUserLookup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mController = New UserLookupController(Me)
        mModel = New UserLookupState(Me)
        mDs = Data.BO.UserBO.GetEnterpriseUsers

        SetUpToolBar()
        SetUpGrid()
        UserSelectorGrid.DataLoad(mSettings, Controller, mDs.User, False)
        UserSelectorGrid.RefreshView()
        SetUpView()
        SelectCurrentUser()

        ' Puts the form's top-left corner on the calling control's top edge, 400 pixels in from
        ' its right end; for a control 500 wide that is x = 100 in its own coordinates, then
        ' converted to screen coordinates.
        DesktopLocation = mCallControl.PointToScreen(New Point(mCallControl.Width - 400, 0))
    End Sub

#Region "SetUp"

    Private Sub SetUpToolBar()
        ToolBarHelper.SetUpToolBar(UserSelectorToolbar, mController.ToolbarActions, Me, New IconList().GetType)
        SearchTextBox = CType(UserSelectorToolbar.Items("Search"), TextBoxTool)
        ' Stretches the search box to the toolbar width minus 4 so it fills the bar.
        SearchTextBox.Width = UserSelectorToolbar.Width - 4
        AddHandler SearchTextBox.VirtualTextBox.TextChanged, AddressOf SearchTextBoxTextChanged
    End Sub

    Private Sub SetUpGrid()
        UserSelectorGrid.StartLoading()

        SetUpGridSettings()
        FormatGrid()

        UserSelectorGrid.EndLoading()
    End Sub

    Private Sub SetUpView()
        Dim totalHeight As Integer
        ' Allows 33 pixels per row; with 10 users that is 330, and the client area becomes toolbar
        ' height + 330 + 8.
        totalHeight = 33 * (Me.UserSelectorGrid.Grid.DataRows.Count)
        Me.ClientSize = New Size(Me.ClientSize.Width, Me.UserSelectorToolbar.Height + totalHeight + 8)

        ' Narrows the second grid column by 15 pixels from whatever width it has at this point.
        UserSelectorGrid.Grid.Columns(1).Width = UserSelectorGrid.Grid.Columns(1).Width - 15
    End Sub

    ''' <summary>
    ''' Compares each row's user_id cell with the state's current user. The first match becomes the
    ''' only selected row and the current row, and is scrolled into view. With no match, the
    ''' selection is left as it was.
    ''' </summary>
    Private Sub SelectCurrentUser()
        Dim row As Xceed.Grid.DataRow
        For Each row In UserSelectorGrid.Grid.DataRows
            Dim rowUserId As Guid = CType(row.Cells("user_id").Value, Guid)
            If rowUserId = CType(Me.State, UserLookupState).CurrentUser.user_id Then
                UserSelectorGrid.Grid.SelectedRows.Clear()
                UserSelectorGrid.Grid.SelectedRows.Add(row)
                UserSelectorGrid.Grid.CurrentRow = row
                row.BringIntoView()

                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears old highlights, then does a case-insensitive substring match of the typed text
    ''' against each row's displayed full name; typing "iv" matches "Ivanov". Only the empty check
    ''' trims the text, so surrounding spaces still take part in the match. Text made only of spaces
    ''' just clears the highlights.
    ''' </summary>
    Private Sub SearchTextBoxTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ClearBackGroundFoundedUsers()
        If SearchTextBox.VirtualTextBox.Text.Trim <> String.Empty Then
            Dim arr As New ArrayList
            For Each row As Xceed.Grid.DataRow In UserSelectorGrid.Grid.DataRows
                If row.Cells("fullname").GetTextToPaint.ToUpper.IndexOf(SearchTextBox.VirtualTextBox.Text.ToUpper) <> -1 Then
                    row.BackColor = SystemColors.Highlight
                    row.ForeColor = SystemColors.ActiveCaptionText
                    arr.Add(row)
                End If
            Next
            ' Moves the grid to the first match; an empty list leaves the position unchanged.
            SplitToPage(arr)
        End If
    End Sub

    ''' <summary>
    ''' Restores default colours on every row so rows that no longer match are not left highlighted.
    ''' </summary>
    Private Sub ClearBackGroundFoundedUsers()
        For Each row As Xceed.Grid.DataRow In UserSelectorGrid.Grid.DataRows
            row.BackColor = SystemColors.Window
            row.ForeColor = SystemColors.ControlText
        Next
    End Sub

    ''' <summary>
    ''' Rows are sorted ascending by login. The user_id column has width 0, but it must exist
    ''' because SelectCurrentUser reads its cells.
    ''' </summary>
    Private Sub SetUpGridSettings()
        'Колонки
        mSettings = New USettings.GridSettings("EnterpriseUserList", "", "", True)
        GridHelper.MakeColumn(mSettings, "login", "Логин", 100, True, True)
        mSettings.GetColumnSettings("login").SortIndex = 0
        mSettings.GetColumnSettings("login").SortDirection = SortDirection.Ascending
        GridHelper.MakeColumn(mSettings, "fullname", "Имя пользователя", 300, True, True)
        GridHelper.MakeColumn(mSettings, "user_id", "Индекс пользователя", 0, True, False)

    End Sub

    ''' <summary>
    ''' Makes the grid a read-only, single-selection list with no row selector and no fixed header
    ''' rows. It also attaches the current-row handler before SelectCurrentUser runs.
    ''' </summary>
    Private Sub FormatGrid()
        UserSelectorGrid.Grid.AllowCellNavigation = False
        UserSelectorGrid.Grid.Font = New Font("Tahoma", 9.75!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
        UserSelectorGrid.Grid.GridLineBackColor = Color.WhiteSmoke
        UserSelectorGrid.Grid.GridLineColor = Color.WhiteSmoke
        UserSelectorGrid.Grid.ReadOnly = True
        UserSelectorGrid.Grid.RowSelectorPane.Visible = False
        UserSelectorGrid.Grid.RowSelectorPane.Width = 0
        UserSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        UserSelectorGrid.Grid.ShowTreeLines = False
        UserSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        UserSelectorGrid.Grid.FixedHeaderRows.Clear()
        AddHandler UserSelectorGrid.Grid.CurrentRowChanged, AddressOf GridCurrentRowChanged
    End Sub

    ''' <summary>
    ''' Keeps the state's CurrentRow in step with the grid, setting it to Nothing when no row is
    ''' current.
    ''' </summary>
    Private Sub GridCurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If UserSelectorGrid.Grid.CurrentRow Is Nothing Then
            mModel.CurrentRow = Nothing
        Else
            mModel.CurrentRow = CType(UserSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    ''' <summary>
    ''' Makes the first matching row current and the only selected row, then scrolls it to the top
    ''' of the visible area.
    ''' </summary>
    Private Sub SplitToPage(ByVal arr As ArrayList)
        If arr.Count <> 0 Then
            UserSelectorGrid.Grid.CurrentRow = CType(arr.Item(0), Xceed.Grid.DataRow)
            UserSelectorGrid.Grid.SelectedRows.Clear()
            UserSelectorGrid.Grid.SelectedRows.Add(UserSelectorGrid.Grid.CurrentRow)
            UserSelectorGrid.Grid.FirstVisibleRow = UserSelectorGrid.Grid.CurrentRow
        End If
    End Sub
#End Region

End Class
