' Runs a lookup form: commands from the form arrive in DoCommand, and a search is fanned out to
' two search threads, one for the database and one for the analytics service, under a single
' asynchronous dispatcher. Portions of results come back through AddFounds, which marshals them
' onto the UI thread. The database portion replaces MyState.Source and rebuilds the grid, while
' analytics portions are appended after it and filtered by inn against rows already shown. Before
' creating an object, the grid rows are snapshotted into columnNames so that, after the refresh,
' SelectAddedItem can find and focus the new row. InitializeSearchThread must run, which the
' constructor does, before any search, and LookupAPI is only set once StartWorkLookupAPI has run.
Imports System.Text
Imports OBVEVO.Analytics.Serialization

Namespace Lookup.StandartLookup

    ''' <summary>
    ''' Controller behind FormLookup; it keeps all search and selection data in the view's
    ''' LookupState rather than in its own fields, except for the searchers and dispatchers.
    ''' </summary>
    Public Class LookupController
        Inherits AMABaseController

        ''' <summary>
        ''' Used as the settings name of the grid layout that DoEndSearch rebuilds after every
        ''' database portion.
        ''' </summary>
        Private Const NAME_LIST_VIEWS = "Lookup list"

#Region "Commands"
        ''' <summary>
        ''' Command names matched in DoCommand; the form also sends literal names such as "BInsert",
        ''' "DClick" and "ResizeCtrl", which are handled next to these.
        ''' </summary>
        Public Class Commands
            Public Const SearchText = "SearchText"
            Public Const Refresh = "Refresh"
            Public Const Create = "Create"
            Public Const CreateOfAnalytics = "CreateOfAnalytics"
            Public Const Delete = "Delete"
            Public Const StopSearch = "StopSearch"
            Public Const StartWorkLookupAPI = "StartWorkLookupAPI"
            Public Const StopWorkLookupAPI = "StopWorkLookupAPI"
        End Class
#End Region

        ''' <summary>
        ''' Nothing until the StartWorkLookupAPI command creates it; DoStartSearch passes the
        ''' current value to the analytics searcher on every search.
        ''' </summary>
        Public Property LookupAPI As LookupAnalyticsAPI
        Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger("LookupController")

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the controller is attached to a view of
        ''' another type.
        ''' </summary>
        Private ReadOnly Property Lookup As FormLookup
            Get
                Return DirectCast(Me.View, FormLookup)
            End Get
        End Property

        ReadOnly Property MyState As LookupState
            Get
                Return DirectCast(Me.View.State, LookupState)
            End Get
        End Property

        ''' <summary>
        ''' The flags are reset and the search pipeline is built here, so dispatcherSearch already
        ''' exists when the first DoSearchText assigns its Conditions.
        ''' </summary>
        Sub New(ByVal view As IView)
            MyBase.New(view)
            IsFoundInDb = False
            IsFoundInAnalytics = False
            InitializeSearchThread()
        End Sub

#Region "PRIVATE MEMBERS"
        ''' <summary>
        ''' Kept as fields so that DoStartSearch can load the current filter into each searcher
        ''' before each search.
        ''' </summary>
        Private lookupDbSearcher As Searcher.LookupDataBaseSearcher
        Private analyticsSearcher As Searcher.LookupAnalyticsSearcher

        ''' <summary>
        ''' Поисковый диспетчер.
        ''' </summary>
        Private dispatcherSearch As OBVEVO.SharpUtils.AsyncSearch.IRevisionedRequestDispatcher
        ''' <summary>
        ''' Owns both search threads; CancelSearch disposes it and sets it to Nothing.
        ''' </summary>
        Private asynDispatcherSearch As OBVEVO.SharpUtils.AsyncSearch.AsynchronousDispatcher
#End Region

