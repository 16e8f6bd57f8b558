' A Windows form that lists document templates in an Xceed grid, marks whether each template's
' file exists on disk, and lets the user search, group and open templates for editing. The
' constructor creates a TemplateController and a TemplateState for this form and sets the starting
' filter. Load then builds the toolbar and grid columns, and RefreshGrid loads the rows through
' ProcedureActions and binds them. User actions go to the controller as named commands such as
' "GroupByCategory", "Resize", "CheckStatus" and "EditTemplate". The state keeps the current
' filter, the excluded flag and the selected row. On close, the window size and grid layout are
' written back to the settings.
Imports OBVEVO
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Helpers
Imports Xceed.SmartUI.Controls.ToolBar
Imports OBVEVO.Reports

Namespace ManagerProcedureForms
''' <summary>
''' Отображает список шаблонов (excel, word)
''' </summary>
Public Class TemplateListForm
    Implements IView

    ''' <summary>
    ''' Created in the constructor with this form as its view, and called through DoCommand and
    ''' CheckedCommand by the grid, toolbar and buttons.
    ''' </summary>
    Private _controller As TemplateController = Nothing
    Private _state As TemplateState = Nothing
    Private Const FormTitle = "Список шаблонов"
    Private _formSettings As USettings.FormSettings = Nothing
    Private _currentId As Long = -1
    ''' <summary>
    ''' Column layout stored under the key "GridTemplates". It is built in SetWindowsSettings and
    ''' saved on close only when form settings were found.
    ''' </summary>
    Public _gridSettings As USettings.GridSettings
    'временные данные
    Private _documentGroupValues As DocumentGroupValuesDS
    ''' <summary>
    ''' Fetched once, in the constructor, before the designer controls exist.
    ''' </summary>
    Private _actionDocuments As ActionDocumentDS
    ''' <summary>
    ''' Looked up by key from the toolbar in Load. RefreshGrid selects the item that matches the
    ''' current grouping.
    ''' </summary>
    Public _groupByCombo As ComboBoxTool
    Public _searchTextBox As TextBoxTool
    ''' <summary>
    ''' Added to the toolbar at runtime. Its text drives TextBoxTool_Change, and RefreshAll
    ''' reapplies that search after a refresh.
    ''' </summary>
    Private _searchControl As OBVEVO.UIBase.SearchControl
    Private _searchLabel As LabelTool


    Public Sub New()
        _actionDocuments = BO.ActionDocumentBO.GetAll()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _controller = New TemplateController(Me)
        _state = New TemplateState(Me)
        ' This must be set before Load runs, because LoadData and UpdateTitle both read
        ' CurrentFilter.
        _state.CurrentFilter = "UserDocumentFilter"

        'считываем позицию окна
        Setup()

        ' The screen is reported under the caption set by the designer, since UpdateTitle has not
        ' run yet.
        Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

#Region "Implementation of IView"

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As IController)
            ' CType throws if the value is not a TemplateController. Nothing is accepted.
            _controller = CType(value, TemplateController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As IState)
            ' CType throws if the value is not an TemplateState. Nothing is accepted.
            _state = CType(value, TemplateState)
        End Set
    End Property

#End Region


#Region "Window`s position"

    ''' <summary>
    ''' Restores only width and height from the application settings, not the window position.
    ''' </summary>
    Private Sub Setup()
        Me.Width = Common.Settings.Instance.ADocTplWindowWidth
        Me.Height = Common.Settings.Instance.ADocTplWindowHeight
    End Sub

#End Region

#Region "Tasks Report"

    '''<summary>
    '''настраиваем настройки отображения грида
    '''</summary>
    Private Sub SetWindowsSettings()
        ' If no stored settings exist, a new object is created. Its default columns are added only
        ' when it has no columns, so a layout the user saved earlier is kept.
        _gridSettings = CType(USettings.UserSettings.Instance.GetGridSettings(("GridTemplates"), "", ""), USettings.GridSettings)
        If _gridSettings Is Nothing Then
            _gridSettings = New Common.CS.USettings.GridSettings("GridTemplates", "", "", True)
        End If
        If _gridSettings.Columns.Count = 0 Then
            GridHelper.MakeColumn(_gridSettings, "status", "Статус", 20, True)
            GridHelper.MakeColumn(_gridSettings, "documentname", "Наименование", 400, True)
            GridHelper.MakeColumn(_gridSettings, "extend", "Тип", 40, True)
            GridHelper.MakeBooleanColumn(_gridSettings, "excluded", "Исключен", 70, True, True)
            GridHelper.MakeBooleanColumn(_gridSettings, "editable", "Клонируемый", 90, True, True)
            GridHelper.MakeColumn(_gridSettings, "actionname", "Мероприятие", 200, True, True)
            GridHelper.MakeColumn(_gridSettings, "groupname", "Категория", 200, True, False)
            GridHelper.MakeColumn(_gridSettings, "procname", "Раздел", 200, True, False)
        End If
    End Sub

    ''' <summary>
    ''' This may leave _formSettings as Nothing. SetWindowsSettingsOnClosed then skips saving the
    ''' grid layout and the user settings file.
    ''' </summary>
    Private Sub ReadFormSettings()
        _formSettings = CType(USettings.UserSettings.Instance.GetFormSettings(Me.Name, ""), USettings.FormSettings)
    End Sub

    ''' <summary>
    ''' настраиваем состояния окна на закрытие
    ''' сохраним текущее положение на экране
    ''' </summary>
    Private Sub SetWindowsSettingsOnClosed()
        ' The size in Common.Settings is written on every close, whether or not per-user form
        ' settings exist.
        Common.Settings.Instance.ADocTplWindowHeight = Me.Height
        Common.Settings.Instance.ADocTplWindowWidth = Me.Width

        If Not _formSettings Is Nothing Then
            _formSettings.Height = Me.Height
            _formSettings.Width = Me.Width
            _formSettings.WindowState = Me.WindowState
            _formSettings.XPos = Me.Location.X
            _formSettings.YPos = Me.Location.Y
            If Not _gridSettings Is Nothing Then
                _gridSettings.Save(BaseXceedListControl1.Grid)
            End If
            ' The read-only flag is cleared on the settings file before saving it.
            Common.Util.SetNotReadOnly(USettings.UserSettings.Instance.FullPath)
            USettings.UserSettings.Instance.Save()
        End If
    End Sub

