' Base controller for a grid content view. It builds the toolbar, popup and table-settings menus
' from overridable action properties, and it routes command ids to their handlers. DoCommand
' stores the id in _current_id, checks EnabledCommand, and dispatches first by prefix (filter,
' second filter, grid settings) and then by exact id. Filter and settings handlers read
' _current_id and end by sending Refresh back through DoCommand. ContentViewState holds the
' current filter pair and grid settings, which both the handlers and CheckedCommand use.
' Subclasses add printing, envelopes, inventory and comments by overriding the empty hooks.
Namespace CreditorClaims
Public MustInherit Class GridViewBase : Inherits MainController

    Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Private ReadOnly Property ContentViewState() As GridViewState
        Get
            ' Every state access in this class goes through this property, so the current content
            ' view must exist before any of the filter or settings handlers run.
            Return AMAState.ContentView.ContentViewState
        End Get
    End Property

    ReadOnly Property ContentToolbarActions As OBVEVO.UIBase.Action()
        Get
            ' A new array is returned each time, so callers can change its slots without touching
            ' ToolbarActions. The Action objects themselves are shared.
            If IsNothing(ToolbarActions) Then Return Nothing

            ' The upper bound is Length - 1, so the copy has the same length as ToolbarActions.
            Dim actions(ToolbarActions.Length - 1) As OBVEVO.UIBase.Action

            Array.Copy(ToolbarActions, actions, ToolbarActions.Length)

            Return actions
        End Get
    End Property

    ''' <summary>
    ''' Действия на правом тулбаре. 
    ''' Если не переопределено, то возвращает действия печатных ф. и действия грида.
    ''' </summary>    
    Public Overridable ReadOnly Property RightToolbarActions As OBVEVO.UIBase.Action()
        Get
            Dim printActionsLength As Integer = 0
            If PrintActions IsNot Nothing Then
                printActionsLength = printActionsLength + PrintActions.Length
            End If

            Dim gridActionsLength As Integer = 0
            If GridActions IsNot Nothing Then
                gridActionsLength = gridActionsLength + GridActions.Length
            End If

            ' Список действий на тулбаре
            Dim resultActions As OBVEVO.UIBase.Action() = New OBVEVO.UIBase.Action(printActionsLength + gridActionsLength - 1) {}

            ' заполняем из ReportAction
            If PrintActions IsNot Nothing Then
                Array.Copy(PrintActions, 0, resultActions, 0, printActionsLength)
            End If

            ' заполняем из GridAction
            If GridActions IsNot Nothing Then
                ' The grid actions start right after the print actions, at offset
                ' printActionsLength.
                Array.Copy(GridActions, 0, resultActions, printActionsLength, gridActionsLength)
            End If

            Return resultActions
        End Get
    End Property

    ''' <summary>
    ''' Действия на левом тулбаре    
    ''' </summary>
    Public Overridable ReadOnly Property ToolbarActions As OBVEVO.UIBase.Action()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Признак возможности печати конвертов
    ''' </summary>
    Public Overridable ReadOnly Property IsPrintEnvelope As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Действия печатных форм для контента
    ''' </summary>    
    Public Overridable ReadOnly Property PrintActions As OBVEVO.UIBase.Action()
        Get
            ' Print and GridReport are always present, so the count is 2, or 3 when envelopes are
            ' enabled.
            Dim arrayLength As Integer = 2
            If IsPrintEnvelope Then
                arrayLength += 1
            End If

            Dim result As OBVEVO.UIBase.Action() = New OBVEVO.UIBase.Action(arrayLength - 1) {}
            Dim index As Integer = 0
            ' The envelope menu goes first, so with envelopes the order is Envelope, Print,
            ' GridReport, and without them it is Print, GridReport.
            If IsPrintEnvelope Then
                result(index) = ActionDefinitions.PrintEnvelopeAction
                index += 1
            End If
            result(index) = ActionDefinitions.PrintAction
            index += 1
            result(index) = ActionDefinitions.GridReportAction
            index += 1
            Return result
        End Get

    End Property

    ReadOnly Property ContentPopupActions As OBVEVO.UIBase.Action()
        Get

            ' -1 is the upper bound of an empty array, and it is kept unless PopupActions has
            ' items.
            Dim actLenth = -1

            If GridActions Is Nothing Then
                ' PopupActions.Length is converted to Boolean, so this condition means the array
                ' is not Nothing and not empty.
                If PopupActions IsNot Nothing AndAlso PopupActions.Length Then
                    actLenth = PopupActions.Length - 1
                End If

            Else

                If PopupActions IsNot Nothing AndAlso PopupActions.Length Then
                    ' With 2 popup actions and 1 grid action the upper bound is 2, which gives
                    ' three slots: the popup items at 0-1 and the grid action at 2.
                    actLenth = PopupActions.Length + GridActions.Length - 1
                End If


            End If

            Dim act_(actLenth) As OBVEVO.UIBase.Action

            If PopupActions IsNot Nothing AndAlso PopupActions.Length Then
                'Список действий на пункте
                Array.Copy(PopupActions, act_, PopupActions.Length)
                If Not GridActions Is Nothing Then
                    ' The grid actions are appended after the popup items, at offset
                    ' PopupActions.Length.
                    Array.Copy(GridActions, 0, act_, PopupActions.Length, GridActions.Length)
                End If
            End If

            Return act_
        End Get
    End Property

    ''' <returns>Nothing</returns>
    Public Overridable ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
        Get            

            Return Nothing
        End Get
    End Property

    ''' <summary> Действия с гридом. По умолчанию - только для ItemView. </summary>
    Public Overridable ReadOnly Property GridActions As OBVEVO.UIBase.Action()
        Get
            'Меняем настройки таблицы - только если ItemView
            If TypeOf AMAState.ContentView Is ExtGridControl Then
                Return New OBVEVO.UIBase.Action() {GroupingAction}
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Действие управления Настройками таблицы
    ''' </summary>
    Public Overridable ReadOnly Property GroupingAction() As OBVEVO.UIBase.Action
        Get
            Dim listOfActions As New List(Of OBVEVO.UIBase.Action)

            'Добавляем пункт подменю группировки - по умолчанию или без группировки
            Dim defaultUserGridSettings As OBVEVO.Common.CS.USettings.GridSettings = OBVEVO.Common.CS.USettings.UserSettings.Instance.GetGridSettings(AMAState.GridContentView.GridName, WorkspaceState.CachedTitle, "По умолчанию")
            Dim localUserGridSettings As IList = OBVEVO.Common.CS.USettings.UserSettings.Instance.GetUserGridSettings(AMAState.GridContentView.GridName, WorkspaceState.CachedTitle, False)
            If localUserGridSettings.Count > 0 Then
                Dim devisionSeparatorSet As Boolean = False
                ' With saved settings [default, A, B] the submenu becomes default, separator, A,
                ' B, separator, "Настройки таблицы...". The separator is added once, before the
                ' first item that is not a default.
                For Each currentGridSettingsItem As OBVEVO.Common.CS.USettings.GridSettings In localUserGridSettings
                    'В случае если настройка не по умолчанию и еще не добавлен разделитель
                    If Not currentGridSettingsItem.IsDefault AndAlso Not devisionSeparatorSet Then
                        listOfActions.Add(ActionCatalog.ActionDefinitions.EmptyAction)
                        devisionSeparatorSet = True
                    End If
                    ' Each item's id is the settings prefix plus its key, and its type is Checked.
                    ' CheckedCommand compares that key with the current settings to tick the
                    ' active item, and DoCommand applies the item when it is clicked.
                    listOfActions.Add(New OBVEVO.UIBase.Action(CommandNames2.SystemGridSettingsPrefix & currentGridSettingsItem.Key, currentGridSettingsItem.Name, String.Empty, OBVEVO.UIBase.ActionTypes.Checked))
                Next
            ElseIf defaultUserGridSettings IsNot Nothing Then
                listOfActions.Add(New OBVEVO.UIBase.Action(CommandNames2.SystemGridSettingsPrefix & defaultUserGridSettings.Key, defaultUserGridSettings.Name, String.Empty, OBVEVO.UIBase.ActionTypes.Checked))
            End If

            ' The trailing separator is added only when settings items exist, so an empty list
            ' gives a submenu holding just the editor item.
            If listOfActions.Count > 0 Then
                listOfActions.Add(ActionCatalog.ActionDefinitions.EmptyAction)
            End If

            listOfActions.Add(ActionDefinitions.GridSettingsAction)

            Dim result As New OBVEVO.UIBase.Action(CommandNames2.GridSettingsMenuCommand, "Настройки таблицы", "TEditTable.png", OBVEVO.UIBase.ActionTypes.Menu, listOfActions.ToArray)

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Действие "фильтры"
    ''' </summary>   
    Protected Overridable ReadOnly Property FiltersAction As OBVEVO.UIBase.Action
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Включение команд для списка. Используется по умолчанию для команд контента. 
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal id As String) As Boolean
        ' Row navigation and BEnter need exactly one selection, BDelete needs any selection, and
        ' SelectAll needs the state flag IsProcedureSelected. Any other id is decided by the base
        ' controller.
        Select Case id
            Case CommandNames2.NextRowCommand, CommandNames2.PrevRowCommand
                Return AMAState.IsSingle

            Case CommandNames2.SelectAllCommand
                Return AMAState.IsProcedureSelected

            Case "BEnter"
                Return AMAState.IsSingle

            Case "BDelete"
                Return AMAState.IsHasSelection

            Case Else
                Return MyBase.EnabledCommand(id)
        End Select
    End Function

    Public Overrides Function CheckedCommand(ByVal id As String) As Boolean
        ' The settings prefix is tested first. The filter tests also require the matching half of
        ' CurrentFilter to exist; if it is missing, the id falls through to the base class.
        If id.IndexOf(CommandNames2.SystemGridSettingsPrefix) = 0 Then

            'настройки таблицы
            If ContentViewState.CurrentGridSettings Is Nothing Then
                ' With no current settings, only the id "SystemGridSettings.По умолчанию" is
                ' reported as checked.
                Return (id.Replace(CommandNames2.SystemGridSettingsPrefix, "") = CommandNames2.DefaultSettingsName)
            Else
                Return (ContentViewState.CurrentGridSettings.Key = id.Replace(CommandNames2.SystemGridSettingsPrefix, ""))
            End If
        ElseIf id.IndexOf(CommandNames2.FilterPrefix) = 0 AndAlso ContentViewState.CurrentFilter IsNot Nothing AndAlso ContentViewState.CurrentFilter.First IsNot Nothing Then

            ' A filter item is checked when the name after the prefix equals the name of the first
            ' filter in the current pair. Second-filter items are matched against the second
            ' filter.
            Return (id.Replace(CommandNames2.FilterPrefix, "") = ContentViewState.CurrentFilter.First.Name)

        ElseIf id.IndexOf(CommandNames2.SecondFilterPrefix) = 0 AndAlso ContentViewState.CurrentFilter IsNot Nothing AndAlso ContentViewState.CurrentFilter.Second IsNot Nothing Then

            Return (id.Replace(CommandNames2.SecondFilterPrefix, "") = ContentViewState.CurrentFilter.Second.Name)

        Else
            Return MyBase.CheckedCommand(id)
        End If

        Return False

    End Function

    Dim _current_id As String

    Public Overrides Sub DoCommand(ByVal id As String)
        ' This is saved before the enabled check because ApplyFilter, ApplySecondFilter and
        ' ApplyGridSettings read the id from this field. It is overwritten when those handlers
        ' send Refresh back through DoCommand, so they must read it before that call.
        _current_id = id

        ' A disabled command is dropped silently, before the cursor changes.
        If Not EnabledCommand(id) Then Exit Sub

        ' The wait cursor is set for the whole dispatch, and the Finally block restores the
        ' default cursor even when a handler throws.
        OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

        Try
            ' Prefix ids carry a filter name or settings key, so they cannot be matched with
            ' Select Case and are tested first.
            If id.IndexOf(CommandNames2.FilterPrefix) = 0 Then    'фильтрация
                ApplyFilter()
            ElseIf id.IndexOf(CommandNames2.SecondFilterPrefix) = 0 Then    'фильтрация (2)
                ApplySecondFilter()
            ElseIf id.IndexOf(CommandNames2.SystemGridSettingsPrefix) = 0 Then    'настройки таблицы
                ApplyGridSettings(True)
            Else
                Select Case id
                    Case "DClick"
                        OBVEVO.Common.Alert.NotImplemented()

                    Case "RClick"
                        ShowPopupMenu()

                    Case "BDelete", "BInsert", "BEnter"
                        OBVEVO.Common.Alert.NotImplemented()

                    Case "ResizeCtrl"
                        ResizeColumns()

                    Case CommandNames2.FilterEditorCommand
                        ShowFiltersEditor()

                    Case CommandNames2.NextRowCommand
                        SelectNextGridRow()

                    Case CommandNames2.PrevRowCommand
                        SelectPreviousGridRow()

                    Case CommandNames2.SelectAllCommand
                        SelectAllGridRows()

                    Case CommandNames2.RefreshCommand
                        RefreshContent()

                    Case CommandNames2.GridSettingsCommand
                        EditGridSettings()

                    Case CommandNames2.StateChangedCommand
                        OnStateChanged()

                    Case CommandNames2.GridReportCommand

                        ExportGridReport(False)

                    Case CommandNames2.GridReportWordCommand

                        ExportGridReport(True)

                    Case CommandNames2.PrintCommand

                        DoPrint()

                    Case CommandNames2.PrintEnvelopeCommand
                        ' Each envelope command maps to one AddressKind. The parent envelope menu
                        ' id maps to DefaultAddress.
                        DoPrintEnvelope(AddressKind.DefaultAddress)

                    Case CommandNames2.PrintEnvelopeLegalCommand
                        DoPrintEnvelope(AddressKind.LegalAddress)

                    Case CommandNames2.PrintEnvelopeHomeCommand
                        DoPrintEnvelope(AddressKind.HomeAddress)

                    Case CommandNames2.PrintEnvelopeReporterCommand
                        DoPrintEnvelope(AddressKind.ReporterAddress)

                    Case CommandNames2.PrintInventoryCommand
                        DoPrintInventory()
                    Case CommandNames2.AddCommentCommand
                        DoAddComment()

                    Case Else
                        MyBase.DoCommand(id)

                End Select
            End If

        Catch ex As Exception
            ' An exception whose message contains "not registered in factory" becomes a warning
            ' that document templates were not found. Any other exception is shown in the error
            ' box.
            If ex.Message.IndexOf("not registered in factory") <> -1 Then
                OBVEVO.Common.Alert.Warning(Nothing, $"Не найдены шаблоны документов.{vbNewLine}Печать почтовых реестров будет невозможна.")
            Else
                OBVEVO.Common.Alert.ShowErrorBox(ex)
            End If
        Finally
            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try


    End Sub

    Private Sub RefreshContent()
        OBVEVO.Common.WeakReferences.Instance.Print()

        If AMAState.ContentView IsNot Nothing Then
            ' The data source is cleared before RefreshView, and form navigation is refreshed
            ' afterwards. None of this runs when there is no content view.
            AMAState.ContentView.ContentViewState.ClearDataSource()
            AMAState.ContentView.RefreshView()
            UiCommandHelper.RefreshFormNavigation(AMAState)
        End If
    End Sub

    Private Sub ShowPopupMenu()
        ' The popup combines the view's popup actions with the grid actions and uses this
        ' controller as the command target, so menu clicks come back through DoCommand.
        Dim popupHelper As New OBVEVO.UIBase.PopupMenuHelper(ContentPopupActions, Me, (New OBVEVO.UIBase.IconList()).GetType())
        popupHelper.ShowPopupMenu()
    End Sub

    Private Sub ResizeColumns()
        OBVEVO.UIBase.BaseXceedListControl.SetXceedColumnWidth(AMAState.GridContentView.ContentViewGrid.Grid, 4)

    End Sub

    Private Sub ShowFiltersEditor()
        ' Stored filters are loaded before the dialog opens. The dialog starts from the predefined
        ' filters and a state built from the filter type name and FilterSpec.
        ContentViewState.InitializeStoredFilters()
        Dim filterState As New UserFilterState(ContentViewState.AMAFilterType.ToString, ContentViewState.FilterSpec)
        Dim arg As New GARTARO.Filters.GUI.EditFiltersDialogArguments(ContentViewState.PredefinedFilters, ContentViewState.PredefinedFilters.Count, filterState, New OBVEVO.Data.FO.AMADataMap)
        Dim dlg As New GARTARO.Filters.GUI.EditFiltersDialog(arg)
        dlg.Icon = AMAState.MainForm.Icon
        Dim refreshData As Boolean = True
        ' On OK, a filter with custom items must also pass the template dialog. If that dialog is
        ' declined, the current filter is kept and no refresh happens. A filter without custom
        ' items is applied directly.
        If dlg.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            Dim namedCustomDBFilter As GARTARO.Filters.Core.NamedCustomDBFilter = dlg.CurrentFilter
            If namedCustomDBFilter.IsCustomItemExist Then
                If CombinedFilterParams.ShowFilterTemplateDialog(namedCustomDBFilter, AMAState) = False Then
                    refreshData = False
                Else
                    ' A new pair is created, so choosing a filter in the editor resets any second
                    ' filter.
                    ContentViewState.CurrentFilter = New FilterPair
                    ContentViewState.CurrentFilter.First = namedCustomDBFilter
                End If
            Else
                ContentViewState.CurrentFilter = New FilterPair
                ContentViewState.CurrentFilter.First = namedCustomDBFilter
            End If
        End If
        dlg.Dispose()
        ' Stored filters are saved whether the dialog ended with OK or not. A refresh also happens
        ' on Cancel, because refreshData stays True.
        ContentViewState.SaveStoredFilters()
        If refreshData Then
            DoCommand(CommandNames2.RefreshCommand)
        End If
    End Sub

    Private Sub ApplyFilter()
        ' Strips the "Filter." prefix from the stored id. For example, "Filter.Active" gives
        ' "Active".
        Dim filterName As String = _current_id.Remove(0, CommandNames2.FilterPrefix.Length)
        ContentViewState.InitializeStoredFilters()
        ' Predefined filters are searched first. The user's saved filters for the same filter type
        ' are searched only when the name is not predefined.
        Dim namedCustomDBFilter As GARTARO.Filters.Core.NamedCustomDBFilter = FilterLookup.FindFilterByName(filterName, ContentViewState.PredefinedFilters)
        If namedCustomDBFilter Is Nothing Then
            Dim userFilters As ArrayList = GARTARO.Filters.Core.UserFilter.Instance.GetNamedCustomDBFilters(ContentViewState.AMAFilterType.ToString)
            namedCustomDBFilter = FilterLookup.FindFilterByName(filterName, userFilters)
        End If
        ' A new filter is built from the one found, so the template dialog below fills in the new
        ' object and not the stored one.
        namedCustomDBFilter = New GARTARO.Filters.Core.NamedCustomDBFilter(namedCustomDBFilter)
        If namedCustomDBFilter.IsCustomItemExist = False OrElse CombinedFilterParams.ShowFilterTemplateDialog(namedCustomDBFilter, AMAState) Then
            ' Only the first half of the existing pair is replaced, so CurrentFilter must already
            ' be set, and the second filter is kept.
            ContentViewState.CurrentFilter.First = namedCustomDBFilter
            DoCommand(CommandNames2.RefreshCommand)
        End If
    End Sub

    Private Sub ApplySecondFilter()
        Dim filterName As String = _current_id.Remove(0, CommandNames2.SecondFilterPrefix.Length)
        ContentViewState.InitializeStoredFilters()
        ' Unlike ApplyFilter, only the second predefined list is searched, and an unknown name
        ' does nothing.
        Dim namedCustomDBFilter As GARTARO.Filters.Core.NamedCustomDBFilter = FilterLookup.FindFilterByName(filterName, ContentViewState.SecondPredefinedFilters)
        If namedCustomDBFilter IsNot Nothing AndAlso (namedCustomDBFilter.IsCustomItemExist = False OrElse CombinedFilterParams.ShowFilterTemplateDialog(namedCustomDBFilter, AMAState)) Then
            ContentViewState.CurrentFilter.Second = namedCustomDBFilter
            DoCommand(CommandNames2.RefreshCommand)
        End If
    End Sub

    Private Sub SelectNextGridRow()
        AMAState.GridContentView.SelectNextRow()
    End Sub

    Private Sub SelectPreviousGridRow()
        AMAState.GridContentView.SelectPreviousRow()
    End Sub

    Private Sub SelectAllGridRows()
        AMAState.GridContentView.SelectAllRows()
    End Sub

    Private Sub ApplyGridSettings(Optional ByVal saveCurrentSettings As Boolean = True)
        ' ApplyingSettings stays True across the save and the refresh and is reset only after the
        ' refresh has finished.
        ContentViewState.ApplyingSettings = True

        If saveCurrentSettings Then
            AMAState.ContentView.SaveSettings()
        End If

        ' Contains, not equality, is used, so any id containing "По умолчанию" selects the view's
        ' default settings. Other ids are resolved by their key after the prefix is removed.
        If _current_id.Contains(CommandNames2.DefaultSettingsName) Then
            ContentViewState.CurrentGridSettings = AMAState.GridContentView.DefaultGridSettings
        Else
            ContentViewState.CurrentGridSettings = AMAState.GridContentView.GetGridSettings(_current_id.Replace(CommandNames2.SystemGridSettingsPrefix, ""))
        End If

        DoCommand(CommandNames2.RefreshCommand)

        ContentViewState.ApplyingSettings = False
        ' The action menu is rebuilt after the settings change, so the checked item follows
        ' CurrentGridSettings.
        RefreshActionMenu()
    End Sub

    Private Sub OnStateChanged()
        ContentViewState.NotifyToolbarChanged()
    End Sub

    Private Sub ExportGridReport(Optional ByVal openInWord As Boolean = False)
        UiCommandHelper.ExportGridReport(ContentViewState.GridControl.Grid, openInWord)
    End Sub

    Private Sub EditGridSettings()
        ' The current settings receive the view's defaults, and the view's layout is saved before
        ' the editor opens, so the dialog works on up-to-date settings.
        ContentViewState.CurrentGridSettings.DefaultSettings = AMAState.GridContentView.DefaultGridSettings
        AMAState.ContentView.SaveSettings()

        Using frmEditGridInfo As New OBVEVO.Common.CS.Grid.FormEditGridInfo(ContentViewState.CurrentGridSettings)
            ' The dialog's column load and save events go to the overridable hooks, so subclasses
            ' can add their own data. Both handlers are removed before the form is disposed.
            AddHandler frmEditGridInfo.GridColumnLoaded, AddressOf OnGridSettingsColumnLoaded
            AddHandler frmEditGridInfo.GridColumnSaved, AddressOf OnGridSettingsColumnSaved
            frmEditGridInfo.ShowDialog(AMAState.MainForm)

            Try
                RemoveHandler frmEditGridInfo.GridColumnLoaded, AddressOf OnGridSettingsColumnLoaded
            Catch
            End Try
            Try
                RemoveHandler frmEditGridInfo.GridColumnSaved, AddressOf OnGridSettingsColumnSaved
            Catch
            End Try
        End Using

        ' _current_id is rebuilt from the edited settings' key so that ApplyGridSettings resolves
        ' them. False is passed because the view's layout was already saved before the dialog
        ' opened.
        _current_id = CommandNames2.SystemGridSettingsPrefix & ContentViewState.CurrentGridSettings.Key
        ApplyGridSettings(False)
    End Sub

    ''' <summary>'Событие, позволяющее прогрузить доп данные в настройки таблицы</summary>
    Protected Overridable Sub OnGridSettingsColumnLoaded(ByVal columnName As String, ByVal flag As Boolean)

    End Sub

    Protected Overridable Sub OnGridSettingsColumnSaved(ByVal columnName As String, ByVal flag As Boolean)

    End Sub

    ''' <summary>'Передача управления на печатную форму</summary>
    Protected Overridable Sub DoPrint()

    End Sub

    Protected Overridable Sub DoPrintEnvelope(ByVal printEnvelopeKind As AddressKind)

    End Sub

    Protected Overridable Sub DoPrintInventory()

    End Sub

    Protected Overridable Sub DoAddComment()

    End Sub

    ''' <summary>
    ''' Shared action instances used by all controllers. The three return-address actions form the
    ''' submenu of PrintEnvelopeAction, and DoCommand maps each of their ids to an AddressKind.
    ''' </summary>
    Public NotInheritable Class ActionDefinitions

        Public Shared PrintEnvelopeLegalAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar(CommandNames2.PrintEnvelopeLegalCommand, "Обратный юридический адрес")
        Public Shared PrintEnvelopeHomeAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar(CommandNames2.PrintEnvelopeHomeCommand, "Обратный домашний адрес")
        Public Shared PrintEnvelopeReporterAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar(CommandNames2.PrintEnvelopeReporterCommand, "Обратный адрес для корреспонденции")
        Public Shared PrintEnvelopeAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar(CommandNames2.PrintEnvelopeCommand, "Печать конвертов", "TPrintEnvelope.png", OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {PrintEnvelopeLegalAction, PrintEnvelopeHomeAction, PrintEnvelopeReporterAction}) With {.IsVisibleText = True}
        Public Shared PrintAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames2.PrintCommand, "Печать списка", "TPrint.png")

        Public Shared GridSettingsAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames2.GridSettingsCommand, "Настройки таблицы...", "TEditTable.png")
        Public Shared GridReportAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames2.GridReportCommand, "Открыть список в Excel", "TExportExcel.png")
        Public Shared GridReportWordAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames2.GridReportWordCommand, "Открыть список в Word", "TExportWord.png")

        Public Shared ExportExcelAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar(CommandNames2.ExportExcelCommand, "Экспорт в MS Excel", String.Empty) With {.IsVisibleText = True}

    End Class

End Class
End Namespace