#Region "SEARCH"
        ''' <summary>
        ''' Инициализации поискового диспетчера и обработчиков
        ''' </summary>
        Private Sub InitializeSearchThread()
            ' Each searcher is wrapped in its own SearchThread, and both threads are handed to one
            ' AsynchronousDispatcher, so a single request runs the database and analytics searches
            ' side by side.
            lookupDbSearcher = New Searcher.LookupDataBaseSearcher
            Dim lookupDbSt As New OBVEVO.SharpUtils.AsyncSearch.SearchThread(lookupDbSearcher)
            analyticsSearcher = New Searcher.LookupAnalyticsSearcher
            Dim lookuAnalyticsSt As New OBVEVO.SharpUtils.AsyncSearch.SearchThread(analyticsSearcher)
            asynDispatcherSearch = New OBVEVO.SharpUtils.AsyncSearch.AsynchronousDispatcher(New OBVEVO.SharpUtils.AsyncSearch.SearchThread() _
                                                                                         {lookupDbSt, lookuAnalyticsSt})
            ' The dispatcher exposed by the spec is the one whose Conditions and Revision the rest
            ' of the controller uses; OnEndSearchViewHandler wires AddFounds to it as the portion
            ' callback.
            OnEndSearchViewHandler(New Searcher.SearchSpec("параллельный", asynDispatcherSearch).RequestDispatcher)
            ' Each thread reports its own completion, so the database and analytics results update
            ' the no-result indicator and the found flags independently.
            AddHandler lookupDbSt.EndSearchEvent, AddressOf OnEndSearch_DB

            AddHandler lookuAnalyticsSt.EndSearchEvent, AddressOf OnEndSearch_Online

        End Sub
#End Region

#Region "Command"

        ''' <summary>
        ''' Ignored unless EnabledCommand allows it; any exception is shown in an error box instead
        ''' of propagating. Nested calls, such as RefreshSearch issuing SearchText, reset the cursor
        ''' in their own Finally before the outer command ends.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal command As String)
            If Me.EnabledCommand(command) Then
                Me.Lookup.Cursor = Cursors.WaitCursor
                Try
                    Select Case command
                        Case Commands.SearchText
                            ' While the box shows its watermark, the search is run with an empty
                            ' string instead of the placeholder text.
                            Dim searchText As String = CStr(IIf(Me.Lookup.Search.IsWatermark, String.Empty, Me.Lookup.Search.VirtualTextBox.Text))
                            Me.DoSearchText(searchText)
                        Case Commands.Refresh
                            Me.RefreshSearch()
                        Case Commands.StopSearch
                            Me.CancelSearch()
                        Case Commands.Create, "BInsert"
                            Me.DoCreate()
                        Case Commands.CreateOfAnalytics
                            Me.DoCreateOfAnalytics()
                        Case Commands.Delete
                            Me.DoDelete()
                        Case "ResizeCtrl"
                            Me.DoResizeHandler()
                        Case "DClick", "BEnter"
                            Me.DoDlick()
                        ' These two commands are consumed with no action, so they never reach the
                        ' base controller.
                        Case "RClick", "BDelete"
                        Case Commands.StartWorkLookupAPI
                            Me.StartWorkLookupAPI()
                        Case Commands.StopWorkLookupAPI
                            Me.StopWorkLookupAPI()
                        Case Else
                            MyBase.DoCommand(command)
                    End Select
                Catch ex As Exception
                    OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
                Finally
                    Me.Lookup.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        ''' <summary>
        ''' StopChangeStatus is set before the handlers are detached and the instance disposed, so
        ''' status events no longer reach the form once the API is stopped.
        ''' </summary>
        Private Sub StopWorkLookupAPI()
            If Me.LookupAPI IsNot Nothing Then
                Me.LookupAPI.StopChangeStatus = True
                RemoveHandler LookupAPI.ConnectEvent, AddressOf Me.DoConnectHandler
                RemoveHandler LookupAPI.DisconnectEvent, AddressOf Me.DoDisConnectHandler
                RemoveHandler LookupAPI.ProgressSearchEvent, AddressOf Me.DoSearchProgressHandler
                Me.LookupAPI.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Each call creates a fresh instance; the handlers are attached before Run so that events
        ''' raised while it starts reach the form.
        ''' </summary>
        Private Sub StartWorkLookupAPI()
            Me.LookupAPI = New LookupAnalyticsAPI()
            AddHandler LookupAPI.ConnectEvent, AddressOf Me.DoConnectHandler
            AddHandler LookupAPI.DisconnectEvent, AddressOf Me.DoDisConnectHandler
            AddHandler LookupAPI.ProgressSearchEvent, AddressOf Me.DoSearchProgressHandler
            Me.LookupAPI.Run()
        End Sub

        Private Sub DoResizeHandler()
            Me.Lookup.ContentViewGrid.DoResize()
        End Sub

        ''' <summary>
        ''' DoStartSearch clears Source and loads the filter into both searchers, and only then does
        ''' SearchText hand the text to the dispatcher; the reverse order would search with stale
        ''' filter data.
        ''' </summary>
        Private Sub RefreshSearch()
            Me.DoStartSearch()
            Me.DoCommand(Commands.SearchText)
        End Sub

        ''' <summary>
        ''' PackageRows is cleared first so that it holds only what this confirmation produces. A
        ''' selected row with a non-empty id column is created locally through CreateOfAnalytics,
        ''' and the form closes only if that produced a row; any other selection closes the form
        ''' with OK at once.
        ''' </summary>
        Private Sub DoDlick()
            MyState.PackageRows.Clear()

            ' The id column must exist at an index greater than zero and hold a non-empty value.
            If Not IsNothing(MyState.SelectItem) AndAlso _
            MyState.SelectItem.Table.Columns.IndexOf(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) > 0 AndAlso _
            Not String.IsNullOrEmpty(MyState.SelectItem(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id)) Then

                Me.DoCommand(Commands.CreateOfAnalytics)
                If Not IsNothing(MyState.SelectItemAnalytics) Then
                    Me.Lookup.DialogResult = DialogResult.OK
                    Me.Lookup.Close()
                End If
            Else
                Me.Lookup.DialogResult = DialogResult.OK
                Me.Lookup.Close()
            End If

        End Sub

        ''' <summary>
        ''' Snapshot of the grid rows, one string per row, taken before a creation; while it is not
        ''' Nothing, DoEndSearch calls SelectAddedItem, which clears it.
        ''' </summary>
        Private columnNames As List(Of String)
        ''' <summary>
        ''' Rows without an id column or with a null id go through the filter's own new-object
        ''' dialog; rows carrying an analytics id are created from their data instead.
        ''' </summary>
        Private Sub DoCreate()
            If IsNothing(MyState.SelectItem) OrElse _
            MyState.SelectItem.Table.Columns.IndexOf(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) < 0 OrElse _
            MyState.SelectItem.IsNull(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) Then

                Dim dlg As Form = MyState.FilterCurrent.CreateDialogNewObject
                If (dlg IsNot Nothing) Then
                    columnNames = GetCurrentColumnNames()
                    If dlg.ShowDialog(Me.Lookup) = DialogResult.OK Then
                        ' For this lookup type, a successful creation closes the form with OK, and
                        ' the refresh still runs afterwards.
                        If MyState.Settings.TypeOfLookup = TypeLookup.NewCounterparty Then
                            Me.Lookup.DialogResult = DialogResult.OK
                            Me.Lookup.Close()
                        End If
                        Me.RefreshSearch()
                    Else
                        ' On cancel the snapshot is dropped, so the next DoEndSearch does not try
                        ' to select a new row.
                        columnNames = Nothing
                    End If
                    dlg.Dispose()
                End If
            Else
                ' The refresh and the snapshot happen only when the creation returns a row.
                If MyState.FilterCurrent.CreateDialogNewObjectOfAnalytics(LookupController.PrepareInfoForCreateAnalytics(MyState.SelectItem), True, Not MyState.Settings.IsUnderTesting) IsNot Nothing Then
                    columnNames = GetCurrentColumnNames()
                    Me.RefreshSearch()
                End If
            End If
        End Sub

        ''' <summary>
        ''' With no multiple selection, one row is created from SelectItem. Otherwise each selected
        ''' row is either created, if it carries an analytics id, or passed through unchanged. For
        ''' example, with a database row and then an analytics row selected, PackageRows holds the
        ''' database row and the created row, and SelectItemAnalytics becomes the database row
        ''' because it comes first.
        ''' </summary>
        Private Sub DoCreateOfAnalytics()
            columnNames = GetCurrentColumnNames()

            If MyState.SelectRows(False).Count <= 0 Then
                ' The result may be Nothing and is added to PackageRows as is; DoDlick checks
                ' SelectItemAnalytics before closing.
                MyState.SelectItemAnalytics = MyState.FilterCurrent.CreateDialogNewObjectOfAnalytics(LookupController.PrepareInfoForCreateAnalytics(MyState.SelectItem), (MyState.TypeOfLookup = TypeLookup.NewCounterparty), Not MyState.Settings.IsUnderTesting)
                MyState.PackageRows.Add(MyState.SelectItemAnalytics)
            Else
                For Each selectRow As DataRow In MyState.SelectRows(False)
                    If selectRow.Table.Columns.IndexOf(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) > 0 AndAlso _
                       Not String.IsNullOrEmpty(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id)) Then
                        MyState.PackageRows.Add(MyState.FilterCurrent.CreateDialogNewObjectOfAnalytics(LookupController.PrepareInfoForCreateAnalytics(selectRow), (MyState.TypeOfLookup = TypeLookup.NewCounterparty), Not MyState.Settings.IsUnderTesting))
                    Else
                        MyState.PackageRows.Add(selectRow)
                    End If
                Next
                MyState.SelectItemAnalytics = DirectCast(MyState.PackageRows.Item(0), DataRow)
            End If
        End Sub


        ''' <summary>
        ''' Copies eleven analytics columns into a ContactLite. The row must contain every one of
        ''' them, because the DataRow string indexer throws ArgumentException for a missing column.
        ''' </summary>
        Public Shared Function PrepareInfoForCreateAnalytics(ByVal selectRow As System.Data.DataRow) As ContactLite
            Return New ContactLite With { _
                .id = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id), _
                .address = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address), _
                .addressf = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.addressf), _
                .date_reg = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg), _
                .fio = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio), _
                .inn = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn), _
                .ogrn = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn), _
                .okpo = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.okpo), _
                .region = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.region), _
                .stitle = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle), _
                .title = selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.title) _
            }
        End Function

        ''' <summary>
        ''' Only rows whose id is DBNull are deleted and followed by a refresh; analytics rows are
        ''' ignored without any message.
        ''' </summary>
        Private Sub DoDelete()
            If MyState.SelectItem.IsNull(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) Then
                MyState.FilterCurrent.DeleteObject(Lookup, MyState.SelectItem)
                Me.RefreshSearch()
            End If
        End Sub

        ''' <summary>
        ''' Setting Source to Nothing makes AddFounds drop analytics portions until the database
        ''' portion installs a new table, so no results from the previous search are mixed in.
        ''' </summary>
        Private Sub DoStartSearch()
            If Not MyState.Settings.IsUnderTesting Then
                Me.Lookup.ContentViewGrid.StartLoading()
                Me.Lookup.ContentViewGrid.Cursor = Cursors.WaitCursor
            End If

            MyState.Source = Nothing '#Таблица с результатами поиска

            lookupDbSearcher.LoadDataSearch(MyState.FilterCurrent)
            analyticsSearcher.LoadDataSearch(LookupAPI, MyState.FilterCurrent)
        End Sub

        ''' <summary>
        ''' The grid stays hidden while its settings and data are rebuilt, and it is shown again
        ''' only at the end.
        ''' </summary>
        Private Sub DoEndSearch()
            Me.Lookup.ContentViewGrid.Visible = False

            MyState.GridInf = New OBVEVO.Common.CS.USettings.GridSettings(NAME_LIST_VIEWS, String.Empty, String.Empty, True)

            ' Analytics columns come first and the current filter's columns are appended after
            ' them.
            Dim lstColumns As List(Of OBVEVO.Common.CS.UI.Grids.ColumnInfo) = LookupFilter.ColumnsAnalytics.ToList()

            If Not IsNothing(MyState.FilterCurrent) Then
                lstColumns.AddRange(MyState.FilterCurrent.Columns.ToList())
            End If

            OBVEVO.Common.CS.UI.Helpers.GridHelper.FillGridSettings(MyState.GridInf, lstColumns)
            Me.Lookup.ContentViewGrid.DataLoad(MyState.GridInf, Me, MyState.Source, False)

            If Not MyState.Settings.IsUnderTesting Then
                Me.Lookup.ContentViewGrid.Cursor = Cursors.Arrow
                Me.Lookup.ContentViewGrid.EndLoading()
                ' Resizing goes through DoCommand, so it is subject to EnabledCommand like any
                ' other command.
                Me.DoCommand("ResizeCtrl")
            End If

            If Not columnNames Is Nothing Then
                Me.SelectAddedItem()
            End If

            Me.Lookup.ContentViewGrid.Visible = True
        End Sub

        ''' <summary>
        ''' Detaching AddFounds first stops late portions from reaching the form; after disposal the
        ''' async dispatcher is Nothing, while dispatcherSearch is kept.
        ''' </summary>
        Private Sub CancelSearch()
            If Not Me.dispatcherSearch Is Nothing Then
                Me.dispatcherSearch.OnFindPortion = Nothing
            End If

            If Me.asynDispatcherSearch IsNot Nothing Then
                Me.asynDispatcherSearch.Dispose()
            End If
            Me.asynDispatcherSearch = Nothing
        End Sub

        ''' <summary>
        ''' Source and ArrRows are cleared together so that their indexes stay aligned. The
        ''' analytics flag is synced before the new Conditions are handed to the dispatcher.
        ''' </summary>
        Public Overloads Sub DoSearchText(ByVal searchText As String)
            If Not IsNothing(MyState.Source) Then
                MyState.Source.Clear()
                MyState.ArrRows.Clear()
            End If
            Me.analyticsSearcher.EnableSearch = MyState.SearchInAnalytics
            Me.dispatcherSearch.Conditions = searchText
        End Sub

        ''' <summary>
        ''' Sets DialogResult to OK but does not close the form itself.
        ''' </summary>
        Public Sub SelectFirst()
            Me.Lookup.ContentViewGrid.SelectFirst()
            Me.Lookup.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

