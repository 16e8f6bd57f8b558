' A user control that lists document templates in a grouped, searchable, read-only grid and
' reports the chosen template to its host through events. The constructor pairs the control with a
' TemplateListController, which handles toolbar commands, and a TemplateListState, which holds the
' mode, filter key, grouping key and selected row; both are exposed through the IView properties.
' Initialize must run once before use: it builds the toolbar for the mode, picks the default
' filter and grouping, configures columns and grid, then loads data. Each reload fetches rows into
' _bDoc, binds them, bolds custom documents, reapplies grouping and then the text search.
' Selecting a row stores it in the state, and the controller's DClick command raises
' DocumentSelectEvent.
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI
Imports OBVEVO.UIBase
Imports Xceed.SmartUI.Controls.ComboButton
Imports OBVEVO.Data.DAL
Imports OBVEVO.Data.BO
Imports Xceed.Grid
Imports OBVEVO.UIBase.Attributes
Imports OBVEVO.Analytics


Namespace CreditorClaims
Public Class TemplateListControl
    Implements OBVEVO.UIBase.IView

#Region "Variables"

    ''' <summary>
    ''' Both are created in the parameterless constructor with this control as their view, and every
    ''' constructor goes through it, so they are set before Initialize runs.
    ''' </summary>
    Private objController As TemplateListController = Nothing
    Private objState As TemplateListState = Nothing

