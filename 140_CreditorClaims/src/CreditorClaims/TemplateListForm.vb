' Shows a grid of document templates, each with a file-status icon, and lets the user search,
' group and open them for editing. The constructor creates the controller and state, sets the
' state's filter, and sizes the window from application settings. On load, the grid layout and
' toolbar are built and the data is loaded. After that, grouping by category is applied.
' ReloadData fetches rows for the state's current filter, removes duplicates, marks rows as
' editable and binds them to the grid. RefreshGrid then asks the controller to check statuses and
' reapplies the search. Moving the grid's current row updates the state's current template.
' Closing the form writes the window size, and possibly the column layout, back to settings.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.Grid
Imports OBVEVO.UIBase
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Helpers

Namespace CreditorClaims
Public Class TemplateListForm
    Implements IView

#Region "Private members"
    ''' <summary>
    ''' Controller and state are created in the constructor. The IView properties below expose them
    ''' through interfaces and cast them back to the concrete types when set.
    ''' </summary>
    Private _controller As TemplateController = Nothing
    Private _state As TemplateState = Nothing
    Private _searchControl As SearchControl
    Private _filler As LabelTool
    ''' <summary>
    ''' Base window title; SetFormTitle appends the active filter to it.
    ''' </summary>
    Const ACaption As String = "Список шаблонов"
    Private _formSetting As FormSettings = Nothing
    Private _actionId As Long = -1
    ''' <summary>
    ''' Filled by LoadGridSettings, passed to DataLoad when binding, and saved from the grid on
    ''' close.
    ''' </summary>
    Public ColumnLayout As GridSettings
    ''' <summary>
    ''' Replaced on every LoadingData call. UpdateAllRowStatuses and UpdateRowStatus work on these
    ''' rows, so data must be loaded before they run.
    ''' </summary>
    Private _vDS As DocumentGroupValuesDS
    Private _actionDocument As ActionDocumentDS = ActionDocumentBO.GetAll()
    Public GroupByBox As ComboBoxTool
    Public SearchBox As TextBoxTool
#End Region

#Region "Ctor"
    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте любой код инициализации после вызова InitializeComponent().
        _controller = New TemplateController(Me)
        _state = New TemplateState(Me)
        ' Must be set before the form loads, because LoadingData and SetFormTitle both read this
        ' filter.
        _state.CurrentFilter = "UserDocumentFilter"
        SetupWindow()

        'Google Analytics
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

#End Region

#Region "IView Members"
    Public Overloads Property Controller() As OBVEVO.UIBase.IController Implements OBVEVO.UIBase.IView.Controller
        Get
            Return Me._controller
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IController)
            ' CType throws InvalidCastException if the value is not a TemplateController.
            Me._controller = CType(Value, TemplateController)
        End Set
    End Property

    Public Overloads Property State() As OBVEVO.UIBase.IState Implements OBVEVO.UIBase.IView.State
        Get
            Return Me._state
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IState)
            Me._state = CType(Value, TemplateState)
        End Set
    End Property

#End Region

#Region "Form Size"
    Private Sub SetupWindow()
        ' Width and height come from application settings, and SaveSetting writes them back when
        ' the form closes.
        Width = Settings.Instance.ADocTplWindowWidth
        Height = Settings.Instance.ADocTplWindowHeight
    End Sub
#End Region

#Region "Grid Settings"

    Private Sub LoadGridSettings()
        ' A saved layout is looked up under the key "GridTemplates"; if none exists, an empty one
        ' is created.
        ColumnLayout = OBVEVO.Common.CS.USettings.UserSettings.Instance.GetGridSettings("GridTemplates", String.Empty, String.Empty)
        If ColumnLayout Is Nothing Then
            ColumnLayout = New GridSettings("GridTemplates", String.Empty, String.Empty, True)
        End If

        ' Default columns are added only to an empty layout, so a saved user layout takes
        ' precedence. The "extend" and "status" names must stay, because ReloadData looks those
        ' columns up by name.
        If ColumnLayout.Columns.Count = 0 Then
            GridHelper.MakeColumn(ColumnLayout, "status", "Статус", 20, True)
            GridHelper.MakeColumn(ColumnLayout, "documentname", "Наименование", 400, True)
            GridHelper.MakeColumn(ColumnLayout, "extend", "Тип", 40, True)
            GridHelper.MakeBooleanColumn(ColumnLayout, "excluded", "Исключен", 70, True, True)
            GridHelper.MakeBooleanColumn(ColumnLayout, "editable", "Клонируемый", 90, True, True)
            GridHelper.MakeColumn(ColumnLayout, "actionname", "Мероприятие", 200, True, True)
            GridHelper.MakeColumn(ColumnLayout, "groupname", "Категория", 200, True, False)
            GridHelper.MakeColumn(ColumnLayout, "procname", "Раздел", 200, True, False)
        End If
    End Sub
#End Region

#Region "Form Settings"
    Private Sub LoadFormSettings()
        _formSetting = OBVEVO.Common.CS.USettings.UserSettings.Instance.GetFormSettings(Me.Name, String.Empty)

        If _formSetting Is Nothing Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' Window size always goes to application settings. Form position and state, the grid layout
    ''' and the settings file save happen only when LoadFormSettings found form settings.
    ''' </summary>
    Private Sub SaveSetting()
        Settings.Instance.ADocTplWindowHeight = Me.Height
        Settings.Instance.ADocTplWindowWidth = Me.Width

        If _formSetting IsNot Nothing Then

            _formSetting.Height = Me.Height
            _formSetting.Width = Me.Width
            _formSetting.WindowState = Me.WindowState
            _formSetting.XPos = Me.Location.X
            _formSetting.YPos = Me.Location.Y

            If ColumnLayout IsNot Nothing Then
                ColumnLayout.Save(BaseXceedListControl1.Grid)
            End If

            ' The settings file is made writable before Save so that a read-only flag does not
            ' stop the write.
            Util.SetNotReadOnly(OBVEVO.Common.CS.USettings.UserSettings.Instance.FullPath)
            OBVEVO.Common.CS.USettings.UserSettings.Instance.Save()
        End If
    End Sub
#End Region

#Region "Form"
    Private Sub FormTemplate_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Everything up to EndLoading runs inside the grid's loading bracket.
        BaseXceedListControl1.StartLoading()

        LoadFormSettings()
        BaseXceedListControl1.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        LoadGridSettings()
        AddHandler BaseXceedListControl1.Grid.CurrentRowChanged, AddressOf BaseXceedGridControl_CurrentRowChanged

        ' The toolbar is built from the controller's MainActions. The items "GroupBy" and "Search"
        ' must come out of this call, or the Width assignments below fail on Nothing.
        ToolBarHelper.SetUpToolBar(SmartToolBar1, Me._controller.MainActions, Me, (New IconList()).GetType())
        GroupByBox = CType(Me.SmartToolBar1.Items("GroupBy"), ComboBoxTool) ' группировка списка шаблонов
        GroupByBox.Width = 250
        SearchBox = CType(Me.SmartToolBar1.Items("Search"), TextBoxTool) ' поиск
        SearchBox.Width = GetAdjustedWidth(300)

        _filler = New LabelTool
        _searchControl = New SearchControl
        ' The empty label takes up leftover toolbar width; SetSearchSize adjusts its width.
        SmartToolBar1.Items.Add(CType(_filler, Xceed.SmartUI.SmartItem))

        _searchControl.AddItem("Наименование", "documentname")
        SetSearchSize()

        ' There are two search inputs: this one searches the field selected in the search control,
        ' and SearchBox always searches documentname.
        AddHandler _searchControl.VirtualTextBox.TextChanged, AddressOf OnSearchAction
        AddHandler SearchBox.VirtualTextBox.TextChanged, AddressOf txtVirtualTextBox_TextChanged

        Refresh()

        ' Data is bound first, so that the GroupByCategory command acts on rows already in the
        ' grid.
        ReloadData()
        Me.Controller.DoCommand("GroupByCategory")

        BaseXceedListControl1.EndLoading()
    End Sub

    ''' <summary>
    ''' Scales a width given for 96 DPI to the screen DPI. For example, 300 at 144 DPI gives a
    ''' factor of 1.5 and returns 450.
    ''' </summary>
    Private Function GetAdjustedWidth(ByVal x As Integer) As Integer

        Using g As Graphics = Me.CreateGraphics
            Dim dpiK As Double = (g.DpiX / 96)
            Return CInt(x * dpiK)
        End Using

    End Function

#End Region

#Region "SearchControl"

    ''' <summary>
    ''' Runs only when the search control, its menu and the filler all sit after the toolbar's first
    ''' item. Both widths are reset first so the layout is measured from minimum sizes.
    ''' </summary>
    Private Sub SetSearchSize()
        If SmartToolBar1.Items.IndexOf(_searchControl) > 0 _
        AndAlso SmartToolBar1.Items.IndexOf(_searchControl.menu) > 0 _
        AndAlso SmartToolBar1.Items.IndexOf(_filler) > 0 Then 'размер SearchControl

            _filler.Width = 0
            _searchControl.SetWidth(_searchControl.MinWidth)

            Dim prevItem As Xceed.SmartUI.SmartItem = SmartToolBar1.Items.GetPreviousItem(_filler, Xceed.SmartUI.SmartItemState.Visible)
            Dim absRightBound As Integer = SmartToolBar1.Width - 8
            ' If the menu starts left of the previous visible item's right edge, the search
            ' control gets the full bound. Otherwise it gets 80% of the free space after that
            ' item. For example, a toolbar width of 600 gives 592; with the previous item ending
            ' at 300, the free space is 292, and CInt(233.6) sets the width to 234. If the control
            ' then reports 234, the filler gets 58.
            If _searchControl.menu.Bounds.Left < prevItem.Bounds.Right Then
                _searchControl.SetWidth(absRightBound)
            Else
                absRightBound -= prevItem.Bounds.Right
                _searchControl.SetWidth(CInt(absRightBound * 0.8))

                If absRightBound - _searchControl.CalculateWidth > 0 Then
                    _filler.Width = absRightBound - _searchControl.CalculateWidth
                End If
            End If
        End If
    End Sub

#End Region

#Region "Data"

#Region "Внутреннее управление формой"
    ''' <summary>
    ''' Steps run in this order: load rows, bind them, attach the cell viewers, sync the grouping
    ''' combo, refresh and search, then resize.
    ''' </summary>
    Public Sub ReloadData(Optional ByVal atInfoText As String = Nothing)
        LoadingData(atInfoText)
        BaseXceedListControl1.DataLoad(ColumnLayout, Controller, _vDS.DocumentGroupValues, False)

        ' The file-type viewer gets three icons, and the status column is drawn from the status
        ' text that UpdateRowStatus sets.
        BaseXceedListControl1.Grid.Columns("extend").CellViewer = New FileTypeIconViewer(
            IconList.GetImage("Doc-Word.png"),
            IconList.GetImage("Doc-Excel.png"),
            IconList.GetImage("Doc-Word-Grey.png"))
        BaseXceedListControl1.Grid.Columns("status").CellViewer = New TemplateStatusCellViewer()

        ' The combo shows whichever grouping command is checked, and falls back to category
        ' grouping otherwise.
        If Controller.CheckedCommand("GroupByAction") Then
            GroupByBox.SelectedItem = GroupByBox.Items(TemplateController.ActionDefinitions.GroupByActionAction.Command)
        Else
            GroupByBox.SelectedItem = GroupByBox.Items(TemplateController.ActionDefinitions.GroupByCategoryAction.Command)
        End If

        RefreshGrid()

        Controller.DoCommand("Resize")
    End Sub

    'Применение фильтра к таблице
    Public Sub RefreshGrid()
        BaseXceedListControl1.RefreshView()
        ' Statuses are rechecked and the current search text is reapplied after each view refresh.
        Me.Controller.DoCommand("CheckStatus")
        SearchData()
    End Sub

    Private Sub LoadingData(Optional ByVal atInfoText As String = Nothing)
        ' Загрузка данных о доступных шаблонах
        _vDS = ActionCatalog2.GetDocumentGroupValues(_state.CurrentFilter, _state.ShowExcluded, atInfoText)

        ' Duplicate removal takes the current grouping mode, so switching grouping changes which
        ' rows survive.
        DocumentGroupValuesBO.RemoveDuplicateDocuments(_vDS, Controller.CheckedCommand("GroupByAction"))
        For Each ovi As DocumentGroupValuesDS.DocumentGroupValuesRow In _vDS.DocumentGroupValues
            ' A row can be cloned if its extend is exactly "word" or it has a ref_document_id. For
            ' example, an "excel" row with no reference gets False.
            ovi.editable = (ovi.extend = "word" OrElse Not ovi.Isref_document_idNull)
        Next

        SetFormTitle()
    End Sub

    Private Sub SetFormTitle()
        ' For a filter title X, the caption becomes "Список шаблонов – фильтр: «X»"; an empty
        ' title leaves the bare caption.
        Dim cap As String = ActionCatalog2.GetActionTitle(_state.CurrentFilter)
        If cap = String.Empty Then
            Me.Text = ACaption
        Else
            Me.Text = ACaption + " – фильтр: «" + cap + "»"
        End If
    End Sub

    Private Sub BaseXceedGridControl_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The grid row's source object is a DataRowView, which is unwrapped to the typed row kept
        ' in the state.
        Dim row As Xceed.Grid.DataRow = CType(BaseXceedListControl1.Grid.CurrentRow, Xceed.Grid.DataRow)

        If row Is Nothing Then
            ' Нет текущего шаблона
            _state.CurrentTemplate = Nothing
        Else
            Dim irow As DocumentGroupValuesDS.DocumentGroupValuesRow
            irow = CType(CType(row.SourceObject, System.Data.DataRowView).Row, DocumentGroupValuesDS.DocumentGroupValuesRow)
            _state.CurrentTemplate = irow
        End If
    End Sub

    ' Определение доступности шаблона
    Public Sub UpdateAllRowStatuses()
        For Each templateRow As DocumentGroupValuesDS.DocumentGroupValuesRow In _vDS.DocumentGroupValues.Rows
            UpdateRowStatus(templateRow)
        Next
    End Sub

    Public Sub UpdateRowStatus(ByVal templateRow As DocumentGroupValuesDS.DocumentGroupValuesRow)
        ' Status combines two checks: whether the template file exists and whether a needed blank
        ' file exists. Both present gives "ok", only the blank missing gives "blankerror", only
        ' the template missing gives "error", and both missing gives "doubleerror".
        If templateRow.extend.EndsWith("word") OrElse templateRow.extend.EndsWith("excel") Then
            ' Блок для WordTemplate
            '
            ' Итоговый файл шаблона
            Dim fd As String = OBVEVO.Reports.TemplatesFM.FullTemplateFileName(templateRow.template, templateRow.customdoc)
            ' Файл бланка
            Dim fs As String = String.Empty

            Dim document As DocumentDS.DocumentRow = DocumentBO.GetRowById(templateRow.document_id)

            ' A blank is looked for only when the document is marked onblank and has a blank_id.
            If document IsNot Nothing AndAlso document.onblank AndAlso Not document.Isblank_idNull Then
                Dim documentblank As DocumentDS.DocumentRow = DocumentBO.GetRowById(document.blank_id)
                If documentblank IsNot Nothing Then
                    fs = OBVEVO.Reports.TemplatesFM.FullTemplateFileName(documentblank.template, documentblank.custom)
                End If
            End If

            ' Наличие файла бланка (не требуется, если шаблон не на бланке)
            Dim needBlank As Boolean = File.Exists(fs) Or fs = String.Empty

            If File.Exists(fd) Then
                ' Файл шаблона найден
                If needBlank Then
                    templateRow.status = "ok"
                Else
                    templateRow.status = "blankerror"
                End If
            Else
                ' Файл шаблона не найден
                If needBlank Then
                    templateRow.status = "error"
                Else
                    templateRow.status = "doubleerror"
                End If
            End If
        Else
            ' Блок для не WordTemplate
            If File.Exists(Path.Combine(Settings.Instance.AXsltTemplateRoot, templateRow.template)) Then
                ' Файл шаблона найден
                templateRow.status = "ok"
            Else
                ' Файл шаблона не найден
                templateRow.status = "error"
            End If
        End If
    End Sub

#End Region

#End Region

#Region "Toolbar"

    ''' <summary>
    ''' This handles the form's own Resize event, so the search control refits whenever the window
    ''' size changes.
    ''' </summary>
    Private Sub SmartToolBar_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        SetSearchSize()
    End Sub

    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Controller.DoCommand("ComboBoxChanged")
    End Sub

    Private Sub OnClosed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        SaveSetting()
        ' The navigator's ProcedureDialog reference is cleared once settings are saved.
        SectionNavigator.Instance.ProcedureDialog = Nothing
    End Sub

    Private Sub OnSearchAction(sender As Object, e As EventArgs)
        SearchData()
    End Sub

    Private Sub txtVirtualTextBox_TextChanged(sender As Object, e As EventArgs)
        SearchByDocumentName()
    End Sub

    Private Sub SearchData()
        ' System characters are stripped and the cleaned text is put back in the box before
        ' searching.
        _searchControl.VirtualTextBox.Text = DBCommon.DisableSystemCharsInSelectText(_searchControl.VirtualTextBox.Text)
        Dim condExpr As String = _searchControl.VirtualTextBox.Text.Trim()

        ' Empty or whitespace-only text clears the previous search result instead of searching.
        If String.IsNullOrEmpty(condExpr) Then
            BaseXceedListControl1.ClearSearchResult()
            Return
        End If

        BaseXceedListControl1.DoSearchText(condExpr, _searchControl.SelectItemName)
    End Sub

    Private Sub SearchByDocumentName()
        ' This search always targets the documentname column, whatever field the search control
        ' has selected.
        Dim condExpr As String = SearchBox.VirtualTextBox.Text.Trim()

        If String.IsNullOrEmpty(condExpr) Then
            BaseXceedListControl1.ClearSearchResult()
            Return
        End If

        BaseXceedListControl1.DoSearchText(condExpr, "documentname")
    End Sub

#End Region

    Private Sub btnEnter_Click(sender As Object, e As EventArgs) Handles btnEnter.Click
        ' Both the Enter button and the toolbar route editing through the controller's
        ' EditTemplate command.
        Controller.DoCommand("EditTemplate")
    End Sub

#Region "Кнопка закрыть внизу"
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Close()
    End Sub
#End Region
End Class
End Namespace