#End Region

#Region "Settings filter"
        ''' <summary>
        ''' Устанавливает фильтр поиска.
        ''' </summary>
        Public Sub SetFilter(ByVal filter As LookupFilter)
            ' The filter must be stored first, because RefreshSearch passes MyState.FilterCurrent
            ' to both searchers.
            MyState.FilterCurrent = filter
            Me.EnableAnalyticsSearch(Me.Lookup.GetFirstStateAnalyticsSearch)
            Me.RefreshSearch()
        End Sub

        ''' <summary>
        ''' Задает режим поиска в системе аналитики
        ''' </summary>
        ''' <param name="enableSearch">аналитическая система включена в поиск</param>
        Public Sub EnableAnalyticsSearch(ByVal enableSearch As Boolean)
            MyState.SearchInAnalytics = enableSearch
            Me.analyticsSearcher.EnableSearch = MyState.SearchInAnalytics
        End Sub


#End Region

#Region "Grid preSelectItem"

        ''' <summary>
        ''' The set difference between the current rows and the snapshot gives the text of the new
        ''' row. For example, with filter columns A and B, a snapshot of {"x1"} and current rows
        ''' {"x1", "y2"} give "y2", and the grid row whose A and B values concatenate to "y2"
        ''' becomes current. If no new text appears, nothing is selected, and the snapshot is
        ''' cleared either way.
        ''' </summary>
        Private Sub SelectAddedItem()
            Dim currentColumns As List(Of String) = GetCurrentColumnNames()
            Dim addedColname As String = currentColumns.Except(columnNames).FirstOrDefault()

            Dim addedRow As Xceed.Grid.DataRow = Me.Lookup.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault( _
                Function(row As Xceed.Grid.DataRow) As Boolean
                    Dim sb As New StringBuilder()
                    For i As Integer = 0 To MyState.FilterCurrent.Columns.Count - 1
                        sb.Append(CType(row, Xceed.Grid.CellRow).Cells(MyState.FilterCurrent.Columns(i).FieldName).Value.ToString())
                    Next i
                    Return sb.ToString() = addedColname
                End Function)


            If addedRow IsNot Nothing Then
                SetCurrentRow(addedRow)
                Me.Lookup.ContentViewGrid.Focus()
            End If

            columnNames = Nothing
        End Sub