#End Region

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' InitializeComponent runs first so the toolbar and grid that the controller and state
        ' reach through the view already exist.
        objController = New TemplateListController(Me)
        objState = New TemplateListState(Me)

        ' Text is read after InitializeComponent, so the screen name is whatever the designer
        ' assigned.
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public Property Controller() As OBVEVO.UIBase.IController Implements IView.Controller
        Get
            Return objController
        End Get
        Set(ByVal Value As OBVEVO.UIBase.IController)
            ' CType fails with InvalidCastException if the assigned controller is not a
            ' TemplateListController; the State setter behaves the same way for TemplateListState.
            Me.objController = CType(Value, TemplateListController)
        End Set
    End Property

    Public Property State() As OBVEVO.UIBase.IState Implements IView.State
        Get
            Return objState
        End Get
        Set(ByVal Value As IState)
            objState = CType(Value, TemplateListState)
        End Set
    End Property

    ''' <summary>
    ''' The mode decides the toolbar actions, the default filter and grouping, where rows are loaded
    ''' from and the grouping columns; no member has the value 2.
    ''' </summary>
    Public Enum DocumentMode As Integer

        DocumentOpen = 0
        DocumentAdd = 1
        DocumentAssembly = 3
        DocumentAssemblyBuilder = 4
        DocumentOpenBuilder = 5

    End Enum

    Public Event DocumentSelectEvent As DocumentSelectHandler
    Public Event FilterChange As FilterChangeHandler
    ''' <summary>
    ''' Built by SetWayGroupGrid and regrouped by ApplyGrouping; DataLoad uses it to lay out the
    ''' grid.
    ''' </summary>
    Public TemplateGridSettings As OBVEVO.Common.CS.USettings.GridSettings
    Dim _ProcedureId As Guid = Guid.Empty
    ''' <summary>
    ''' Rows last loaded; grid rows are mapped back to this table by their Index in SetCustomFont
    ''' and gridDocuments_RowSelected, so it must be the same table that was bound.
    ''' </summary>
    Dim _bDoc As OBVEVO.Data.DocumentGroupValuesDS
    Dim _AtachmentTypes As DocumentMode
    Dim _FormSettings As OBVEVO.Common.CS.USettings.FormSettings = Nothing


    ''' <summary>
    ''' Initialize reads ParentForm.Font only when ParentForm is set, so with this overload the
    ''' toolbar keeps its own font.
    ''' </summary>
    Public Sub New(ByVal procedureId As Guid, Optional ByVal AtachmentTypes As DocumentMode = DocumentMode.DocumentAdd)
        Me.New()
        Initialize(procedureId, AtachmentTypes)
    End Sub

    ''' <summary>
    ''' Defines four columns, giving the document name width 600 and the other three width 0, then
    ''' sets the initial grouping and makes actionname the first ascending sort key.
    ''' </summary>
    Private Sub SetWayGroupGrid()
        TemplateGridSettings = New OBVEVO.Common.CS.USettings.GridSettings("Template list", "", "", True)

        OBVEVO.Common.CS.UI.Helpers.GridHelper.MakeColumn(TemplateGridSettings, "documentname", "Наименование", 600, True)
        OBVEVO.Common.CS.UI.Helpers.GridHelper.MakeColumn(TemplateGridSettings, "actionname", "Мероприятие", 0, True, False)
        OBVEVO.Common.CS.UI.Helpers.GridHelper.MakeColumn(TemplateGridSettings, "groupname", "Категория", 0, True, False)
        OBVEVO.Common.CS.UI.Helpers.GridHelper.MakeColumn(TemplateGridSettings, "procname", "Раздел", 0, True, False)

        ' DocumentAssembly and DocumentAssemblyBuilder fall into the Else branch here even though
        ' Initialize gives them GroupByAction; ApplyGrouping later replaces these groups according
        ' to objState.GroupBy.
        If _AtachmentTypes = DocumentMode.DocumentOpen OrElse _AtachmentTypes = DocumentMode.DocumentOpenBuilder Then
            OBVEVO.Common.CS.UI.Helpers.GridHelper.AddGroupGridInfo(TemplateGridSettings, "actionname")
        Else
            OBVEVO.Common.CS.UI.Helpers.GridHelper.AddGroupGridInfo(TemplateGridSettings, "procname")
            OBVEVO.Common.CS.UI.Helpers.GridHelper.AddGroupGridInfo(TemplateGridSettings, "groupname")
        End If

        TemplateGridSettings.GetColumnSettings("actionname").SortDirection = Xceed.Grid.SortDirection.Ascending
        TemplateGridSettings.GetColumnSettings("actionname").SortIndex = 0
    End Sub

    ''' <summary>
    ''' The toolbar must be built before the "Search" and "GroupBy" tools are looked up, since those
    ''' keys come from the controller's SearchAction and GroupBy menu, which both action arrays
    ''' contain. Mode, filter and grouping are stored in the state before SetWayGroupGrid and
    ''' ReloadDocuments read them.
    ''' </summary>
    Public Sub Initialize(ByVal procedureId As System.Guid, Optional ByVal AtachmentTypes As DocumentMode = DocumentMode.DocumentAdd)

        If Me.ParentForm IsNot Nothing Then
            TemplateListToolBar.Font = Me.ParentForm.Font
        End If

        ' Only DocumentAdd gets the add-mode actions, which start with the filter menu; every
        ' other mode gets just the group-by menu and the search box.
        If AtachmentTypes = DocumentMode.DocumentAdd Then
            ToolBarHelper.SetUpToolBar(TemplateListToolBar, objController.AddModeActions, Me, (New IconList).GetType)
        Else
            ToolBarHelper.SetUpToolBar(TemplateListToolBar, objController.OpenModeActions, Me, (New IconList).GetType)
        End If

        ' Appended after all actions so it is the last toolbar item, which SetToolBarItemsPosition
        ' relies on.
        _LabelGroupBy = New LabelTool
        TemplateListToolBar.Items.Add(_LabelGroupBy)

        _FilterBox = CType(TemplateListToolBar.Items("Search"), Xceed.SmartUI.Controls.ToolBar.TextBoxTool)
        ' Scaled to screen DPI, e.g. 450 at 144 DPI; the group-by combo keeps a fixed 300.
        _FilterBox.Width = DPIWidth(300)

        _GroupByComboBox = CType(TemplateListToolBar.Items("GroupBy"), Xceed.SmartUI.Controls.ToolBar.ComboBoxTool)
        _GroupByComboBox.Width = 300

        AddHandler TemplateListToolBar.Resize, AddressOf OnToolBarResize
        AddHandler _FilterBox.VirtualTextBox.TextChanged, AddressOf OnGridFilterBox_TextChanged

        SetToolBarItemsPosition()

        ' StartLoading and EndLoading bracket all grid setup and the first load.
        gridDocuments.StartLoading()

        _ProcedureId = procedureId
        _AtachmentTypes = AtachmentTypes
        ' The controller's EnabledCommand reads this Mode to enable the "Filters" command only in
        ' DocumentAdd.
        objState.Mode = _AtachmentTypes

        ' Add mode starts on unlinked documents grouped by category; the open and assembly modes
        ' start on all documents grouped by action, and the assembly builder uses its own filter.
        ' DisplayFilterData passes the filter to the catalog only in DocumentAdd mode or when the
        ' procedure id is empty.
        Select Case _AtachmentTypes
            Case DocumentMode.DocumentAdd
                objState.Filter = "UnlinkedDocumentFilter"
                objState.GroupBy = "GroupByCategory"
            Case DocumentMode.DocumentOpen, DocumentMode.DocumentAssembly, DocumentMode.DocumentOpenBuilder
                objState.Filter = "AllFilter"
                objState.GroupBy = "GroupByAction"
            Case DocumentMode.DocumentAssemblyBuilder
                objState.Filter = "AssemblyBuilderFilter"
                objState.GroupBy = "GroupByAction"
        End Select
        SetFilters()
        ' Column settings must exist before ReloadDocuments, since DataLoad and ApplyGrouping both
        ' use TemplateGridSettings.
        SetWayGroupGrid()
        SetupGrid()
        ' Attached before the first load so row changes during it already update
        ' objState.Template.
        AddHandler gridDocuments.Grid.CurrentRowChanged, AddressOf gridDocuments_RowSelected
        ReloadDocuments()

        gridDocuments.EndLoading()
    End Sub


    Private Sub SetFilters()

    End Sub

    ''' <summary>
    ''' Multiplies a width designed for 96 DPI by the horizontal DPI ratio; at 120 DPI, 300 becomes
    ''' 375.
    ''' </summary>
    Private Function DPIWidth(ByVal valueAtDpi96 As Integer) As Integer
        Dim newValue As Integer
        Dim scale As Double
        Using g As Graphics = CreateGraphics()
            scale = g.DpiX / 96.0F
            newValue = CInt(valueAtDpi96 * scale)
        End Using
        Return newValue
    End Function

