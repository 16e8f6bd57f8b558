' Lookup dialog form that acts as the view half of a controller pair: it owns a LightLookupState
' and a LightLookupController, hosts a search box in the toolbar above a results grid, and turns
' user input into named controller commands such as "SearchText", "Refresh", "Create", "BEnter"
' and "StopSearch". The constructor builds the state before the controller, then applies layout
' that reads the state. The Load event wires the search text handler and requests the first
' refresh, and closing stops any search before unhooking that handler. Keyboard and button
' handlers move focus between the search box and the grid.
Imports System.Windows.Forms
Imports System.Drawing
Imports Xceed.SmartUI.Controls.Buttons
Imports OBVEVO.UIBase.Lookup.LightLookup.SearchControl
Imports GARTARO.Localization

Namespace Lookup.LightLookup
Public Class FormLightLookup
    Inherits BaseLookupForm
    Implements IView

#Region "Properties"

    Private _controller As LightLookupController
    Private _state As LightLookupState

    Public Property Search As SearchControl

    Public Property Controller As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(value As IController)
            ' CType throws for any other controller type, so _controller stays a
            ' LightLookupController for the typed MyController accessor.
            _controller = CType(value, LightLookupController)
        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(value As IState)
            _state = CType(value, LightLookupState)
        End Set
    End Property

    Private Const SearchWatermarkText As String = "Поиск по списку"

    Public ReadOnly Property MyState As LightLookupState
        Get
            Return _state
        End Get
    End Property

    Public Overrides ReadOnly Property BaseState As ILookupState
        Get
            Return _state
        End Get
    End Property

    Public ReadOnly Property MyController As LightLookupController
        Get
            Return _controller
        End Get
    End Property

    Private ReadOnly _watermarkColor As Color = Color.Gray
    Private Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormLightLookup))

    Private lastSearchWord As String = String.Empty

#End Region

#Region "Constructor"

    Public Sub New(ByVal settings As LookupSettings)
        Xceed.Grid.Licenser.LicenseKey = "YOUR-XCEED-GRID-LICENSE-KEY"
        Xceed.SmartUI.Licenser.LicenseKey = "YOUR-XCEED-SMARTUI-LICENSE-KEY"
        Search = New SearchControl()
        InitializeComponent()
        ' State must exist before Form_Load() runs, because that method reads MyState.IsCreate and
        ' MyState.Settings.Title.
        _state = New LightLookupState(Me, settings)
        _controller = New LightLookupController(Me)
        ContentViewToolbar.Items.Add(Search)
        ' Calls the parameterless layout overload, not the Load event handler of the same name.
        Form_Load()
    End Sub

    ''' <summary>
    ''' The width expression Width + menu width + (button X − Width) reduces to button X + menu
    ''' width; with the button at X = 300 and a 20-pixel menu, the box becomes 320 wide.
    ''' </summary>
    Private Sub Form_Load()

        'Resize search
        Search.SetWidth(Search.Width + Search.menu.Bounds.Width + (pbButtonSearch.Location.X - Search.Width))
        Search.SetWatermarkText(SearchWatermarkText, _watermarkColor)
        ContentViewGrid.Grid.ScrollBars = Xceed.Grid.GridScrollBars.Vertical
        ContentViewGrid.Grid.FixedHeaderRows.Clear()
        lnkCreate.Visible = MyState.IsCreate

        Text = MyState.Settings.Title
        Search.menu.Visible = False

        pbButtonSearch.Image = IconList.GetImage("button_search_in_lookup_hover.png")

        Search.VirtualTextBox.BackColor = System.Drawing.Color.White
        ' The text colour follows the watermark flag, so placeholder text is grey and typed text
        ' is black.
        Search.VirtualTextBox.ForeColor = If(Search.IsWatermark, _watermarkColor, System.Drawing.Color.Black)

    End Sub

    'Search
    Private Sub Search_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A Boolean True sender is the explicit "search now" signal from the search button and the
        ' OK button, and it skips the unchanged-text check.
        If TypeOf sender Is Boolean AndAlso CBool(sender) Then
            Controller.DoCommand("SearchText")
            Return
        End If
        If Not lastSearchWord = Search.VirtualTextBox.Text Then
            ' While the watermark shows and the grid already has rows, the change is ignored and
            ' lastSearchWord is left untouched; with an empty grid, the search still runs.
            If Search.IsWatermark Then
                If ContentViewGrid.Grid.DataRows.Count <> 0 Then Return
            End If
            lastSearchWord = Search.VirtualTextBox.Text
            Controller.DoCommand("SearchText")
        End If
    End Sub