#End Region

#Region "Search events handlers"

        ''' <summary>
        ''' The old dispatcher's callback is removed before the new one is wired, so only one
        ''' dispatcher calls AddFounds.
        ''' </summary>
        Private Sub OnEndSearchViewHandler(ByVal res As OBVEVO.SharpUtils.AsyncSearch.IRevisionedRequestDispatcher)
            If Not dispatcherSearch Is Nothing Then
                dispatcherSearch.OnFindPortion = Nothing
            End If
            dispatcherSearch = res
            dispatcherSearch.OnFindPortion = AddressOf AddFounds
        End Sub

        ''' <summary>
        ''' Called with a revision number and a portion of results. It first pumps messages until
        ''' the form has a handle and returns if the form is closed, then runs the rest on the UI
        ''' thread through Invoke.
        ''' </summary>
        Private Sub AddFounds(ByVal revision As Integer, ByVal fnds As Object)
            Try
                While Not Me.Lookup.IsHandleCreated
                    Application.DoEvents()
                End While
                If Me.Lookup.IsClosed Then
                    Exit Sub
                End If

                Me.Lookup.Invoke(New MethodInvoker(Sub() 'Пришлось сделать так, потому что в интерфейсе объявлен только метод Invoke
                                                       Dim found As Object = fnds

                                                       ' Database portions are a KeyValuePair of a table
                                                       ' and its source rows, and they are accepted
                                                       ' whatever their revision; other portions are used
                                                       ' only if their revision matches the dispatcher's
                                                       ' current revision.
                                                       Dim isDb As Boolean = TypeOf found Is KeyValuePair(Of DataTable, ArrayList)
                                                       If (revision = CType(dispatcherSearch, OBVEVO.SharpUtils.AsyncSearch.IRevisionedRequest).Revision) OrElse isDb Then

                                                           Me.Lookup.ContentViewGrid.Grid.SuspendLayout()
                                                           If isDb Then
                                                               Dim dataRes As KeyValuePair(Of DataTable, ArrayList) = CType(found, KeyValuePair(Of DataTable, ArrayList))

                                                               ' The table and list are copied, so later changes
                                                               ' here do not touch the searcher's own objects.
                                                               MyState.Source = DirectCast(dataRes.Key.Copy(), DataTable)
                                                               MyState.ArrRows = CType(dataRes.Value.Clone(), ArrayList)
                                                               ' When real text is typed, the copy keeps only its
                                                               ' columns: its rows are cleared, so the grid starts
                                                               ' empty and is filled by the portions that follow.
                                                               If Not String.IsNullOrEmpty(Me.Lookup.Search.VirtualTextBox.Text) AndAlso Not Me.Lookup.Search.IsWatermark Then
                                                                   MyState.Source.Clear()
                                                                   MyState.ArrRows.Clear()
                                                               End If

                                                               Me.DoEndSearch()
                                                           Else
                                                               ' An analytics portion that arrives before any
                                                               ' database table exists is dropped.
                                                               If IsNothing(MyState.Source) Then
                                                                   Me.Lookup.ContentViewGrid.Grid.ResumeLayout()
                                                                   Return
                                                               Else
                                                                   ' Portions come as pairs of a display row and its
                                                                   ' source row, appended as they are, or as a plain
                                                                   ' row list filtered through IsValueDuplicate.
                                                                   Dim mapRows As ICollection(Of KeyValuePair(Of DataRow, DataRow)) = TryCast(found, ICollection(Of KeyValuePair(Of DataRow, DataRow)))

                                                                   If Not IsNothing(mapRows) Then

                                                                       For Each mapRow As KeyValuePair(Of DataRow, DataRow) In mapRows
                                                                           ' Each Source row at index i has its source row at
                                                                           ' ArrRows index i; IsValueDuplicate relies on this
                                                                           ' alignment.
                                                                           MyState.Source.Rows.Add(mapRow.Key.ItemArray)
                                                                           MyState.ArrRows.Add(mapRow.Value)
                                                                       Next
                                                                   Else
                                                                       Dim fndRows As IList(Of DataRow) = CType(found, IList(Of DataRow))

                                                                       For Each fndRow As DataRow In fndRows
                                                                           ' IsValueDuplicate returns True when no shown row
                                                                           ' has the same inn, so only rows with no match are
                                                                           ' appended.
                                                                           If Me.IsValueDuplicate(fndRow) Then
                                                                               MyState.Source.Rows.Add(fndRow.ItemArray)
                                                                               MyState.ArrRows.Add(fndRow)
                                                                           End If
                                                                       Next
                                                                   End If
                                                               End If
                                                           End If
                                                           Me.Lookup.ContentViewGrid.Grid.ResumeLayout()
                                                           Me.Lookup.ViewPreview()
                                                       End If
                                                   End Sub))

            Catch ex As ObjectDisposedException
                log.Debug(ex)
            Catch ex As InvalidOperationException
                log.Debug(ex)
            Catch ex As NullReferenceException
                log.Debug(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Set only when the database thread ends in the OnPortion state; nothing here resets it
        ''' after construction.
        ''' </summary>
        Public Property IsFoundInDb As Boolean
            Set(ByVal value As Boolean)
                _isFoundInDb = value
            End Set
            Get
                Return _isFoundInDb
            End Get
        End Property
        Private _isFoundInDb As Boolean

        Private Sub OnEndSearch_DB(ByVal sender As Object, ByVal e As EventArgs)
            Dim searchObject As OBVEVO.SharpUtils.AsyncSearch.SearchThread = DirectCast(sender, OBVEVO.SharpUtils.AsyncSearch.SearchThread)
            ' Only the thread of the current revision updates the no-result indicator, and this
            ' step is skipped under testing.
            If searchObject.Revision = CType(Me.dispatcherSearch, OBVEVO.SharpUtils.AsyncSearch.IRevisionedRequest).Revision Then
                If Not MyState.Settings.IsUnderTesting Then
                    DoSetGridDataSource()
                End If
            End If
            If searchObject.State = OBVEVO.SharpUtils.AsyncSearch.State.OnPortion Then
                IsFoundInDb = True
            End If
        End Sub

        ''' <summary>
        ''' Set only when the analytics thread ends in the OnPortion state; nothing here resets it
        ''' after construction.
        ''' </summary>
        Public Property IsFoundInAnalytics As Boolean
            Set(ByVal value As Boolean)
                _isFoundInAnalytics = value
            End Set
            Get
                Return _isFoundInAnalytics
            End Get
        End Property
        Private _isFoundInAnalytics As Boolean

        Private Sub OnEndSearch_Online(ByVal sender As Object, ByVal e As EventArgs)
            Dim searchObject As OBVEVO.SharpUtils.AsyncSearch.SearchThread = DirectCast(sender, OBVEVO.SharpUtils.AsyncSearch.SearchThread)
            If searchObject.Revision = CType(Me.dispatcherSearch, OBVEVO.SharpUtils.AsyncSearch.IRevisionedRequest).Revision Then
                If Not MyState.Settings.IsUnderTesting Then
                    DoSetGridDataSource()
                End If
            End If
            If searchObject.State = OBVEVO.SharpUtils.AsyncSearch.State.OnPortion Then
                IsFoundInAnalytics = True
            End If
        End Sub

        ''' <summary>
        ''' The no-result message appears only when text was entered or the lookup type is
        ''' NewCounterparty, and the grid has zero rows; in every other case it is hidden.
        ''' </summary>
        Private Sub DoSetGridDataSource()
            Try
                If Not String.IsNullOrEmpty(Me.Lookup.Search.VirtualTextBox.Text) OrElse MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                    If Me.Lookup.ContentViewGrid.Grid.DataRows.Count = 0 Then
                        Me.Lookup.ShowNullResultSearch()
                    Else
                        Me.Lookup.NotShowNullResultSearch()
                    End If
                Else
                    Me.Lookup.NotShowNullResultSearch()
                End If
            Catch ex As ObjectDisposedException
                log.Debug(ex)
            End Try
        End Sub

        Private Sub SetCurrentRow(ByVal row As Xceed.Grid.DataRow)
            Me.Lookup.ContentViewGrid.SetCurrentRow(row)
        End Sub


        ''' <summary>
        ''' Status events from LookupAPI are forwarded straight to the form's indicators.
        ''' </summary>
        Private Sub DoDisConnectHandler(ByVal sender As Object, ByVal e As EventArgs)
            Me.Lookup.ShowDisconnect()
        End Sub

        Private Sub DoConnectHandler(ByVal sender As Object, ByVal e As EventArgs)
            Me.Lookup.ShowConnect()
        End Sub

        Private Sub DoSearchProgressHandler(ByVal sender As Object, ByVal e As EventArgs)
            Me.Lookup.ShowSearching()
        End Sub