#Region "Строка фильтрации"
    Private _SearchControl As OBVEVO.UIBase.SearchControl
    Private _FilterBox As Xceed.SmartUI.Controls.ToolBar.TextBoxTool
    Private _GroupByComboBox As Xceed.SmartUI.Controls.ToolBar.ComboBoxTool

    ' пустой лэйбл, используется для растягивания тулбара и для заполнения пустого места
    Private _LabelGroupBy As Xceed.SmartUI.Controls.ToolBar.LabelTool

    Private Sub OnToolBarResize(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Acts only when the search control, its menu and the spacer label all sit past the first
    ''' toolbar position. The label is reset to zero and the search control to its minimum before
    ''' measuring, so earlier widths do not distort the bounds read here.
    ''' </summary>
    Private Sub SetToolBarItemsPosition()
        If TemplateListToolBar.Items.IndexOf(_SearchControl) > 0 _
        AndAlso TemplateListToolBar.Items.IndexOf(_SearchControl.menu) > 0 AndAlso TemplateListToolBar.Items.IndexOf(_LabelGroupBy) > 0 Then

            'Make label on 0 width (this will insure our search box stretch to the end of the area)
            'Задаем ширину лэйбла (максимальная)
            _LabelGroupBy.Width = 0

            'Get MINIMUM
            'Задаем ширину фильтра, которая соответствует минимальным размерам его содержимого
            _SearchControl.SetWidth(_SearchControl.MinWidth)

            'Get PREVIOUS ITEM ENDING (end) point
            'Получам предыдущий элемент тулбара
            Dim PrevItem As Xceed.SmartUI.SmartItem = _
            TemplateListToolBar.Items.GetPreviousItem(_LabelGroupBy, SmartItemState.AnyState)

            'Get maximum allowed width
            'Получаем максимально допустимую ширину
            Dim ResultWidth As Integer = TemplateListToolBar.Width - 8

            'If menu can't be completely visible then stretch search box to max size
            If CType(_SearchControl.menu, Xceed.SmartUI.SmartItem).Bounds.Left < PrevItem.Bounds.Right Then
                _SearchControl.SetWidth(ResultWidth)
                Return
            Else

                'Calculate free space
                'Вычисляем свободное пространство
                ResultWidth = ResultWidth - PrevItem.Bounds.Right

                'Fetch search box new width
                'Вычисляем новую ширину Фильтра
                _SearchControl.SetWidth(CInt(ResultWidth * 0.8))

                'Fetch LabelGroupBy new width
                'Получаем новую ширину лэйбла для пустого места
                If ResultWidth - _SearchControl.CalculateWidth > 0 Then
                    ' Example: toolbar width 808 gives 800; with the previous item ending at 200
                    ' the free space is 600, the search control is set to 480, and if its
                    ' calculated width is 480 the label gets the remaining 120.
                    _LabelGroupBy.Width = ResultWidth - _SearchControl.CalculateWidth
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Read-only, single selection, no row selector and no cell navigation, so the current row
    ''' changes by whole rows and raises CurrentRowChanged.
    ''' </summary>
    Sub SetupGrid()
        gridDocuments.Grid.AllowCellNavigation = False

        gridDocuments.Grid.Font = New Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
        gridDocuments.Grid.GridLineBackColor = Color.WhiteSmoke
        gridDocuments.Grid.GridLineColor = Color.WhiteSmoke
        gridDocuments.Grid.ReadOnly = True
        gridDocuments.Grid.RowSelectorPane.Visible = False
        gridDocuments.Grid.RowSelectorPane.Width = 0
        gridDocuments.Grid.SelectionMode = Windows.Forms.SelectionMode.One
        gridDocuments.Grid.ShowTreeLines = False
        gridDocuments.Grid.BorderStyle = Windows.Forms.BorderStyle.None
    End Sub

    ''' <summary>
    ''' Saves only when _FormSettings is non-null, and clears the read-only attribute on the user
    ''' settings file before saving it.
    ''' </summary>
    Private Sub SaveGridSetting()
        If _FormSettings IsNot Nothing Then
            If TemplateGridSettings IsNot Nothing Then
                TemplateGridSettings.Save(Me.gridDocuments.Grid)
            End If
            OBVEVO.Common.Util.SetNotReadOnly(OBVEVO.Common.CS.USettings.UserSettings.Instance.FullPath)
            OBVEVO.Common.CS.USettings.UserSettings.Instance.Save()
        End If

    End Sub


#Region "Grid"

    ''' <summary>
    ''' Called by the controller after filter, grouping and refresh commands. SetCustomFont must
    ''' follow DataLoad because it walks the newly bound rows, and grouping is applied last so the
    ''' search runs on the final view.
    ''' </summary>
    Public Sub ReloadDocuments()
        DisplayFilterData()

        gridDocuments.DataLoad(TemplateGridSettings, Controller, _bDoc.DocumentGroupValues, False)

        SetCustomFont()

        ApplyGrouping()

    End Sub

    ''' <summary>
    ''' While the combo has no selection, clicking the item keyed by objState.GroupBy makes it show
    ''' the current grouping. In DocumentAdd mode rows are grouped first by section and then by
    ''' action or category; other modes use a single level. A GroupBy value matching neither case
    ''' leaves the groups unchanged.
    ''' </summary>
    Public Sub ApplyGrouping()
        If _GroupByComboBox.SelectedItem Is Nothing AndAlso _GroupByComboBox.Items.Item(objState.GroupBy) IsNot Nothing Then
            _GroupByComboBox.Items.Item(objState.GroupBy).DoClick()
        End If

        If _AtachmentTypes = DocumentMode.DocumentAdd Then
            Select Case objState.GroupBy
                Case "GroupByAction"
                    OBVEVO.Common.CS.UI.Helpers.GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"procname", "actionname"})
                Case "GroupByCategory"
                    OBVEVO.Common.CS.UI.Helpers.GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"procname", "groupname"})
            End Select
        Else
            Select Case objState.GroupBy
                Case "GroupByAction"
                    OBVEVO.Common.CS.UI.Helpers.GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"actionname"})
                Case "GroupByCategory"
                    OBVEVO.Common.CS.UI.Helpers.GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"groupname"})
            End Select
        End If

        gridDocuments.RefreshView()
        RestoreGridSearch()

    End Sub

    ''' <summary>
    ''' Looks up each grid row's source row in _bDoc by Index and bolds every cell of rows whose
    ''' customdoc flag is set.
    ''' </summary>
    Private Sub SetCustomFont()
        For Each _row As Xceed.Grid.DataRow In gridDocuments.Grid.DataRows
            If CType(Me._bDoc.DocumentGroupValues.Rows(_row.Index), OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow).customdoc Then
                For Each Cell As Xceed.Grid.Cell In DirectCast(_row, CellRow).Cells
                    Cell.Font = New Font(Cell.Font, FontStyle.Bold)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' In DocumentAdd mode, or with an empty procedure id, rows come from the catalog for the
    ''' current filter and FilterChange reports the filter's title. Otherwise rows come from the
    ''' procedure's templates: assembly modes merge two template groups, and the other modes load by
    ''' procedure with the builder flag set only for DocumentOpenBuilder. Both paths remove
    ''' duplicates, passing True when grouping by action.
    ''' </summary>
    Private Sub DisplayFilterData()
        ' Example: DocumentOpen with Guid.Empty also takes this catalog path, ignoring its mode.
        If _AtachmentTypes = DocumentMode.DocumentAdd Or _ProcedureId = Guid.Empty Then
            _bDoc = ActionCatalog2.GetDocumentGroupValues(objState.Filter, False, Nothing)
            DocumentGroupValuesBO.RemoveDuplicateDocuments(_bDoc, objState.GroupBy = "GroupByAction")
            RaiseEvent FilterChange(ActionCatalog2.GetActionTitle(objState.Filter))
            Exit Sub
        End If

        If _AtachmentTypes = DocumentMode.DocumentAssembly Then
            _bDoc = DocumentGroupValuesBO.GetTemplatesByGroupID(_ProcedureId, OBVEVO.Common.Util.ConvertLongToGuid(10))
            _bDoc.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(_ProcedureId, OBVEVO.Common.Util.ConvertLongToGuid(13)))
        ElseIf _AtachmentTypes = DocumentMode.DocumentAssemblyBuilder Then
            _bDoc = DocumentGroupValuesBO.GetTemplatesByGroupID(_ProcedureId, OBVEVO.Common.Util.ConvertLongToGuid(14))
            _bDoc.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(_ProcedureId, OBVEVO.Common.Util.ConvertLongToGuid(15)))
        Else
            _bDoc = DocumentGroupValuesBO.GetTemplatesByProcedureID(_ProcedureId, True, True, _AtachmentTypes = DocumentMode.DocumentOpenBuilder, Nothing)

        End If
        DocumentGroupValuesBO.RemoveDuplicateDocuments(_bDoc, objState.GroupBy = "GroupByAction")
    End Sub

    ''' <summary>
    ''' Returns Guid.Empty until a row has been selected.
    ''' </summary>
    Public Function GetSelectedDocumentId() As System.Guid
        If objState.Template Is Nothing Then
            Return Guid.Empty
        End If

        Return objState.Template.document_id
    End Function