#End Region

#Region "Controls events"

    ''' <summary>
    ''' настраиваем вид и потом грузим данные
    ''' </summary>
    Private Sub FormTemplates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' StartLoading here is paired with EndLoading at the end of Load, so everything in between
        ' runs inside that loading bracket.
        BaseXceedListControl1.StartLoading()

        ReadFormSettings()
        BaseXceedListControl1.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        'настраиваем отображение грида
        SetWindowsSettings()

        ' Keeps TemplateState.CurrentTemplate in step with the selected grid row.
        AddHandler BaseXceedListControl1.Grid.CurrentRowChanged, AddressOf CurrentRowChanged
        ' The toolbar is built from the controller's actions. The "GroupBy" and "Search" items are
        ' then looked up by key from it.
        ToolBarHelper.SetUpToolBar(SmartToolBar1, _controller.MainActions, Me, (New IconList).GetType())

        _groupByCombo = CType(SmartToolBar1.Items("GroupBy"), ComboBoxTool)
        _groupByCombo.Width = 250
        _searchTextBox = CType(SmartToolBar1.Items("Search"), TextBoxTool)
        ' Scaled for screen DPI: at 144 DPI the factor is 1.5, so 300 becomes 450 pixels.
        _searchTextBox.Width = GetTextBoxWidth(300)

        _searchLabel = New LabelTool
        _searchControl = New OBVEVO.UIBase.SearchControl
        ' Appended after the toolbar is built, so ShowSearchTextBox finds these items after the
        ' existing ones.
        SmartToolBar1.Items.Add(_searchLabel)
        SmartToolBar1.Items.Add(_searchControl)
        _searchControl.AddItem("Наименование", "documentname")

        ShowSearchTextBox()
        AddHandler CType(_searchControl, TextBoxTool).VirtualTextBox.TextChanged, AddressOf TextBoxTextChanged
        AddHandler _searchTextBox.VirtualTextBox.TextChanged, AddressOf TextBoxTool2TextChanged

        ' Calls the inherited Control.Refresh, which repaints the form before the data is loaded.
        Refresh()


        ' RefreshGrid reads the grouping that is checked at this moment. The "GroupByCategory"
        ' command is issued only after that.
        RefreshGrid()
        Controller.DoCommand("GroupByCategory")
        BaseXceedListControl1.EndLoading()
    End Sub

    ''' <summary>
    ''' Multiplies baseWidth by DpiX/96 and truncates the result to an integer with CInt.
    ''' </summary>
    Private Function GetTextBoxWidth(ByVal baseWidth As Integer) As Integer

        Dim result As Integer

        Using g = CreateGraphics()
            Dim sngScale As Double = g.DpiX / 96
            result = CInt(baseWidth * sngScale)
        End Using

        Return result
    End Function

    Private Sub ShowSearchTextBox()

        ' Does nothing unless the search control, its menu and the label all sit after the first
        ' toolbar item.
        If Not (SmartToolBar1.Items.IndexOf(_searchControl) > 0 AndAlso SmartToolBar1.Items.IndexOf(_searchControl.menu) > 0 AndAlso SmartToolBar1.Items.IndexOf(_searchLabel) > 0) Then Exit Sub

        _searchLabel.Width = 0
        _searchControl.SetWidth(_searchControl.MinWidth)

        ' The visible item just before the label marks the left edge of the free space.
        Dim scale As Xceed.SmartUI.SmartItem = SmartToolBar1.Items.GetPreviousItem(_searchLabel, Xceed.SmartUI.SmartItemState.Visible)

        Dim widthAviable As Integer = SmartToolBar1.Width - 8

        ' If the search menu starts left of that item's right edge, the search control takes the
        ' whole toolbar width minus 8.
        If CType(_searchControl.menu, Xceed.SmartUI.SmartItem).Bounds.Left < scale.Bounds.Right Then

            _searchControl.SetWidth(widthAviable)
            Exit Sub
        End If

        ' Example: a toolbar 800 wide gives 792. If the previous item ends at 500, 292 remain and
        ' the control is set to CInt(233.6) = 234. The label then takes whatever is left after
        ' CalculateWidth, which pushes the control to the right.
        widthAviable = widthAviable - scale.Bounds.Right
        _searchControl.SetWidth(CInt(widthAviable * 0.8))
        If widthAviable - _searchControl.CalculateWidth > 0 Then _searchLabel.Width = widthAviable - _searchControl.CalculateWidth

    End Sub

    ''' <summary>
    ''' запускаем форму
    ''' </summary>
    Public Sub RefreshGrid(Optional ByVal extraFilter As String = Nothing)
        ' LoadData replaces _documentGroupValues, and the grid is then rebound to its table.
        LoadData(extraFilter)
        BaseXceedListControl1.DataLoad(_gridSettings, Controller,
                                         _documentGroupValues.DocumentGroupValues, False)

        'меняем значок
        BaseXceedListControl1.Grid.Columns(("extend")).CellViewer = New DocumentIconViewer(UIBase.IconList.GetImage("Doc-Word.png"),
                                                                                        UIBase.IconList.GetImage("Doc-Excel.png"),
                                                                                        UIBase.IconList.GetImage("Doc-Word-Grey.png"))
        ' Both custom cell viewers are set again after every DataLoad.
        BaseXceedListControl1.Grid.Columns(("status")).CellViewer = New TemplateStatusViewer

        ' The combo is set to match whichever grouping command is checked.
        If Controller.CheckedCommand("GroupByAction") Then
            _groupByCombo.SelectedItem = _groupByCombo.Items(TemplateController.ActionDefinitions.GroupByActionAction.Command)
        Else
            _groupByCombo.SelectedItem = _groupByCombo.Items(TemplateController.ActionDefinitions.GroupByCategoryAction.Command)
        End If

        UpdateTitle()

        Controller.DoCommand("Resize")
    End Sub

    ''' <summary>
    ''' Does not reload data. It refreshes the view, asks the controller to check statuses, and
    ''' reapplies the search control's text.
    ''' </summary>
    Public Sub RefreshAll()
        BaseXceedListControl1.RefreshView()
        Controller.DoCommand("CheckStatus")
        TextBoxTool_Change()
    End Sub

    Private Sub LoadData(Optional extraFilter As String = Nothing)
        _documentGroupValues = ProcedureActions.GetDocumentGroupValues(_state.CurrentFilter, _state.ShowExcluded, extraFilter)
        ' How duplicates are removed depends on whether grouping is by action.
        BO.DocumentGroupValuesBO.RemoveDuplicateDocuments(_documentGroupValues, Controller.CheckedCommand("GroupByAction"))
        For Each row As DocumentGroupValuesDS.DocumentGroupValuesRow In _documentGroupValues.DocumentGroupValues
            ' A row is editable if its type is "word" or it has a ref_document_id. For example, an
            ' excel row with a null reference is not editable.
            row.editable = row.extend = "word" OrElse (Not row.Isref_document_idNull)
        Next
        ' Statuses are computed only after the editable flags are set, over the freshly loaded
        ' table.
        UpdateAllRowStatuses()
    End Sub

    ''' <summary>
    ''' настраиваем вид (текст заголовка)
    ''' </summary>
    Private Sub UpdateTitle()
        ' An empty title leaves the plain caption. Otherwise the filter name is added in
        ' guillemets.
        Dim titleText As String = ProcedureActions.GetDocumentTitle(_state.CurrentFilter)

        If titleText = String.Empty Then
            MyBase.Text = FormTitle
        Else
            MyBase.Text = FormTitle & " – фильтр: «" & titleText & "»"
        End If
    End Sub

    Private Sub CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dataRow As Xceed.Grid.DataRow = CType(BaseXceedListControl1.Grid.CurrentRow, Xceed.Grid.DataRow)

        ' With no current row, the state's template is cleared to Nothing.
        If dataRow Is Nothing Then
            _state.CurrentTemplate = Nothing
        Else
            ' The grid row's source object gives the underlying DataTable row.
            Dim row As DocumentGroupValuesDS.DocumentGroupValuesRow = CType(CType(dataRow.SourceObject, System.Data.DataRowView).Row, DocumentGroupValuesDS.DocumentGroupValuesRow)
            _state.CurrentTemplate = row
        End If
    End Sub

    Public Sub UpdateAllRowStatuses()
        For Each row As DocumentGroupValuesDS.DocumentGroupValuesRow In _documentGroupValues.DocumentGroupValues.Rows
            UpdateRowStatus(row)
        Next
    End Sub

    ''' <summary>
    ''' Word and Excel rows get one of four statuses from two checks: whether the template file
    ''' exists and whether the blank file exists. For example, a present template with a missing
    ''' blank gives "blankerror".
    ''' </summary>
    Public Sub UpdateRowStatus(ByVal row As DocumentGroupValuesDS.DocumentGroupValuesRow)
        If row.extend.EndsWith("word") OrElse row.extend.EndsWith("excel") Then
            Dim templateFileName As String = TemplatesFM.FullTemplateFileName(row.template, row.customdoc)
            Dim blankFileName As String = String.Empty
            Dim docRow As DocumentDS.DocumentRow = BO.DocumentBO.GetRowById(row.document_id)
            ' The blank is looked up only for documents marked onblank that have a blank_id. If
            ' the blank row is not found, blankFileName stays empty and counts as present.
            If Not docRow Is Nothing AndAlso docRow.onblank AndAlso Not docRow.Isblank_idNull Then
                Dim blankRow As DocumentDS.DocumentRow = BO.DocumentBO.GetRowById(docRow.blank_id)
                If Not blankRow Is Nothing Then
                    blankFileName = TemplatesFM.FullTemplateFileName(blankRow.template, blankRow.custom)
                End If
            End If
            Dim isBlankFileExists As Boolean = IO.File.Exists(blankFileName) Or blankFileName = String.Empty
            If IO.File.Exists(templateFileName) Then
                If isBlankFileExists Then
                    row.status = "ok"
                Else
                    row.status = "blankerror"
                End If
            Else
                If isBlankFileExists Then
                    row.status = "error"
                Else
                    row.status = "doubleerror"
                End If
            End If
        Else
            ' Other types are looked up under the XSLT template root and can only be "ok" or
            ' "error".
            If IO.File.Exists(IO.Path.Combine(Common.Settings.Instance.AXsltTemplateRoot, row.template)) Then
                row.status = "ok"
            Else
                row.status = "error"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lays out the search items again whenever the form is resized.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ShowSearchTextBox()
    End Sub

    Private Sub GroupByComboChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Leaves the reaction to a grouping change to the controller's "ComboBoxChanged" command.
        Controller.DoCommand("ComboBoxChanged")
    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        SetWindowsSettingsOnClosed()
        ' Clears the window manager's reference to this dialog.
        WindowManager.Instance._dialogWindow = Nothing
    End Sub

    ''' <summary>
    ''' Выполняем поиск
    ''' </summary>
    Private Sub TextBoxTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        TextBoxTool_Change()
    End Sub
    Private Sub TextBoxTool2TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        TextBoxTool2_Change()
    End Sub
    ''' <summary>
    ''' Выполняем поиск
    ''' </summary>
    Private Sub TextBoxTool_Change()
        ' The text is passed through DisableSystemCharsInSelectText and written back before
        ' searching. The column searched is the one chosen in the search control.
        CType(_searchControl, TextBoxTool).VirtualTextBox.Text = DBCommon.DisableSystemCharsInSelectText(CType(_searchControl, TextBoxTool).VirtualTextBox.Text)
        Dim searchText As String = CType(_searchControl, TextBoxTool).VirtualTextBox.Text.Trim
        If String.IsNullOrEmpty(searchText) Then
            BaseXceedListControl1.ClearSearchResult()
        Else
            BaseXceedListControl1.DoSearchText(searchText, _searchControl.SelectItemName)
        End If
    End Sub
    Private Sub TextBoxTool2_Change()

        ' This toolbar box always searches the "documentname" column.
        Dim searchText As String = _searchTextBox.VirtualTextBox.Text.Trim
        If String.IsNullOrEmpty(searchText) Then
            BaseXceedListControl1.ClearSearchResult()
        Else
            BaseXceedListControl1.DoSearchText(searchText, "documentname")
        End If
    End Sub
    ''' <summary>
    ''' редактируем шаблон
    ''' </summary>
    Private Sub btnEnter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEnter.Click
        ' The controller edits the template held in the state's CurrentTemplate.
        Controller.DoCommand("EditTemplate")
    End Sub

    ''' <summary>
    ''' закрываем форму
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

#End Region

End Class
End Namespace