#End Region

#Region "Helper functions for creating new object"

        ''' <summary>
        ''' Gives one string per grid row, in grid order, for the creation snapshot and for
        ''' SelectAddedItem.
        ''' </summary>
        Private Function GetCurrentColumnNames() As List(Of String)
            Return (From row As Xceed.Grid.DataRow In Me.Lookup.ContentViewGrid.Grid.DataRows Select GetRowAsString(row)).ToList()
        End Function

        ''' <summary>
        ''' Concatenates the filter columns' values without a separator, so values "12","3" and
        ''' "1","23" both give "123".
        ''' </summary>
        Private Function GetRowAsString(ByVal row As Xceed.Grid.DataRow) As String
            Dim sb As New StringBuilder()
            For i As Integer = 0 To MyState.FilterCurrent.Columns.Count - 1
                sb.Append(CType(row, Xceed.Grid.CellRow).Cells(MyState.FilterCurrent.Columns(i).FieldName).Value.ToString())
            Next i
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Walks the shown rows by index, takes each row's source from ArrRows, and for four row
        ''' types compares its inn with the incoming row's non-empty inn. It returns False at the
        ''' first match and True otherwise, including when Source is empty.
        ''' </summary>
        Private Function IsValueDuplicate(ByVal row As DataRow) As Boolean
            Dim flag As Boolean = True
            For i As Integer = 0 To MyState.Source.Rows.Count - 1
                Dim comparisonRow As DataRow = CType(MyState.ArrRows.Item(i), DataRow)

                If TypeOf comparisonRow Is OBVEVO.Data.ContactDS.ContactRow AndAlso CType(comparisonRow, OBVEVO.Data.ContactDS.ContactRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso _
                    Not String.IsNullOrEmpty(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn)) Then
                    flag = False : Exit For
                End If

                If TypeOf comparisonRow Is OBVEVO.Data.DeptorDS.DeptorRow AndAlso CType(comparisonRow, OBVEVO.Data.DeptorDS.DeptorRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso _
                    Not String.IsNullOrEmpty(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn)) Then
                    flag = False : Exit For
                End If

                If TypeOf comparisonRow Is OBVEVO.Data.ManagerDS.ManagerRow AndAlso CType(comparisonRow, OBVEVO.Data.ManagerDS.ManagerRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso _
                    Not String.IsNullOrEmpty(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn)) Then
                    flag = False : Exit For
                End If

                If TypeOf comparisonRow Is OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow AndAlso CType(comparisonRow, OBVEVO.Data.DeptorsDebtDS.DeptorsDebtRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso _
                    Not String.IsNullOrEmpty(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn)) Then
                    flag = False : Exit For
                End If

            Next
            Return flag
        End Function

#End Region

    End Class
End Namespace
