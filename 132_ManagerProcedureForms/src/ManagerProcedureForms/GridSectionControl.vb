' Shows a section's DataTable in a grouped Xceed grid and keeps its layout, grouping and filters
' in per-user settings between visits. LoadData brackets InitView and RefreshView with
' StartLoading/EndLoading. RefreshView saves the current state, then BuildView snapshots the first
' visible row and lets LoadGrid resolve grid settings, restore filters, bind the data and attach
' quick search; it then restores scroll position and selection. Grid selection events translate
' grid rows into DataTable rows by index, store them in ContentViewState and raise
' ChangedSelectedRows. SaveSettings runs the reverse path, writing layout and filter values back
' before UserSettings is persisted.
Imports System.ComponentModel
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UIBase
Imports System.Windows.Forms.Integration
Imports OBVEVO.UI
Imports OBVEVO.Common.CS.UI.Helpers
Imports GARTARO.Filters.Core
Imports OBVEVO.Filters.Core.Filters

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Derived sections customise it by overriding GridName, DataSource, DefaultColumns,
    ''' DefaultGroupColumn and DefaultGroups, and the OnBeforeGridDataLoad, OnGridDataLoaded and
    ''' OnSettingsSaved hooks; here those properties return empty values and the hooks do nothing.
    ''' </summary>
    Public Class GridSectionControl

        Public GroupStates As New Dictionary(Of String, Boolean)

        'Для отладки
        Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(GridSectionControl))
        Private Shared LogOptimize As log4net.ILog = OptimizationLog.Log

        ''' <summary>
        ''' Quick-search box, created by LoadFastSearch only when the grid allows quick search and
        ''' otherwise left as Nothing, which is why RefreshView and LoadGrid test it before use.
        ''' </summary>
        Friend WithEvents m_SearchGrid As SearchGrid

        Protected _groupIcon As System.Drawing.Image = IconList.GetImage("group_collapse.png")
        ''' <summary>
        ''' Snapshot of the first visible row, taken by BuildView before the grid is reloaded;
        ''' SelectItemBy uses it afterwards to scroll back to the same record, matched through
        ''' ContentViewState.IndexColumnName.
        ''' </summary>
        Private m_FirstVisibleRow As GridObjectHelper

        Public Delegate Sub ChangedSelectedRowsHandler()

        ''' <summary>
        ''' Raised after ContentViewState.SelectedRows is rebuilt or the current item is cleared;
        ''' moving the current row to a valid data row does not raise it.
        ''' </summary>
        Public Event ChangedSelectedRows As ChangedSelectedRowsHandler

        Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            Me.InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            CollapseButton.ActionImage = _groupIcon
            CollapseButton.ActionImageHover = _groupIcon
        End Sub

        ''' <summary>
        ''' Список несгруппированных настроек
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property DefaultGroups() As System.Collections.IList
            Get
                ' With Nothing, EnsureDefaultSettings creates only the 'По умолчанию' settings
                ' set; overrides return GroupingInfo items whose Name and Column define extra
                ' named sets.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Колонка по которой не идет группировка
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property DefaultGroupColumn() As String
            Get
                ' Used by both DefaultGridSettings and EnsureDefaultSettings as the grouping
                ' column of the default settings set.
                Return String.Empty
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultColumns() As IList
            Get
                ' Passed to GridHelper.FillGridSettings each time DefaultGridSettings is built.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Таблица, из которой идет загрузка
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property DataSource() As DataTable
            Get
                ' LoadGrid reads this once per load and hands it to ContentViewGrid.DataLoad;
                ' overrides can supply a different table.
                Return ContentViewState.DataSource
            End Get
        End Property

        ''' <summary>
        ''' Название грида
        ''' Не путать с названием настроек, сохраняемое в ContentViewState.sID
        ''' В случае единственных настроек грида они могут совпадать
        ''' </summary>
        Public Overridable ReadOnly Property GridName() As String
            Get
                ' Key for every UserSettings lookup in this class, together with
                ' WorkspaceState.CachedTitle, so sections returning the same name share saved
                ' layouts and filters.
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Called on every LoadData; switches the grid to multi-row selection and routes its
        ''' current-row and selection events into ContentViewState.
        ''' </summary>
        Protected Overrides Sub InitView()
            ContentViewGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
            AddHandler ContentViewGrid.Grid.CurrentRowChanged, AddressOf Grid_CurrentRowChanged
            AddHandler ContentViewGrid.Grid.SelectedRowsChanged, AddressOf Grid_SelectedRowsChanged
        End Sub

        Public Overrides Sub InitToolbar()
            MyBase.InitToolbar()
            ' Re-evaluated after each toolbar rebuild, so the collapse button follows whether the
            ' freshly loaded grid is grouped.
            Grid_CollectionChanged()
        End Sub

        Private Sub Grid_CollectionChanged()
            ' Before the grid exists the control counts as ungrouped, so the button is hidden
            ' rather than a null grid being touched.
            Dim _isGroped = Not ContentViewGrid Is Nothing AndAlso Not ContentViewGrid.Grid Is Nothing AndAlso ContentViewGrid.Grid.Groups.Count > 0
            CollapseButton.Visible = _isGroped
            If _isGroped Then
                ' Grouped and ungrouped layouts differ only in Panel2's left padding, 10 versus 27
                ' pixels, while the collapse button is shown or hidden.
                Me.Panel2.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
                Me.pnlTop.Padding = New System.Windows.Forms.Padding(30, 0, 11, 0)
            Else
                Me.Panel2.Padding = New System.Windows.Forms.Padding(27, 0, 0, 0)
                Me.pnlTop.Padding = New System.Windows.Forms.Padding(30, 0, 11, 0)
            End If
        End Sub

        ''' <summary>
        ''' Event-handler signature around ToggleAllGroups.
        ''' </summary>
        Public Sub OnCollapseButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            ToggleAllGroups()
        End Sub

        Public Sub ToggleAllGroups()
            ' All() is true only when every group is collapsed, so with three groups and one of
            ' them expanded the call collapses all three; only a fully collapsed grid gets
            ' expanded. With no groups All() is true and the loop has nothing to do.
            If ContentViewGrid.Grid.Groups.Cast(Of Xceed.Grid.GroupBase)().All(Function(t) t.Collapsed) Then
                For Each group As Xceed.Grid.GroupBase In ContentViewGrid.Grid.Groups
                    group.Expand()
                Next
            Else
                For Each group As Xceed.Grid.GroupBase In ContentViewGrid.Grid.Groups
                    group.Collapse()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Makes the first listed row whose group is expanded, or which has no group, the current
        ''' row, the sole selection and the top visible row; rows in collapsed groups are skipped,
        ''' and if all are hidden nothing changes.
        ''' </summary>
        Private Sub ExpandRow(ByVal rows As ArrayList)
            For Each dataRow As Xceed.Grid.DataRow In rows
                If dataRow.ParentGroup Is Nothing OrElse Not dataRow.ParentGroup.Collapsed Then
                    ContentViewGrid.Grid.CurrentRow = dataRow
                    ContentViewGrid.Grid.SelectedRows.Clear()
                    ContentViewGrid.Grid.SelectedRows.Add(ContentViewGrid.Grid.CurrentRow)
                    ContentViewGrid.Grid.FirstVisibleRow = ContentViewGrid.Grid.CurrentRow
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Рефрешит состояние настроек отчетов, настроек строк
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RefreshReportsSettingState()
            ' Resets every data row's background to the system window colour, dropping any per-row
            ' highlighting.
            For Each row As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows
                row.BackColor = System.Drawing.SystemColors.Window
            Next
        End Sub

        Public Overrides Sub LoadData()
            LogOptimize.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)

            ' InitView runs inside the StartLoading/EndLoading bracket and before RefreshView, so
            ' the selection handlers are attached before rows are bound.
            ContentViewGrid.StartLoading()
            InitView()
            RefreshView()
            ContentViewGrid.EndLoading()
            LogOptimize.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
        End Sub

        Public Overrides Sub RefreshView()
            ' When AMAState is procedure dependent and no debtor procedure is selected, the alert
            ' is shown and the method stops: settings are not saved and the grid is not rebuilt.
            If Not AMAState Is Nothing AndAlso AMAState.IsProcedureDependent AndAlso Not AMAState.IsDebtorProcedureSelected Then
                ShowProcedureAlert(True)
                Return
            End If

            ' Current layout and filters are written to settings before the rebuild because
            ' LoadGrid reads them back; this is skipped while settings are being applied, so
            ' incoming settings are not overwritten by the old grid state.
            If Not ContentViewState.ApplyingSettings Then
                SaveSettings()
            End If

            BuildView(True)

            If Not m_SearchGrid Is Nothing Then
                ' Lets the search box catch up with the rebuilt rows.
                m_SearchGrid.Update()
            End If
        End Sub

        ''' <summary>
        ''' Обновляет только интерфейс с подразделом после которого входим в редактирование
        ''' Сделано, чтобы не перечитывать строки
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub RebuildView()
            ' Same pipeline as RefreshView, but without the procedure check and without saving
            ' settings first.
            BuildView(False)
        End Sub

        ''' <summary>
        ''' Обновление гридового интерфейса. В зависимости от переданного параметра ResetGroup,
        ''' сбрасывает или нет состояние свернутости/развернутости групп
        ''' </summary>
        ''' <param name="resetGroups">Признак сброса свернутости/развернутости групп</param>
        ''' <remarks></remarks>
        Public Overridable Sub BuildView(ByVal resetGroups As Boolean)
            LogOptimize.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)
            ' Taken before LoadGrid replaces the rows, since afterwards the old first visible row
            ' no longer belongs to the grid.
            m_FirstVisibleRow = GridObjectHelper.Init(ContentViewGrid.Grid.FirstVisibleRow, ContentViewState.IndexColumnName)
            ' Hides any alert left by an earlier RefreshView that stopped on a missing procedure.
            ShowProcedureAlert(False)

            ' IsLoading is True only while LoadGrid runs; restoring the selection and rebuilding
            ' the toolbar below happen with it already False.
            ContentViewState.IsLoading = True
            LoadGrid(resetGroups)
            ContentViewState.IsLoading = False

            ' Runs after loading so the saved first visible row and current ID are looked up among
            ' the new rows.
            SelectItemBy()

            InitToolbar()

            ' The stored selection list is cleared as the last step of every build.
            ContentViewState.ClearSelectedRows()
            LogOptimize.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)
        End Sub

        ''' <summary>
        ''' Hook for derived sections; LoadGrid calls it after DataLoad and immediately before
        ''' OnGridDataLoaded.
        ''' </summary>
        Protected Overridable Sub OnBeforeGridDataLoad()

        End Sub

        ''' <summary>
        ''' Поиск грида настроек отчетов, загрузка его настроек по умеолчанию. Определение контекстного меню для грида
        ''' Загрузка контрола отчетов
        ''' </summary>
        ''' <param name="resetGroups"></param>
        ''' <remarks></remarks>
        Private Sub LoadGrid(ByVal resetGroups As Boolean)
            LogOptimize.InfoFormat("Начало загрузки грида для {0}", Me.GetType().Name)
            ' Grid being Nothing on these section settings marks a section that has never been
            ' saved, which triggers the first-visit branch below.
            Dim sectionSettings As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle)

            'Если это первая загрузка заполняем фильтр по умолчанию
            If sectionSettings.Grid Is Nothing Then
                ' First visit: the default settings sets are created and saved, and the filter is
                ' flagged as saved.
                EnsureDefaultSettings()
                ContentViewState.SavedFilter = True
                ContentViewState.CurrentGridSettings = sectionSettings.Grid
            End If

            ' Settings are chosen in this order: those already current in ContentViewState, then
            ' the section's saved grid settings, then freshly built defaults.
            If ContentViewState.CurrentGridSettings Is Nothing Then
                If Not sectionSettings Is Nothing AndAlso Not sectionSettings.Grid Is Nothing Then
                    ContentViewState.CurrentGridSettings = sectionSettings.Grid
                Else
                    ContentViewState.CurrentGridSettings = DefaultGridSettings
                End If
            End If

            'Грузим фильтры
            SetFilterByAMASettings(sectionSettings)

            Dim dataTable As DataTable = Me.DataSource
            ' Binds the table using the resolved grid settings; both hooks run afterwards, then
            ' the grid view is refreshed.
            ContentViewGrid.DataLoad(ContentViewState.CurrentGridSettings, Controller, dataTable, True)

            OnBeforeGridDataLoad()
            OnGridDataLoaded()

            ContentViewGrid.RefreshView()

            ' The search box is built only on the first load; later loads keep the same instance
            ' and call RestoreSearch on it.
            If m_SearchGrid Is Nothing Then
                LoadFastSearch()
            Else
                m_SearchGrid.RestoreSearch()
            End If
            ' Focus goes back to the grid so typed characters reach OnGridKeyPress and start a
            ' quick search.
            ContentViewGrid.Grid.Focus()
            LogOptimize.InfoFormat("Конец загрузки грида для {0}", Me.GetType().Name)
        End Sub

        Private Sub LoadFastSearch()
            'Поиск
            If ContentViewGrid.m_QSearchEnabled Then
                ' Created only when quick search is enabled for this grid, and hosted in
                ' m_SearchPanel.
                m_SearchGrid = New SearchGrid(ContentViewGrid)
                m_SearchGrid.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                Me.m_SearchPanel.Child = m_SearchGrid
                ' Removing before adding keeps a single subscription even if this runs more than
                ' once.
                RemoveHandler ContentViewGrid.Grid.KeyPress, AddressOf OnGridKeyPress
                AddHandler ContentViewGrid.Grid.KeyPress, AddressOf OnGridKeyPress
            End If
        End Sub

        Public Overridable Sub OnGridKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Control characters such as Backspace, Enter or Escape are left to the grid; a
            ' printable key starts a search with that character, e.g. typing 'A' calls
            ' BeginSearch("A").
            If Not Char.IsControl(e.KeyChar) Then
                m_SearchGrid.BeginSearch(e.KeyChar.ToString())
            End If
        End Sub

        ''' <summary>
        ''' Настраивает грид в загрузку первого отчета
        ''' </summary>
        Protected Overridable Sub OnGridDataLoaded()
        End Sub

        Public Function GetGridSettingsFor(ByVal name As String) As GridSettings
            ' Falls back to freshly built defaults when nothing is stored under that name; in both
            ' cases DefaultSettings receives another fresh default instance and Update runs before
            ' the settings are returned.
            Dim gridSettings As GridSettings = UserSettings.Instance.GetGridSettings(name)
            If gridSettings Is Nothing Then gridSettings = DefaultGridSettings
            gridSettings.DefaultSettings = DefaultGridSettings
            gridSettings.Update()
            Return gridSettings
        End Function

        Public Overrides Sub SaveSettings()
            ' Nothing is saved until grid settings have been resolved, e.g. before the first
            ' LoadGrid.
            If Not ContentViewState.CurrentGridSettings Is Nothing Then
                ' Captures the live grid layout into the current settings, which then become the
                ' section's grid settings.
                ContentViewState.CurrentGridSettings.Save(ContentViewState.GridControl.Grid)
                Dim sectionSettings As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle)
                sectionSettings.Grid = ContentViewState.CurrentGridSettings
                ' The second Save is guarded so that an IOException is only logged, and the filter
                ' values and settings file are still written.
                Try
                    sectionSettings.Grid.Save(ContentViewState.GridControl.Grid)
                Catch ex As System.IO.IOException
                    Log.Error(ex)
                End Try
                ' Filter values are copied into the section after the layout, then the
                ' OnSettingsSaved hook runs before the file is written.
                SetFilterSettingsFromFilters(sectionSettings)
                OnSettingsSaved()
                ' The settings file's read-only flag is cleared before every UserSettings save in
                ' this class.
                Util.SetNotReadOnly(UserSettings.Instance.FullPath)
                UserSettings.Instance.Save()
            End If
        End Sub

        Public Overridable Sub OnSettingsSaved()
        End Sub

        '''<summary>
        ''' Инициализация настроек для визуальных настроек
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub EnsureDefaultSettings()
            ' The 'По умолчанию' set is loaded or created, linked to freshly built defaults and
            ' updated.
            Dim _gridSettings As GridSettings = UserSettings.Instance.GetGridSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle, "По умолчанию")
            If _gridSettings Is Nothing Then _gridSettings = UserSettings.Instance.NewGridSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle, "По умолчанию", True)
            _gridSettings.DefaultSettings = DefaultGridSettings
            _gridSettings.Update()

            ' Grouping is first set to 'По умолчанию' and, when the set carries that name,
            ' replaced by DefaultGroupColumn, so for the default set the final grouping is
            ' DefaultGroupColumn.
            GridHelper.SetGroupGridInfo(_gridSettings, "По умолчанию")

            If _gridSettings.Name = "По умолчанию" Then
                GridHelper.SetGroupGridInfo(_gridSettings, DefaultGroupColumn)
            End If

            Util.SetNotReadOnly(UserSettings.Instance.FullPath)
            UserSettings.Instance.Save()

            ' Each DefaultGroups item must be a GroupingInfo; an item named, say, 'By status' with
            ' Column 'Status' yields a set of that name grouped by Status, loaded or created. The
            ' file is saved once after the loop.
            If Not Me.DefaultGroups Is Nothing Then
                Dim _member As GroupingInfo
                For Each _member In Me.DefaultGroups
                    _gridSettings = UserSettings.Instance.GetGridSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle, _member.Name)
                    If _gridSettings Is Nothing Then _gridSettings = UserSettings.Instance.NewGridSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle, _member.Name, True)
                    _gridSettings.DefaultSettings = DefaultGridSettings
                    _gridSettings.Update()
                    GridHelper.SetGroupGridInfo(_gridSettings, _member.Column)
                Next
                UserSettings.Instance.Save()
            End If
        End Sub

        Public ReadOnly Property DefaultGridSettings() As GridSettings
            Get
                ' A new object is built on every access, so two reads never return the same
                ' instance; it holds DefaultColumns grouped by DefaultGroupColumn.
                Dim _gridSettings As GridSettings = New GridSettings(GridName, CreditorClaims.WorkspaceState.CachedTitle, "По умолчанию", True)
                GridHelper.FillGridSettings(_gridSettings, DefaultColumns)
                GridHelper.SetGroupGridInfo(_gridSettings, DefaultGroupColumn)
                Return _gridSettings
            End Get
        End Property

        ''' <summary>
        ''' Метод устанавливает выделение строки
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SelectItemBy()
            'Пробуем определить строку по FirstVisibleRow
            Dim _dataRow As Xceed.Grid.Row = Nothing
            ' First pass restores the scroll position: the row matching the snapshot becomes the
            ' top row, with its group expanded, but only if the row is visible.
            If Not m_FirstVisibleRow Is Nothing Then
                _dataRow = m_FirstVisibleRow.FindRow(ContentViewGrid.Grid)

                If Not _dataRow Is Nothing Then
                    If _dataRow.Visible Then
                        If Not _dataRow.ParentGroup Is Nothing Then _dataRow.ParentGroup.Expand()
                        ContentViewGrid.Grid.FirstVisibleRow = _dataRow

                    End If
                End If
            End If

            'Пробуем определить строку по ID
            If Not ContentViewState.CurrentIndex = Guid.Empty Then
                ' Second pass restores the current record by its ID in IndexColumnName, and runs
                ' only when a current ID is recorded.
                _dataRow = GridRowHelper.FindRowById(ContentViewGrid.Grid, ContentViewState.CurrentIndex, ContentViewState.IndexColumnName)

                If Not _dataRow Is Nothing Then
                    ' The row becomes current only when it is visible and its group is expanded,
                    ' yet it is always made the single selection and brought into view.
                    If (_dataRow.ParentGroup Is Nothing OrElse Not _dataRow.ParentGroup.Collapsed) AndAlso _dataRow.Visible Then ContentViewGrid.Grid.CurrentRow = _dataRow
                    ContentViewGrid.Grid.SelectedRows.Clear()
                    ContentViewGrid.Grid.SelectedRows.Add(_dataRow)
                    _dataRow.BringIntoView()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Выделение несколькиз строк
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub Grid_SelectedRowsChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Without a bound data source there are no DataTable rows to map, so the stored
            ' selection is left as it is.
            If ContentViewGrid.Grid.DataSource Is Nothing Then Exit Sub

            Dim ops As New ArrayList

            For Each selected As Xceed.Grid.DataRow In ContentViewGrid.Grid.SelectedRows
                'Может вернуть невалидный индекс
                If selected.Index >= 0 Then
                    ' The grid row Index is used as a position in the bound DataTable, e.g.
                    ' selected rows with indexes 2 and 5 store Rows(2) and Rows(5), and negative
                    ' indexes are skipped; the DataSource must be a DataTable or the cast throws.
                    ops.Add(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(selected.Index))
                End If
            Next

            ' The list is replaced as a whole, then listeners are notified.
            ContentViewState.SelectedRows = ops
            OnChangedSelectedRows()
        End Sub


        ''' <summary>
        ''' Выделение одной строки
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub Grid_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
            If ContentViewGrid.Grid.DataSource Is Nothing Then Exit Sub
            ' With no current row, the stored current row and the grid selection are cleared and
            ' ChangedSelectedRows is raised.
            If ContentViewGrid.Grid.CurrentRow Is Nothing Then
                CurrentItemCleared()
            Else

                ' Only data rows update state; rows of other types leave
                ' ContentViewState.CurrentRow unchanged.
                If TypeOf ContentViewGrid.Grid.CurrentRow Is Xceed.Grid.DataRow Then
                    Dim actualRow As Xceed.Grid.DataRow = CType(ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)

                    'Такой ситуации как-то не было. Но все же пусть будет: List<ContentViewState.SelectedRows> и список строк в ХeedRows разошлись. 
                    'Пока не пойму, сбрасываем выделение и состояние, иначе крашится приложение
                    If actualRow Is Nothing Then
                        CurrentItemCleared()
                        Exit Sub
                    End If

                    ' A negative index leaves the previous CurrentRow in place; otherwise the
                    ' DataTable row at the same position becomes current. No event is raised on
                    ' this path.
                    If actualRow.Index >= 0 Then
                        ContentViewState.CurrentRow = CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(actualRow.Index)
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' Used when the grid has no valid current row: resets the stored current row, empties the
        ''' grid selection and notifies listeners.
        ''' </summary>
        Private Sub CurrentItemCleared()
            ContentViewState.CurrentRow = Nothing
            ContentViewGrid.Grid.SelectedRows.Clear()
            OnChangedSelectedRows()
        End Sub

        Private Sub OnChangedSelectedRows()
            RaiseEvent ChangedSelectedRows()
        End Sub

        Public Sub SelectNextRow()
            ' CurrentRow must be a DataRow or Nothing, since CType throws for other row types;
            ' with no current row nothing happens.
            Dim _nextRow As Xceed.Grid.DataRow = CType(ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
            If Not _nextRow Is Nothing Then
                ' Wraps around: with 5 data rows the row at index 4 moves to index 0, any other
                ' row moves to Index + 1, and the new row becomes the only selection.
                If _nextRow.Index = ContentViewGrid.Grid.DataRows.Count - 1 Then
                    ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(0)
                Else
                    ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(_nextRow.Index + 1)
                End If
                ContentViewGrid.Grid.SelectedRows.Clear()
                ContentViewGrid.Grid.SelectedRows.Add(ContentViewGrid.Grid.CurrentRow)
            End If
        End Sub

        Public Sub SelectPreviousRow()
            Dim _previousRow As Xceed.Grid.DataRow = CType(ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
            If Not _previousRow Is Nothing Then
                ' Wraps backwards: index 0 moves to the last data row, index 4 of 5, any other row
                ' moves to Index - 1.
                If _previousRow.Index = 0 Then
                    ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(ContentViewGrid.Grid.DataRows.Count - 1)
                Else
                    ContentViewGrid.Grid.CurrentRow = ContentViewGrid.Grid.DataRows(_previousRow.Index - 1)
                End If
                ContentViewGrid.Grid.SelectedRows.Clear()
                ContentViewGrid.Grid.SelectedRows.Add(ContentViewGrid.Grid.CurrentRow)
            End If
        End Sub

        Public Sub SelectAllRows()
            ' The selection is rebuilt from scratch to hold every data row, including rows inside
            ' collapsed groups.
            ContentViewGrid.Grid.SelectedRows.Clear()
            For Each dataRow As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows
                ContentViewGrid.Grid.SelectedRows.Add(dataRow)
            Next
        End Sub

        ''' <summary>
        ''' Restores ContentViewState.CurrentFilter from saved section settings; it exits without
        ''' changes when no filter was saved or the section has no predefined filters.
        ''' </summary>
        Private Sub SetFilterByAMASettings(ByVal sectionSettings As SectionSettings)
            Try
                Dim _filterSettings As FilterSettings = sectionSettings.Filter
                If _filterSettings Is Nothing Then Exit Sub
                If ContentViewState.PredefinedFilters Is Nothing Then
                    Exit Sub
                End If

                ContentViewState.InitializeStoredFilters()

                ' Candidates for the first filter are the predefined filters followed by the
                ' user's DB filters of this section's AMAFilterType.
                Dim _allFilters As ArrayList = New ArrayList(ContentViewState.PredefinedFilters)
                Dim _userFilters As ArrayList = UserFilter.Instance.GetNamedCustomDBFilters(ContentViewState.AMAFilterType.ToString)
                If Not _userFilters Is Nothing Then _allFilters.AddRange(_userFilters)


                ' The saved name may hold two filter names joined by ';': 'A;B' looks up A among
                ' all candidates and B only among SecondPredefinedFilters, while a name without
                ' ';' yields only the first filter.
                Dim _customDBFilterNames As String() = _filterSettings.Name.Split(";"c)

                Dim _customDBFilter As NamedCustomDBFilter = NamedFilterFinder.FindFilterByName(_customDBFilterNames(0), _allFilters)
                Dim _secondCustomDBFilter As NamedCustomDBFilter = Nothing

                If _customDBFilterNames.Length > 1 Then
                    _secondCustomDBFilter = NamedFilterFinder.FindFilterByName(_customDBFilterNames(1), New ArrayList(ContentViewState.SecondPredefinedFilters))
                End If

                ' A missing first filter whose name contains one of these fragments resets the
                ' filter silently; any other missing name is logged together with the available DB
                ' filters and reported to the user, and its stored filter settings are deleted.
                If _customDBFilter Is Nothing Then
                    If _filterSettings.Name.Contains("Четвертая очередь. ") _
                    OrElse _filterSettings.Name.Contains("Третья очередь. ") _
                    OrElse _filterSettings.Name.Contains("Собрания кредиторов") _
                    OrElse _filterSettings.Name.Contains("Собрания участников строительства") Then
                        ContentViewState.CurrentFilter = Nothing
                        Exit Sub
                    End If

                    Log.Error("Среди пользовательских фильтров в базе не нашелся указанный в xml фильтр с именем '" & _filterSettings.Name & "'")
                    Alert.Warning(Nothing, "При восстановлении состояния пользовательских фильтров произошла ошибка." + vbNewLine _
                                    + "Будут установлены настройки фильтров по умолчанию.")
                    Dim _filters As ArrayList = UserFilter.Instance.GetNamedCustomDBFilters(ContentViewState.AMAFilterType.ToString)
                    If Not _filters Is Nothing Then
                        For Each f As NamedCustomDBFilter In _filters
                            Log.Error("В базе найден пользовательский фильтр с именем " & f.Name)
                        Next
                    End If

                    Log.Error("Из файла xml удален пользовательский фильтр с именем '" & _filterSettings.Name & "'")
                    UserSettings.Instance.DeleteFilterSettings(_filterSettings.Key)
                    ContentViewState.CurrentFilter = Nothing
                Else
                    ' Found filters go into a new FilterPair as new NamedCustomDBFilter objects
                    ' built from them; Second stays Nothing when no second filter was found.
                    ContentViewState.CurrentFilter = New CreditorClaims.FilterPair
                    ContentViewState.CurrentFilter.First = New NamedCustomDBFilter(_customDBFilter)

                    If Not _secondCustomDBFilter Is Nothing Then
                        ContentViewState.CurrentFilter.Second = New NamedCustomDBFilter(_secondCustomDBFilter)
                    End If
                End If

                If Not ContentViewState.CurrentFilter Is Nothing Then
                    Dim _errors As New List(Of FieldFilter)
                    ' Saved parameters are applied field by field, matched by field id; a field
                    ' whose settings are missing or fail to parse makes SetFieldFilterParams throw
                    ' and is collected here.
                    For Each _field As FieldFilter In CType(ContentViewState.CurrentFilter.First, CustomDBFilter).FieldFilters
                        Try
                            Dim _paramSettings As FilterParamSettings = _filterSettings.GetFilterParamSettings(_field.id)
                            SetFieldFilterParams(_field, _paramSettings)
                        Catch x As Exception
                            _errors.Add(_field)
                        End Try
                    Next

                    ' Failed fields are removed after the loop, so the collection is not changed
                    ' while it is being enumerated.
                    For Each _error As FieldFilter In _errors
                        CType(ContentViewState.CurrentFilter.First, CustomDBFilter).FieldFilters.Remove(_error)
                    Next
                    ' Emptied so that the second filter's failures are tracked separately.
                    _errors.Clear()

                    If Not ContentViewState.CurrentFilter.Second Is Nothing Then
                        ' Fields of both filters read from the same FilterSettings, so their
                        ' parameters are looked up by field id alone.
                        For Each _field As FieldFilter In CType(ContentViewState.CurrentFilter.Second, CustomDBFilter).FieldFilters
                            Try
                                Dim _paramSettings As FilterParamSettings = _filterSettings.GetFilterParamSettings(_field.id)
                                SetFieldFilterParams(_field, _paramSettings)
                            Catch x As Exception
                                _errors.Add(_field)
                            End Try
                        Next

                        For Each _error As FieldFilter In _errors
                            CType(ContentViewState.CurrentFilter.Second, CustomDBFilter).FieldFilters.Remove(_error)
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Any other failure shows the error and leaves the section with no filter.
                Alert.ShowErrorBox(ex, Nothing)
                ContentViewState.CurrentFilter = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Writes the current filter's field values into filter settings named after GridName and
        ''' the filter's Name, then attaches them to the section; with no current filter the
        ''' section's filter settings are left untouched.
        ''' </summary>
        Private Sub SetFilterSettingsFromFilters(ByVal sectionSettings As SectionSettings)
            Try
                If Not ContentViewState.CurrentFilter Is Nothing Then
                    Dim _filterSettings As FilterSettings = UserSettings.Instance.GetSafeFilterSettings(GridName, ContentViewState.CurrentFilter.Name, CreditorClaims.WorkspaceState.CachedTitle)
                    Dim _paramSettings As FilterParamSettings

                    For Each _field As FieldFilter In CType(ContentViewState.CurrentFilter.First, CustomDBFilter).FieldFilters
                        _paramSettings = _filterSettings.GetFilterParamSettings(_field.id)
                        ' Parameter settings are created the first time a field is saved.
                        If _paramSettings Is Nothing Then _paramSettings = _filterSettings.AddFilterParamSettings(_field.id)
                        SetFilterParamsSettingsFromFieldFilter(_paramSettings, _field)
                    Next

                    If Not ContentViewState.CurrentFilter.Second Is Nothing Then
                        For Each _field As FieldFilter In CType(ContentViewState.CurrentFilter.Second, CustomDBFilter).FieldFilters
                            _paramSettings = _filterSettings.GetFilterParamSettings(_field.id)
                            If _paramSettings Is Nothing Then _paramSettings = _filterSettings.AddFilterParamSettings(_field.id)
                            SetFilterParamsSettingsFromFieldFilter(_paramSettings, _field)
                        Next
                    End If

                    sectionSettings.Filter = _filterSettings
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
                ' On failure the error is shown and the section keeps no filter settings.
                sectionSettings.Filter = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Устанавливаем настройки параметра фильтра из самого фильтра
        ''' </summary>
        ''' <param name="paramSettings"></param>
        ''' <param name="fieldFilter"></param>
        ''' <remarks></remarks>
        Private Sub SetFilterParamsSettingsFromFieldFilter(ByVal paramSettings As FilterParamSettings, ByVal fieldFilter As FieldFilter)
            ' Types are matched exactly with GetType.Equals, so subclasses of these filter types
            ' are not written; every value is stored as a string in the current culture's format,
            ' and the compare variants as integers.
            If fieldFilter.GetType.Equals(GetType(NumberFieldFilter)) Then
                paramSettings.CompareVariant = CType(CType(fieldFilter, NumberFieldFilter).CompareNumberVariant, Integer)
                paramSettings.ValueToCompare = CType(fieldFilter, NumberFieldFilter).ValueToCompareWith.ToString()
                paramSettings.Value2ToCompare = CType(fieldFilter, NumberFieldFilter).Value2ToCompareWith.ToString()
            End If
            If fieldFilter.GetType.Equals(GetType(StringFieldFilter)) Then
                paramSettings.CompareVariant = CType(CType(fieldFilter, StringFieldFilter).CompareStringVariant, Integer)
                paramSettings.ValueToCompare = CType(fieldFilter, StringFieldFilter).ValueToCompareWith
            End If
            If fieldFilter.GetType.Equals(GetType(DateTimeFieldFilter)) Then
                Dim id As DateTimeFieldFilter = CType(fieldFilter, DateTimeFieldFilter)
                paramSettings.CompareVariant = CType(id.CompareDateVariant, Integer)
                ' When a date is marked as current, today's date is written instead of the stored
                ' date, so the saved value is the date of the save.
                paramSettings.ValueToCompare = CStr(IIf(id.Date1IsCurrent, DateTime.Now.Date, id.Date1))
                paramSettings.Value2ToCompare = CStr(IIf(id.Date2IsCurrent, DateTime.Now.Date, id.Date2))
            End If
            If fieldFilter.GetType.Equals(GetType(BooleanFieldFilter)) Then
                paramSettings.ValueToCompare = CType(fieldFilter, BooleanFieldFilter).ValueToCompareWith.ToString()
            End If
            If fieldFilter.GetType.Equals(GetType(EnumFieldFilter)) Then
                paramSettings.ValueToCompare = CStr(CType(fieldFilter, EnumFieldFilter).ValueToCompareWith)
                paramSettings.CompareVariant = CType(CType(fieldFilter, EnumFieldFilter).CompareNumberVariant, Integer)
            End If
        End Sub

        ''' <summary>
        ''' Устанавливаем значения фильтров из настроек
        ''' </summary>
        ''' <param name="fieldFilter"></param>
        ''' <param name="paramSettings"></param>
        ''' <remarks></remarks>
        Private Sub SetFieldFilterParams(ByVal fieldFilter As FieldFilter, ByVal paramSettings As FilterParamSettings)
            ' Mirror of SetFilterParamsSettingsFromFieldFilter: each exactly matched type is
            ' marked filled and its values are parsed back from the stored strings.
            If fieldFilter.GetType.Equals(GetType(NumberFieldFilter)) Then
                CType(fieldFilter, NumberFieldFilter).IsFilled = True
                CType(fieldFilter, NumberFieldFilter).CompareNumberVariant = CType(paramSettings.CompareVariant, CompareNumberVariants)
                ' Both values are parsed even when the comparison uses only one, so an unparseable
                ' second value throws and makes the caller drop this field.
                CType(fieldFilter, NumberFieldFilter).ValueToCompareWith = Decimal.Parse(paramSettings.ValueToCompare)
                CType(fieldFilter, NumberFieldFilter).Value2ToCompareWith = Decimal.Parse(paramSettings.Value2ToCompare)
            End If
            If fieldFilter.GetType.Equals(GetType(StringFieldFilter)) Then
                CType(fieldFilter, StringFieldFilter).IsFilled = True
                CType(fieldFilter, StringFieldFilter).CompareStringVariant = CType(paramSettings.CompareVariant, CompareStringVariants)
                CType(fieldFilter, StringFieldFilter).ValueToCompareWith = paramSettings.ValueToCompare
            End If
            If fieldFilter.GetType.Equals(GetType(DateTimeFieldFilter)) Then
                CType(fieldFilter, DateTimeFieldFilter).IsFilled = True
                CType(fieldFilter, DateTimeFieldFilter).CompareDateVariant = CType(paramSettings.CompareVariant, CompareDateVariants)
                ' DateTime.Parse reads the string written by CStr, so a culture change between
                ' save and load can make parsing fail and the field be dropped.
                CType(fieldFilter, DateTimeFieldFilter).Date1 = DateTime.Parse(paramSettings.ValueToCompare)
                CType(fieldFilter, DateTimeFieldFilter).Date2 = DateTime.Parse(paramSettings.Value2ToCompare)
            End If
            If fieldFilter.GetType.Equals(GetType(BooleanFieldFilter)) Then
                CType(fieldFilter, BooleanFieldFilter).IsFilled = True
                CType(fieldFilter, BooleanFieldFilter).ValueToCompareWith = Boolean.Parse(paramSettings.ValueToCompare)
            End If
            If fieldFilter.GetType.Equals(GetType(EnumFieldFilter)) Then
                CType(fieldFilter, EnumFieldFilter).IsFilled = True
                ' CInt turns the stored string back into the integer that CStr wrote.
                CType(fieldFilter, EnumFieldFilter).ValueToCompareWith = CInt(paramSettings.ValueToCompare)
                CType(fieldFilter, EnumFieldFilter).CompareNumberVariant = CType(paramSettings.CompareVariant, CompareNumberVariants)
            End If
        End Sub

#Region "Пока бяки"

        ''' <summary>
        ''' Leaving the control saves the grid layout and filters, in addition to the save
        ''' RefreshView performs.
        ''' </summary>
        Private Sub GridSectionControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
            SaveSettings()
        End Sub

#End Region

        Public Overrides Sub ShowProcedureAlert(ByVal show As Boolean)
            ' Only forwards to the base implementation.
            MyBase.ShowProcedureAlert(show)
        End Sub

    End Class

End Namespace