#End Region

#Region "Methods"

    'Select
    Public Overrides Sub SelectFirst()
        MyController.SelectFirst()
    End Sub

#End Region

#Region "Events"

    'FormLoad
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Paired with the RemoveHandler in Form_Closing, so text changes trigger searches only
        ' while the form is open.
        AddHandler Search.VirtualTextBox.TextChanged, AddressOf Search_OnTextChanged
        Controller.DoCommand("Refresh")
    End Sub

    'FormClose
    Private Sub Form_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The running search is stopped before the text handler is detached.
        Controller.DoCommand("StopSearch")
        RemoveHandler Search.VirtualTextBox.TextChanged, AddressOf Search_OnTextChanged
    End Sub

    'Button search
    Private Sub ButtonSearch_MouseDown(ByVal sender As Object, ByVal e As EventArgs) Handles pbButtonSearch.MouseDown
        pbButtonSearch.Image = IconList.GetImage("button_search_in_lookup_on.png")
    End Sub

    Private Sub ButtonSearch_MouseUp(ByVal sender As Object, ByVal e As EventArgs) Handles pbButtonSearch.MouseUp
        pbButtonSearch.Image = IconList.GetImage("button_search_in_lookup_hover.png")
        Search_OnTextChanged(True, Nothing)
    End Sub

    'Form resize
    Private Sub FormSearchResize(sender As Object, e As EventArgs) Handles Me.Resize
        Search.SetWidth(Search.Width + Search.menu.Bounds.Width + (pbButtonSearch.Location.X - Search.Width))
    End Sub

    'Toolbar resize
    Private Sub ContentViewToolbar_Resize(sender As Object, e As EventArgs) Handles ContentViewToolbar.Resize
        ' Width is the toolbar width less 5 pixels, so a 400-pixel toolbar gives 395; this
        ' replaces the button-based width set on form resize.
        Search.SetWidth(ContentViewToolbar.Width - 5)
    End Sub

    'Устанавливаем фокус на поиск при появлении формы
    Private _first As Boolean = True

    Private Sub ContentViewToolbar_Paint(sender As Object, e As PaintEventArgs) Handles ContentViewToolbar.Paint
        ' _first limits the automatic focus on the search box to the first toolbar paint.
        If _first AndAlso Not Search.Selected Then
            Search.Select()
            _first = False
        End If
    End Sub

    'Select item
    Private Sub Select_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Pressing OK while typing in the search box runs the search instead of choosing a row.
        If Search.Focused Then
            Search_OnTextChanged(True, Nothing)
        Else
            Controller.DoCommand("BEnter")
        End If
    End Sub

    'Create
    Private Sub Create_Click(sender As Object, e As EventArgs) Handles lnkCreate.Click
        Controller.DoCommand("Create")
    End Sub

    'Form KeyDown
    Private Sub FormLookup_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Close()
            Case Keys.Insert
                ' Only a bare Insert creates an item; Shift+Insert and Ctrl+Insert are left
                ' unhandled.
                If Not e.Shift AndAlso Not e.Control Then
                    Controller.DoCommand("Create")
                    e.Handled = True
                End If
            Case Keys.Up, Keys.Down
                If Not ContentViewGrid.Focused Then
                    ContentViewGrid.Focus()
                End If
            Case Else
                ' Any other key sends focus to the search box, and setting the selection start to
                ' Integer.MaxValue puts the caret at the end of the existing text.
                If Not Search.Focused Then
                    Search.Select()
                    Search.VirtualTextBox.SelectionStart = Integer.MaxValue
                End If
        End Select
    End Sub

#End Region

End Class
End Namespace