#End Region


#Region "Search"

    ''' <summary>
    ''' Returns Guid.Empty until a row has been selected.
    ''' </summary>
    Public Function GetSelectedActionId() As System.Guid
        If objState.Template Is Nothing Then
            Return Guid.Empty
        End If

        Return objState.Template.action_id
    End Function

    Private Sub OnGridFilterBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        RestoreGridSearch()
    End Sub

    Private Sub OnGroupByChanged()
        RestoreGridSearch()
    End Sub

    ''' <summary>
    ''' System characters are stripped and written back into the box before searching; text that is
    ''' empty or whitespace after trimming clears the results, otherwise only the documentname
    ''' column is searched.
    ''' </summary>
    Private Sub RestoreGridSearch()
        _FilterBox.VirtualTextBox.Text = OBVEVO.Data.DBCommon.DisableSystemCharsInSelectText(_FilterBox.VirtualTextBox.Text)
        Dim filterText As String = _FilterBox.VirtualTextBox.Text.Trim()
        If String.IsNullOrEmpty(filterText) Then
            gridDocuments.ClearSearchResult()
        Else
            gridDocuments.DoSearchText(filterText, "documentname")
        End If

    End Sub

    ''' <summary>
    ''' Expects a selected row in objState.Template; the controller calls this inside DoCommand's
    ''' Try, so an exception here is shown by Alert.ShowErrorBox.
    ''' </summary>
    Public Sub RaiseTemplateSelected()
        RaiseEvent DocumentSelectEvent(objState.Template.action_id, objState.Template.document_id)
    End Sub

#End Region


#Region "Собитиея"
    ''' <summary>
    ''' Maps the current grid row by Index into _bDoc and stores it as the selected template; when
    ''' there is no current data row the previous selection is kept.
    ''' </summary>
    Private Sub gridDocuments_RowSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CurrValue As Xceed.Grid.DataRow = CType(gridDocuments.Grid.CurrentRow, Xceed.Grid.DataRow)
        If Not CurrValue Is Nothing Then

            Dim row As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow = CType(_bDoc.DocumentGroupValues.Rows(CurrValue.Index), OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow)

            objState.Template = row

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Carries the action id and document id of the selected template.
    ''' </summary>
    Public Delegate Sub DocumentSelectHandler(ByVal actionId As System.Guid, ByVal documentId As System.Guid)

    ''' <summary>
    ''' Receives the catalog title of the filter being shown.
    ''' </summary>
    Public Delegate Sub FilterChangeHandler(ByVal filter As String)

End Class
End Namespace
