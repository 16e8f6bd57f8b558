' Hosts a data grid section that loads a table from the view state, restores the user's saved
' layout and filters, and writes them back when the view is refreshed or the control loses focus.
' LoadData brackets RefreshView, which saves the current settings and then calls LoadInterface.
' LoadInterface runs LoadGrid, which resolves grid settings, restores filters, binds the data and
' sets up quick search, and then restores scroll position, current row and toolbar. Grid selection
' events copy the chosen table rows into the shared view state and raise ChangedSelectedRows.
' GetFilterSettings and SetFilterSettings turn each field filter into saved parameter settings and
' back.
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Grids
Imports log4net

Imports Xceed.Grid
Imports Xceed.Utils

Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Common
Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports GARTARO.Filters.Core
Imports OBVEVO.Filters.Core.Filters

Namespace CreditorClaims
Public Class ExtGridControl

    ''' <summary>
    ''' Keyed collection of Boolean flags that outside code can read and fill.
    ''' </summary>
    Public ExpansionStates As New Dictionary(Of String, Boolean)

    Public Sub New()

        ' The search host is created before InitializeComponent, so it already exists when the
        ' designed layout is built; LoadSearchGrid later places the search control inside it.
        m_SearchPanel = New System.Windows.Forms.Integration.ElementHost

        _groupCollapseImage = IconList.GetImage("group_collapse.png")

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        ' The same image is used for the normal and hover states, so the button does not change
        ' look on hover.
        Me.CollapseButton.ActionImage = _groupCollapseImage
        Me.CollapseButton.ActionImageHover = _groupCollapseImage
    End Sub

    ''' <summary>
    ''' Overridable hooks for derived sections; the base returns Nothing or an empty string. With
    ''' DefaultGroups left as Nothing, EnsureDefaultSettings creates only the default-named
    ''' settings.
    ''' </summary>
    Public Overridable ReadOnly Property DefaultGroups As IList
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultGroupColumn As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultColumns As IList
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' The table bound to the grid by LoadGrid, read from the shared view state on each access.
    ''' </summary>
    Public Overridable ReadOnly Property DataSource As DataTable
        Get
            Return Me.ContentViewState.DataSource
        End Get
    End Property

    Public Overridable ReadOnly Property GridName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Delegate Sub SelectedRowsChangedHandler()

    ''' <summary>
    ''' Raised by OnChangedSelectedRows after the view state's selected rows are rebuilt, and also
    ''' when the current row is reset.
    ''' </summary>
    Public Event ChangedSelectedRows As SelectedRowsChangedHandler

    ''' <summary>
    ''' Turns on extended multi-row selection and connects the grid's row events to the handlers
    ''' that keep ContentViewState.CurrentRow and SelectedRows in step with the grid.
    ''' </summary>
    Protected Overrides Sub InitView()
        Me.ContentViewGrid.Grid.SelectionMode = Global.System.Windows.Forms.SelectionMode.MultiExtended
        AddHandler Me.ContentViewGrid.Grid.CurrentRowChanged, AddressOf Me.ContentViewGrid_CurrentRowChanged
        AddHandler Me.ContentViewGrid.Grid.SelectedRowsChanged, AddressOf Me.ContentViewGrid_SelectedRowsChanged
    End Sub

    Public Overrides Sub InitToolbar()
        MyBase.InitToolbar()
        ' The collapse button depends on the grid's groups, so its visibility is worked out again
        ' after the base toolbar is built.
        Me.ToggleButton()
    End Sub

    Private Sub ToggleButton()
        ' The button is shown only when a grid exists and has at least one group. Each guard is
        ' checked before the next, so a missing grid simply hides the button.
        Dim showButton As Boolean = Me.ContentViewGrid IsNot Nothing AndAlso Me.ContentViewGrid.Grid IsNot Nothing AndAlso Me.ContentViewGrid.Grid.Groups.Count > 0
        Me.CollapseButton.Visible = showButton
        If showButton Then
            ' Panel2 gets a left padding of 10 when the button is shown and 27 when it is hidden.
            Me.Panel2.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
            Me.pnlTop.Padding = New System.Windows.Forms.Padding(30, 0, 11, 0)
        Else
            Me.Panel2.Padding = New System.Windows.Forms.Padding(27, 0, 0, 0)
            Me.pnlTop.Padding = New System.Windows.Forms.Padding(30, 0, 11, 0)
        End If
    End Sub

    Public Sub OnCollapseButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.ToggleGroups()
    End Sub

    ''' <summary>
    ''' Acts as a toggle. If every group is collapsed, all are expanded; otherwise all are
    ''' collapsed. For example, with three groups of which one is open, the first test fails and all
    ''' three collapse. With no groups, All returns True and the expand loop does nothing.
    ''' </summary>
    Public Sub ToggleGroups()
        If Me.ContentViewGrid.Grid.Groups.Cast(Of GroupBase)().All(Function(x) x.Collapsed) Then
            For Each group As GroupBase In Me.ContentViewGrid.Grid.Groups
                group.Expand()
            Next
            Return
        End If

        'Схлопываем ВСЕ
        For Each group As GroupBase In Me.ContentViewGrid.Grid.Groups
            group.Collapse()
        Next
    End Sub

    ''' <summary>
    ''' Makes the first row in the list that is not inside a collapsed group the current row,
    ''' selects only that row and scrolls it to the top. If every row is hidden, nothing changes.
    ''' </summary>
    Private Sub SelectFirstVisibleRow(ByVal arParents As ArrayList)
        For Each row As Global.Xceed.Grid.DataRow In arParents
            If row.ParentGroup Is Nothing OrElse row.ParentGroup.Collapsed = False Then
                Me.ContentViewGrid.Grid.CurrentRow = row
                Me.ContentViewGrid.Grid.SelectedRows.Clear()
                Me.ContentViewGrid.Grid.SelectedRows.Add(Me.ContentViewGrid.Grid.CurrentRow)
                Me.ContentViewGrid.Grid.FirstVisibleRow = Me.ContentViewGrid.Grid.CurrentRow
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the background of every data row back to the system window colour.
    ''' </summary>
    Private Sub RemoveBackColorForSuccessoryRows()
        For Each row As Global.Xceed.Grid.DataRow In Me.ContentViewGrid.Grid.DataRows
            row.BackColor = SystemColors.Window
        Next
    End Sub

    Public Overrides Sub LoadData()
        _optimizationLog.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)

        ' StartLoading and EndLoading wrap the whole load, so the grid is marked as loading while
        ' InitView and RefreshView run.
        Me.ContentViewGrid.StartLoading()
        Me.InitView()

        Me.RefreshView()

        Me.ContentViewGrid.EndLoading()
        _optimizationLog.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
    End Sub

    Public Overrides Sub RefreshView()
        ' In procedure-dependent sections, when no debtor procedure is selected, the alert is
        ' shown and nothing is loaded or saved.
        If Me.AMAState.IsProcedureDependent Then
            If Not Me.AMAState.IsDebtorProcedureSelected Then
                ShowProcedureAlert(True)
                Return
            End If
        End If

        ' The current layout and filters are saved before reloading, so LoadGrid reads them back.
        ' This is skipped while settings are being applied, which keeps a partly applied state
        ' from being written.
        If Not Me.ContentViewState.ApplyingSettings Then
            Me.SaveSettings()
        End If

        LoadInterface(True)

        If Not Me.m_SearchGrid Is Nothing Then
            Me.m_SearchGrid.Update()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the interface with keepIdentification set to False, unlike RefreshView, which passes
    ''' True and saves settings first.
    ''' </summary>
    Public Overridable Sub ReloadInterface()
        LoadInterface(False)
    End Sub

    Public Overridable Sub LoadInterface(keepIdentification As Boolean)
        _optimizationLog.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)
        ' Records where the first visible row is, using the index column, before the grid is
        ' rebuilt. LoadCurrents later uses this to scroll back to the same place.
        Me.gohl = GridObjectHelper.Init(Me.ContentViewGrid.Grid.FirstVisibleRow, Me.ContentViewState.IndexColumnName)
        ' Hides the procedure alert that RefreshView may have shown earlier.
        ShowProcedureAlert(False)

        ' IsLoading stays True only while LoadGrid binds the data, so code that reads the view
        ' state can tell a reload apart from a user change.
        Me.ContentViewState.IsLoading = True
        LoadGrid(keepIdentification)
        Me.ContentViewState.IsLoading = False

        ' The current row is restored after loading, and only then is the toolbar rebuilt, because
        ' the collapse button depends on the groups the newly loaded settings created.
        LoadCurrents()
        Me.InitToolbar()

        ' The selection kept in the view state is cleared once the reload is done.
        Me.ContentViewState.ClearSelectedRows()

        _optimizationLog.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)
    End Sub

    ''' <summary>
    ''' Empty hook that LoadGrid calls after the data is bound. OnGridDataLoaded is called right
    ''' after it, and then the grid view is refreshed.
    ''' </summary>
    Protected Overridable Sub OnGridLoading()

    End Sub

    ''' <summary>
    ''' Блок загрузки собственно таблицы
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadGrid(keepIdentification As Boolean)
        ' Grid settings are chosen in this order: settings already held in the view state, then
        ' the section's saved settings, then DefaultGridSettings built from the overridable
        ' defaults.
        _optimizationLog.InfoFormat("Начало загрузки грида для {0}", Me.GetType().Name)

        'Загрузка настроек пользователя
        Dim sectionSettings As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(Me.GridName, WorkspaceState.CachedTitle)

        ' With no saved grid for the section, default and grouping settings are created and
        ' stored, and the filter is marked as saved. CurrentGridSettings is then set to the
        ' section's grid, which is still Nothing, so the next block falls back to
        ' DefaultGridSettings.
        If sectionSettings.Grid Is Nothing Then
            Me.EnsureDefaultSettings()
            Me.ContentViewState.SavedFilter = True
            Me.ContentViewState.CurrentGridSettings = sectionSettings.Grid
        End If

        If Me.ContentViewState.CurrentGridSettings Is Nothing Then
            If sectionSettings.Grid IsNot Nothing Then
                Me.ContentViewState.CurrentGridSettings = sectionSettings.Grid
            Else
                Me.ContentViewState.CurrentGridSettings = Me.DefaultGridSettings
            End If
        End If

        ' Filters are restored into ContentViewState.CurrentFilter before DataLoad, so the data is
        ' loaded with the restored filter.
        Me.GetFilterSettings(sectionSettings)

        Dim sourceData As DataTable = Me.DataSource
        Me.ContentViewGrid.DataLoad(Me.ContentViewState.CurrentGridSettings, Me.Controller, sourceData, True)

        OnGridLoading()

        OnGridDataLoaded()

        Me.ContentViewGrid.RefreshView()

        ' The search control is built on the first load only. Later loads restore the search that
        ' was already there.
        If Me.m_SearchGrid Is Nothing Then
            LoadSearchGrid()
        Else
            Me.m_SearchGrid.RestoreSearch()
        End If

        Me.ContentViewGrid.Grid.Focus()
        _optimizationLog.InfoFormat("Конец загрузки грида для {0}", Me.GetType().Name)
    End Sub

    Private Sub LoadSearchGrid()
        ' Quick search is set up only when the grid has it enabled. Otherwise m_SearchGrid stays
        ' Nothing, and the other search calls check for that.
        If Me.ContentViewGrid.m_QSearchEnabled Then
            Me.m_SearchGrid = New SearchGrid(Me.ContentViewGrid)
            Me.m_SearchGrid.HorizontalAlignment = Global.System.Windows.HorizontalAlignment.Left

            Me.m_SearchPanel.Child = m_SearchGrid
            ' The handler is removed before it is added, so the grid never ends up with KeyPress
            ' subscribed twice.
            RemoveHandler Me.ContentViewGrid.Grid.KeyPress, AddressOf Me.OnGridKeyPress
            AddHandler Me.ContentViewGrid.Grid.KeyPress, AddressOf Me.OnGridKeyPress
        End If

    End Sub

    Public Overridable Sub OnGridKeyPress(ByVal sender As Object, ByVal e As Global.System.Windows.Forms.KeyPressEventArgs)
        ' Only printable characters start a search, with the typed character as the first text.
        ' Control keys such as Backspace, Enter and Escape go to the grid as usual.
        If Not Char.IsControl(e.KeyChar) Then
            Me.m_SearchGrid.BeginSearch(e.KeyChar.ToString())
        End If
    End Sub

    Protected Overridable Sub OnGridDataLoaded()

    End Sub

    ''' <summary>
    ''' Looks up stored settings by key and falls back to DefaultGridSettings when none are found.
    ''' In both cases it attaches a fresh default copy and calls Update, so the result reflects the
    ''' current defaults.
    ''' </summary>
    Public Function GetGridSettings(settingsKey As String) As GridSettings
        Dim result = UserSettings.Instance.GetGridSettings(settingsKey)

        If result Is Nothing Then
            result = DefaultGridSettings
        End If

        result.DefaultSettings = DefaultGridSettings

        result.Update()

        Return result
    End Function

    ''' <summary>
    ''' Does nothing until LoadGrid has set CurrentGridSettings. The grid layout is stored on the
    ''' section's settings, the filter is added, OnSettingsSaved runs, and the settings file is
    ''' cleared of its read-only flag and written.
    ''' </summary>
    Public Overrides Sub SaveSettings()
        'Сохранение настроек пользователя
        If Me.ContentViewState.CurrentGridSettings IsNot Nothing Then
            Me.ContentViewState.CurrentGridSettings.Save(Me.ContentViewState.GridControl.Grid)
            Dim sectionSettings As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(Me.GridName, WorkspaceState.CachedTitle)
            sectionSettings.Grid = Me.ContentViewState.CurrentGridSettings
            ' A failure to write the layout is only logged, so the filter settings are still
            ' stored and the file is still saved.
            Try
                sectionSettings.Grid.Save(Me.ContentViewState.GridControl.Grid)
            Catch e As IO.IOException
                _log.Error(e)
            End Try
            Me.SetFilterSettings(sectionSettings)
            OnSettingsSaved()
            OBVEVO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
            UserSettings.Instance.Save()

        End If
    End Sub

    ''' <summary>
    ''' Empty hook called after the grid and filter settings are placed on the section and before
    ''' the file is written, so overrides can add to what gets saved.
    ''' </summary>
    Public Overridable Sub OnSettingsSaved()

    End Sub

    ''' <summary>
    ''' Загрузка настроек по умолчанию
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EnsureDefaultSettings()
        ' Fetches the grid settings named "По умолчанию" for this grid and workspace, or creates
        ' them. It then fills them from the current defaults and saves the file.
        Dim defaultGS = UserSettings.Instance.GetGridSettings(Me.GridName, WorkspaceState.CachedTitle, "По умолчанию")

        If defaultGS Is Nothing Then
            defaultGS = UserSettings.Instance.NewGridSettings(Me.GridName, WorkspaceState.CachedTitle, "По умолчанию", True)
        End If

        defaultGS.DefaultSettings = Me.DefaultGridSettings
        defaultGS.Update()
        GridHelper.SetGroupGridInfo(defaultGS, "По умолчанию")

        ' When the fetched or created settings carry the default name, the placeholder grouping
        ' set just before is replaced by DefaultGroupColumn.
        If defaultGS.Name = "По умолчанию" Then
            GridHelper.SetGroupGridInfo(defaultGS, Me.DefaultGroupColumn)
        End If

        OBVEVO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
        UserSettings.Instance.Save()

        If Me.DefaultGroups IsNot Nothing Then
            ' Creates or updates one named settings entry for each default grouping, named after
            ' GroupingInfo.Name and grouped by its Column. All of them are written with one Save
            ' after the loop.
            For Each grEl As GroupingInfo In Me.DefaultGroups
                Dim groupingSettings = UserSettings.Instance.GetGridSettings(Me.GridName, WorkspaceState.CachedTitle, grEl.Name)

                If groupingSettings Is Nothing Then
                    groupingSettings = UserSettings.Instance.NewGridSettings(Me.GridName, WorkspaceState.CachedTitle, grEl.Name, True)
                End If

                groupingSettings.DefaultSettings = Me.DefaultGridSettings
                groupingSettings.Update()
                GridHelper.SetGroupGridInfo(groupingSettings, grEl.Column)
            Next
            UserSettings.Instance.Save()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new settings object on every read, filled with DefaultColumns and grouped by
    ''' DefaultGroupColumn, so callers can change the result without affecting later reads.
    ''' </summary>
    Public ReadOnly Property DefaultGridSettings As GridSettings
        Get
            Dim defaultGS As GridSettings = New GridSettings(Me.GridName, WorkspaceState.CachedTitle, "По умолчанию", True)
            GridHelper.FillGridSettings(defaultGS, Me.DefaultColumns)
            GridHelper.SetGroupGridInfo(defaultGS, Me.DefaultGroupColumn)
            Return defaultGS
        End Get
    End Property

    Private Sub LoadCurrents()
        Dim row As Global.Xceed.Grid.Row = Nothing
        ' First scrolls back to the row recorded before the reload. If that row is visible, its
        ' group is expanded and the row is made the first visible row.
        If Not Me.gohl Is Nothing Then
            row = Me.gohl.FindRow(Me.ContentViewGrid.Grid)
            If Not row Is Nothing AndAlso row.Visible Then
                If Not row.ParentGroup Is Nothing Then row.ParentGroup.Expand()
                Me.ContentViewGrid.Grid.FirstVisibleRow = row
            End If
        End If

        ' Then restores the current record by its Guid in the index column. An empty Guid skips
        ' this step.
        If Me.ContentViewState.CurrentIndex <> Guid.Empty Then
            row = GridRowHelper.FindRowById(Me.ContentViewGrid.Grid, Me.ContentViewState.CurrentIndex, Me.ContentViewState.IndexColumnName)
            If Not row Is Nothing Then
                ' The grid's current row is moved only when the row is visible and not in a
                ' collapsed group. The row is still selected and brought into view in both cases.
                If (row.ParentGroup Is Nothing OrElse Not row.ParentGroup.Collapsed) AndAlso row.Visible Then
                    Me.ContentViewGrid.Grid.CurrentRow = row
                End If
                Me.ContentViewGrid.Grid.SelectedRows.Clear()
                Me.ContentViewGrid.Grid.SelectedRows.Add(row)
                row.BringIntoView()
            End If
        End If

    End Sub

    Private Sub ContentViewGrid_SelectedRowsChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' With no data bound, the view state's selection is left as it is and no event is raised.
        If Me.ContentViewGrid.Grid.DataSource Is Nothing Then Return

        Dim selectedRows As New ArrayList

        For Each row As Global.Xceed.Grid.DataRow In Me.ContentViewGrid.Grid.SelectedRows
            ' The table row is taken from the grid row's source object, so grouping and sorting in
            ' the grid do not matter. Rows with a negative index have no table row and are skipped.
            If row.Index < 0 Then
                Continue For
            End If
            Dim drv As DataRowView = TryCast(row.SourceObject, DataRowView)
            If drv Is Nothing Then
                Continue For
            End If
            selectedRows.Add(drv.Row)
        Next
        ' The whole list is replaced, so the view state always holds exactly the table rows of the
        ' current grid selection.
        Me.ContentViewState.SelectedRows = selectedRows

        Me.OnChangedSelectedRows()
    End Sub

    Private Sub ContentViewGrid_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.ContentViewGrid.Grid.DataSource Is Nothing Then Return

        ' Only data rows update the current record. Other row types, such as group rows, leave
        ' ContentViewState.CurrentRow unchanged.
        If TypeOf Me.ContentViewGrid.Grid.CurrentRow Is Global.Xceed.Grid.DataRow Then
            Dim currentGridRow As Global.Xceed.Grid.DataRow = CType(Me.ContentViewGrid.Grid.CurrentRow, Global.Xceed.Grid.DataRow)
            If currentGridRow Is Nothing Then
                Me.OnCurrentRowReset()
                Return
            End If

            ' A negative index marks a grid row with no table row, so the state keeps its previous
            ' record.
            If currentGridRow.Index >= 0 Then
                Dim drv As DataRowView = TryCast(currentGridRow.SourceObject, DataRowView)
                If drv IsNot Nothing Then
                    Me.ContentViewState.CurrentRow = drv.Row
                End If
            End If

        ElseIf Me.ContentViewGrid.Grid.CurrentRow Is Nothing Then
            Me.OnCurrentRowReset()
        End If
    End Sub

    Private Sub OnCurrentRowReset()
        Me.ContentViewState.CurrentRow = CType(Nothing, System.Data.DataRow)
        Me.ContentViewGrid.Grid.SelectedRows.Clear()
        Me.OnChangedSelectedRows()
    End Sub

    Private Sub OnChangedSelectedRows()
        RaiseEvent ChangedSelectedRows()
    End Sub

    Public Sub SelectNextRow()
        ' Moves to the next data row by index and wraps from the last row to the first, then makes
        ' it the only selected row. For example, with 5 data rows and the current index 4, row 0
        ' becomes current. With no current row, nothing changes.
        Dim currentRow As Global.Xceed.Grid.DataRow = CType(Me.ContentViewGrid.Grid.CurrentRow, Global.Xceed.Grid.DataRow)
        If currentRow Is Nothing Then
            Return
        End If


        If currentRow.Index = (Me.ContentViewGrid.Grid.DataRows.Count - 1) Then
            Me.ContentViewGrid.Grid.CurrentRow = Me.ContentViewGrid.Grid.DataRows.Item(0)
        Else
            Me.ContentViewGrid.Grid.CurrentRow = Me.ContentViewGrid.Grid.DataRows.Item(currentRow.Index + 1)
        End If
        Me.ContentViewGrid.Grid.SelectedRows.Clear()
        Me.ContentViewGrid.Grid.SelectedRows.Add(Me.ContentViewGrid.Grid.CurrentRow)
    End Sub

    Public Sub SelectPreviousRow()
        ' The reverse of SelectNextRow: from index 0, it wraps to row Count − 1 (row 4 when there
        ' are 5 rows).
        Dim currentRow As Global.Xceed.Grid.DataRow = CType(Me.ContentViewGrid.Grid.CurrentRow, Global.Xceed.Grid.DataRow)
        If currentRow Is Nothing Then
            Return
        End If


        If currentRow.Index = 0 Then
            Me.ContentViewGrid.Grid.CurrentRow = Me.ContentViewGrid.Grid.DataRows.Item(Me.ContentViewGrid.Grid.DataRows.Count - 1)
        Else
            Me.ContentViewGrid.Grid.CurrentRow = Me.ContentViewGrid.Grid.DataRows.Item(currentRow.Index - 1)
        End If
        Me.ContentViewGrid.Grid.SelectedRows.Clear()
        Me.ContentViewGrid.Grid.SelectedRows.Add(Me.ContentViewGrid.Grid.CurrentRow)
    End Sub

    ''' <summary>
    ''' Selects every data row in DataRows, replacing the previous selection.
    ''' </summary>
    Public Sub SelectAllRows()
        Me.ContentViewGrid.Grid.SelectedRows.Clear()

        For Each row As Global.Xceed.Grid.DataRow In Me.ContentViewGrid.Grid.DataRows
            Me.ContentViewGrid.Grid.SelectedRows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds ContentViewState.CurrentFilter from the section's saved filter settings. Any
    ''' exception shows an error box and leaves no filter. Without saved settings or predefined
    ''' filters, the method returns and the state is left as it was.
    ''' </summary>
    Private Sub GetFilterSettings(ByVal sectionSettings As SectionSettings)
        Try
            Dim filterSettings As FilterSettings = sectionSettings.Filter
            If filterSettings Is Nothing Then Exit Sub

            If Me.ContentViewState.PredefinedFilters Is Nothing Then
                Exit Sub
            End If

            ' Stored filters are initialised before the list is built, so PredefinedFilters and
            ' the user's database filters can be searched together.
            Me.ContentViewState.InitializeStoredFilters()

            ' Формируем список всех фильтров, т.е по ТЗ и сохраненных пользователем

            Dim master As New ArrayList(Me.ContentViewState.PredefinedFilters)
            Dim userFilters = UserFilter.Instance.GetNamedCustomDBFilters(Me.ContentViewState.AMAFilterType.ToString())
            If userFilters IsNot Nothing Then
                master.AddRange(userFilters)
            End If
            ' The saved name may hold two filter names separated by ";". For "A;B", A is looked up
            ' among predefined and user filters, and B only among SecondPredefinedFilters.
            Dim nameFilters As String() = filterSettings.Name.Split(";"c)
            ' Получаем настройки фильтров
            Dim namedCFilter As NamedCustomDBFilter = FilterLookup.FindFilterByName(nameFilters(0), master)
            Dim namedCFilter2 As NamedCustomDBFilter = Nothing
            If nameFilters.Length > 1 Then
                namedCFilter2 = FilterLookup.FindFilterByName(nameFilters(1), New ArrayList(Me.ContentViewState.SecondPredefinedFilters))
            End If

            If namedCFilter Is Nothing Then
                ' Filters whose names contain these phrases are cleared without a warning, and
                ' their saved settings are kept. Any other missing name triggers a warning, logs
                ' the filters found in the database, deletes the saved entry and clears
                ' CurrentFilter.
                If filterSettings.Name.Contains("Четвертая очередь. ") OrElse
                        filterSettings.Name.Contains("Третья очередь. ") OrElse
                        filterSettings.Name.Contains("Собрания кредиторов") OrElse
                        filterSettings.Name.Contains("Собрания участников строительства") Then

                    Me.ContentViewState.CurrentFilter = Nothing
                    Return
                End If
                _log.Error("Среди пользовательских фильтров в базе не нашелся указанный в xml фильтр с именем '" + filterSettings.Name + "'")

                Alert.Warning(Nothing, "При восстановлении состояния пользовательских фильтров произошла ошибка." + vbNewLine +
                "Будут установлены настройки фильтров по умолчанию.")
                Dim listf = UserFilter.Instance.GetNamedCustomDBFilters(Me.ContentViewState.AMAFilterType.ToString())
                If listf IsNot Nothing Then
                    For Each namedc As NamedCustomDBFilter In listf
                        _log.Error("В базе найден пользовательский фильтр с именем " + namedc.Name)
                    Next
                End If
                _log.Error("Из файла xml удален пользовательский фильтр с именем '" + filterSettings.Name + "'")
                UserSettings.Instance.DeleteFilterSettings(filterSettings.Key)
                Me.ContentViewState.CurrentFilter = Nothing

            Else
                ' The pair is built from new NamedCustomDBFilter objects made from the filters
                ' found. The second filter is set only when a second name was present and found.
                Me.ContentViewState.CurrentFilter = New FilterPair()
                Me.ContentViewState.CurrentFilter.First = New NamedCustomDBFilter(namedCFilter)
                If namedCFilter2 IsNot Nothing Then
                    Me.ContentViewState.CurrentFilter.Second = New NamedCustomDBFilter(namedCFilter2)
                End If
            End If

            If Me.ContentViewState.CurrentFilter IsNot Nothing Then
                Dim fList1 = New List(Of GARTARO.Filters.Core.FieldFilter)

                ' Each field filter gets its saved parameters by id. A field filter whose
                ' parameters cannot be applied is removed from the filter. For example, a number
                ' filter saved with a value that Decimal.Parse rejects throws, and that field
                ' filter is dropped.
                For Each fieldFilter As GARTARO.Filters.Core.FieldFilter In DirectCast(Me.ContentViewState.CurrentFilter.First, GARTARO.Filters.Core.CustomDBFilter).FieldFilters
                    Try
                        Dim fpsCurrent = filterSettings.GetFilterParamSettings(fieldFilter.id)
                        Me.SetFieldFilter(fieldFilter, fpsCurrent)
                    Catch ex As System.Exception
                        fList1.Add(fieldFilter)
                    End Try
                Next
                ' Failed field filters are removed after the loop, not inside it, so the
                ' collection is not changed while it is being walked.
                For Each f11 As GARTARO.Filters.Core.FieldFilter In fList1
                    DirectCast(Me.ContentViewState.CurrentFilter.First, GARTARO.Filters.Core.CustomDBFilter).FieldFilters.Remove(f11)
                Next

                fList1.Clear()
                ' Значения, которые в фильтры не входят в соответствии с нормальным фильтром,
                ' а для реализации произвольной логики в фильтрах
                If Not Me.ContentViewState.CurrentFilter.Second Is Nothing Then
                    For Each fieldFilter1 As GARTARO.Filters.Core.FieldFilter In DirectCast(Me.ContentViewState.CurrentFilter.Second, GARTARO.Filters.Core.CustomDBFilter).FieldFilters
                        Try
                            Dim fpsCurrent1 = filterSettings.GetFilterParamSettings(fieldFilter1.id)
                            Me.SetFieldFilter(fieldFilter1, fpsCurrent1)
                        Catch
                            fList1.Add(fieldFilter1)
                        End Try
                    Next
                    For Each f2 As GARTARO.Filters.Core.FieldFilter In fList1
                        DirectCast(Me.ContentViewState.CurrentFilter.Second, GARTARO.Filters.Core.CustomDBFilter).FieldFilters.Remove(f2)
                    Next
                End If
            End If

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.ContentViewState.CurrentFilter = Nothing
        End Try
    End Sub

    ' Сохранение настроек фильтров в базе настроек
    Private Sub SetFilterSettings(ByVal sectionSettings As SectionSettings)
        Try
            If Not Me.ContentViewState.CurrentFilter Is Nothing Then
                Dim filterSettings As FilterSettings = UserSettings.Instance.GetSafeFilterSettings(Me.GridName, Me.ContentViewState.CurrentFilter.Name, WorkspaceState.CachedTitle)

                For Each fieldFilter As GARTARO.Filters.Core.FieldFilter In DirectCast(Me.ContentViewState.CurrentFilter.First, GARTARO.Filters.Core.CustomDBFilter).FieldFilters
                    Dim fpsCurrent = filterSettings.GetFilterParamSettings(fieldFilter.id)
                    If fpsCurrent Is Nothing Then
                        fpsCurrent = filterSettings.AddFilterParamSettings(fieldFilter.id)
                    End If
                    Me.SetFilterParameters(fpsCurrent, fieldFilter)
                Next

                If Not Me.ContentViewState.CurrentFilter.Second Is Nothing Then
                    For Each fieldFilter As GARTARO.Filters.Core.FieldFilter In DirectCast(Me.ContentViewState.CurrentFilter.Second, GARTARO.Filters.Core.CustomDBFilter).FieldFilters
                        Dim fpsCurrent = filterSettings.GetFilterParamSettings(fieldFilter.id)
                        If fpsCurrent Is Nothing Then
                            fpsCurrent = filterSettings.AddFilterParamSettings(fieldFilter.id)
                        End If
                        Me.SetFilterParameters(fpsCurrent, fieldFilter)
                    Next
                End If
                sectionSettings.Filter = filterSettings
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            sectionSettings.Filter = Nothing
        End Try
    End Sub

    Private Sub SetFilterParameters(ByVal fpsCurrent As FilterParamSettings,
                                    ByVal fieldFilter As GARTARO.Filters.Core.FieldFilter)

        ' Types are compared exactly, so a subclass of these filter types matches no branch and
        ' stores nothing.
        If fieldFilter.GetType().Equals(GetType(NumberFieldFilter)) Then
            fpsCurrent.CompareVariant = DirectCast(fieldFilter, GARTARO.Filters.Core.NumberFieldFilter).CompareNumberVariant
            fpsCurrent.ValueToCompare = DirectCast(fieldFilter, GARTARO.Filters.Core.NumberFieldFilter).ValueToCompareWith.ToString()
            fpsCurrent.Value2ToCompare = DirectCast(fieldFilter, GARTARO.Filters.Core.NumberFieldFilter).Value2ToCompareWith.ToString()
        End If
        If fieldFilter.GetType().Equals(GetType(StringFieldFilter)) Then
            fpsCurrent.CompareVariant = DirectCast(fieldFilter, GARTARO.Filters.Core.StringFieldFilter).CompareStringVariant
            fpsCurrent.ValueToCompare = DirectCast(fieldFilter, GARTARO.Filters.Core.StringFieldFilter).ValueToCompareWith
        End If
        If fieldFilter.GetType().Equals(GetType(DateTimeFieldFilter)) Then
            fpsCurrent.CompareVariant = DirectCast(fieldFilter, GARTARO.Filters.Core.DateTimeFieldFilter).CompareDateVariant

            ' When a date is marked as "current", today's date is stored in its place. Reloading
            ' through SetFieldFilter therefore gives a fixed date, and the "current" flag is not
            ' restored.
            fpsCurrent.ValueToCompare = CDate(IIf(DirectCast(fieldFilter, GARTARO.Filters.Core.DateTimeFieldFilter).Date1IsCurrent, Date.Now.Date, DirectCast(fieldFilter, GARTARO.Filters.Core.DateTimeFieldFilter).Date1)).ToString()

            fpsCurrent.Value2ToCompare = CDate(IIf(DirectCast(fieldFilter, GARTARO.Filters.Core.DateTimeFieldFilter).Date2IsCurrent, Date.Now.Date, DirectCast(fieldFilter, GARTARO.Filters.Core.DateTimeFieldFilter).Date2)).ToString()
        End If
        If fieldFilter.GetType().Equals(GetType(GARTARO.Filters.Core.BooleanFieldFilter)) Then
            fpsCurrent.ValueToCompare =
            CType(fieldFilter, BooleanFieldFilter).ValueToCompareWith.ToString() ' Строка	Значение для сравнения
        End If
        If fieldFilter.GetType().Equals(GetType(OBVEVO.Filters.Core.Filters.EnumFieldFilter)) Then
            fpsCurrent.ValueToCompare =
                        CType(CType(fieldFilter, OBVEVO.Filters.Core.Filters.EnumFieldFilter).ValueToCompareWith, String) ' Строка	Значение для сравнения
            fpsCurrent.CompareVariant =
                         CType(fieldFilter, OBVEVO.Filters.Core.Filters.EnumFieldFilter).CompareNumberVariant
        End If

    End Sub

    ''' <summary>
    ''' Marks the field filter as filled and parses the stored strings back into typed values. Parse
    ''' failures and missing parameter settings throw to GetFilterSettings, which drops that field
    ''' filter.
    ''' </summary>
    Private Sub SetFieldFilter(ByVal fieldFilter As GARTARO.Filters.Core.FieldFilter,
                               ByVal fpsCurrent As FilterParamSettings)

        If fieldFilter.GetType().Equals(GetType(NumberFieldFilter)) Then
            DirectCast(fieldFilter, NumberFieldFilter).IsFilled = True
            DirectCast(fieldFilter, NumberFieldFilter).CompareNumberVariant = CType(fpsCurrent.CompareVariant, CompareNumberVariants)
            DirectCast(fieldFilter, NumberFieldFilter).ValueToCompareWith = Decimal.Parse(fpsCurrent.ValueToCompare)
            DirectCast(fieldFilter, NumberFieldFilter).Value2ToCompareWith = Decimal.Parse(fpsCurrent.Value2ToCompare)
        End If
        If fieldFilter.GetType().Equals(GetType(StringFieldFilter)) Then
            DirectCast(fieldFilter, StringFieldFilter).IsFilled = True
            DirectCast(fieldFilter, StringFieldFilter).CompareStringVariant = CType(fpsCurrent.CompareVariant, CompareStringVariants)
            DirectCast(fieldFilter, StringFieldFilter).ValueToCompareWith = fpsCurrent.ValueToCompare
        End If
        If fieldFilter.GetType().Equals(GetType(DateTimeFieldFilter)) Then
            DirectCast(fieldFilter, DateTimeFieldFilter).IsFilled = True
            DirectCast(fieldFilter, DateTimeFieldFilter).CompareDateVariant = CType(fpsCurrent.CompareVariant, CompareDateVariants)
            DirectCast(fieldFilter, DateTimeFieldFilter).Date1 = Date.Parse(fpsCurrent.ValueToCompare)
            DirectCast(fieldFilter, DateTimeFieldFilter).Date2 = Date.Parse(fpsCurrent.Value2ToCompare)
        End If
        If fieldFilter.GetType().Equals(GetType(BooleanFieldFilter)) Then
            DirectCast(fieldFilter, BooleanFieldFilter).IsFilled = True
            DirectCast(fieldFilter, GARTARO.Filters.Core.BooleanFieldFilter).ValueToCompareWith =
                Boolean.Parse(fpsCurrent.ValueToCompare)
        End If
        If fieldFilter.GetType().Equals(GetType(OBVEVO.Filters.Core.Filters.EnumFieldFilter)) Then
            DirectCast(fieldFilter, OBVEVO.Filters.Core.Filters.EnumFieldFilter).IsFilled = True
            DirectCast(fieldFilter, OBVEVO.Filters.Core.Filters.EnumFieldFilter).ValueToCompareWith =
                CInt(fpsCurrent.ValueToCompare)
            DirectCast(fieldFilter, OBVEVO.Filters.Core.Filters.EnumFieldFilter).CompareNumberVariant =
                CType(fpsCurrent.CompareVariant, CompareNumberVariants)
        End If

    End Sub

    ''' <summary>
    ''' Saves layout and filters whenever the control loses focus, so changes are kept when the user
    ''' moves to another section.
    ''' </summary>
    Private Sub ExtGridControl_Leave(ByVal sender As System.Object, ByVal e As EventArgs) Handles Me.Leave
        Me.SaveSettings()
    End Sub

    Public Overrides Sub ShowProcedureAlert(showInfoText As Boolean)
        MyBase.ShowProcedureAlert(showInfoText)
    End Sub

    Protected _groupCollapseImage As Image
    ''' <summary>
    ''' Holds the first-visible-row position recorded in LoadInterface, which LoadCurrents uses
    ''' after the reload.
    ''' </summary>
    Private gohl As GridObjectHelper
    ''' <summary>
    ''' Created by LoadSearchGrid only when quick search is enabled. Until then it is Nothing, and
    ''' RefreshView and LoadGrid check for that.
    ''' </summary>
    Friend WithEvents m_SearchGrid As SearchGrid

    Private Shared _log As ILog = LogManager.GetLogger(GetType(ExtGridControl))
    ''' <summary>
    ''' Receives the start and end messages written around loading, so their timing can be compared.
    ''' </summary>
    Private Shared _optimizationLog As log4net.ILog = OBVEVO.Common.OptimizationLog.Log
End Class
End Namespace
