' Runs a lightweight lookup form: it turns command strings into search, refresh, create, delete
' and select actions, and loads search results that arrive from background threads into the grid.
' The constructor builds a data searcher and wraps it in an asynchronous dispatcher. It then
' attaches a request dispatcher whose OnFindPortion callback is ПолученаПорция, and search text is
' handed to that dispatcher through Conditions. A result comes back either as a full table, which
' rebuilds the grid through _EnterToGrid, or as a batch of row pairs appended to the shared
' state's Source and ArrRows. Column values captured before a create dialog let the rebuilt grid
' select the newly added row.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.SharpUtils.AsyncSearch
Imports OBVEVO.UIBase.Lookup.Searcher

Namespace Lookup.LightLookup
Public Class LightLookupController
    Inherits AMABaseController
    ''' <summary>
    ''' Used only to record the disposal and threading exceptions that ПолученаПорция swallows.
    ''' </summary>
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger("LightLookupController")
    ''' <summary>
    ''' One concatenated string per grid row, captured before a create dialog. When it is not
    ''' Nothing, the next full grid load tries to select the new row; it is cleared after that
    ''' attempt or when the dialog is cancelled.
    ''' </summary>
    Private _prevSelectValue As List(Of String)
    Private _dataLoader As LookupDataBaseSearcher
    Private _requestDispatcher As IRevisionedRequestDispatcher
    ''' <summary>
    ''' Runs SearchThread over _dataLoader; ПрекратитьПоиск disposes it and leaves it Nothing.
    ''' </summary>
    Private _загрузчик As AsynchronousDispatcher
    Private ReadOnly Property Lookup As FormLightLookup
        Get
            Return View
        End Get
    End Property
    Private ReadOnly Property MyState As LightLookupState
        Get
            Return View.State
        End Get
    End Property

#Region "Команды"

    Public Class Commands
        Public Const SearchText As String = "SearchText"
        Public Const Refresh As String = "Refresh"
        Public Const Create = "Create" 'child
        Public Const Delete = "Delete" 'child 
        Public Const StopSearch As String = "StopSearch"
    End Class

    ''' <summary>
    ''' Ignores disabled commands, shows a wait cursor, reports any exception in an error box and
    ''' restores the cursor in Finally. Обновить calls back into DoCommand, so the inner call's
    ''' Finally resets the cursor before the outer call ends.
    ''' </summary>
    Public Overrides Sub DoCommand(command As String)

        If Not EnabledCommand(command) Then Exit Sub
        Me.Lookup.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case Commands.SearchText
                    УстановитьТекстПоиска(IIf(Me.Lookup.Search.IsWatermark, String.Empty, Me.Lookup.Search.VirtualTextBox.Text))
                Case Commands.Refresh
                    Обновить()
                Case Commands.StopSearch
                    ПрекратитьПоиск()
                Case "BInsert", Commands.Create
                    НовыйЭлемент()
                Case Commands.Delete
                    ЭлементУдалить()
                Case "ResizeCtrl"
                    ИзменитьРазмерКолонок()
                Case "DClick", "BEnter"
                    ЭлементВыбран()
                ' These commands are matched but do nothing, so they are consumed here and never
                ' reach the base controller.
                Case "RClick", "BDelete"
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch exp As Exception
            Alert.ShowErrorBox(exp, Nothing)
        Finally
            Me.Lookup.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "Фильтры"
    ''' <summary>
    ''' Clears Source and ArrRows together, which keeps their indices aligned, so incoming batches
    ''' don't append to stale results. The clearing is skipped while no table has been loaded.
    ''' </summary>
    Private Sub УстановитьТекстПоиска(thetext As String)
        If Not IsNothing(MyState.Source) Then
            Me.MyState.Source.Clear()
            MyState.ArrRows.Clear()
        End If
        _requestDispatcher.Conditions = thetext
    End Sub

    ''' <summary>
    ''' ЗагрузитьДанные first sets Source to Nothing, so the search-text step that follows skips
    ''' clearing and only resubmits the current text.
    ''' </summary>
    Private Sub Обновить()
        ЗагрузитьДанные()
        DoCommand(Commands.SearchText)
    End Sub

#End Region

#Region "Поиск"

    ''' <summary>
    ''' Setting Source to Nothing makes ПолученаПорция ignore incremental batches until the next
    ''' full table arrives. Test runs skip the loading indicator.
    ''' </summary>
    Private Sub ЗагрузитьДанные()
        If Not MyState.Settings.IsUnderTesting Then
            Lookup.ContentViewGrid.StartLoading()
            Lookup.ContentViewGrid.Cursor = Cursors.WaitCursor
        End If
        MyState.Source = Nothing
        _dataLoader.LoadDataSearch(MyState.FilterCurrent)
    End Sub

    ''' <summary>
    ''' Detaches the callback before disposing, so no further batches reach the form.
    ''' </summary>
    Private Sub ПрекратитьПоиск()
        _requestDispatcher.OnFindPortion = Nothing
        _загрузчик.Dispose()
        _загрузчик = Nothing
    End Sub

#End Region

#Region "Элемент"
    ''' <summary>
    ''' A Nothing dialog means the current filter cannot create objects. The snapshot is taken
    ''' before the dialog, so the new row can later be found by difference. On OK, Обновить reloads
    ''' the data, and the resulting full table triggers the reselection.
    ''' </summary>
    Private Sub НовыйЭлемент()
        Dim form = MyState.FilterCurrent.CreateDialogNewObject
        If form Is Nothing Then Exit Sub
        _prevSelectValue = _ПолучитьЗначенияКолонокИзГрида()
        Dim result As DialogResult = form.ShowDialog(Lookup)
        form.Dispose()
        If result <> DialogResult.OK Then
            _prevSelectValue = Nothing
            Exit Sub
        End If
        Обновить()
    End Sub
    ''' <summary>
    ''' Refreshes after the delete call whatever that call did.
    ''' </summary>
    Private Sub ЭлементУдалить()
        MyState.FilterCurrent.DeleteObject(Lookup, MyState.SelectItem)
        Обновить()
    End Sub
    Private Sub ИзменитьРазмерКолонок()
        BaseXceedListControl.SetXceedColumnWidth(Lookup.ContentViewGrid.Grid, 11)
    End Sub

    ''' <summary>
    ''' Clearing PackageRows makes SelectRows(True) fall back to the grid's selected rows. The form
    ''' then closes with OK.
    ''' </summary>
    Private Sub ЭлементВыбран()
        MyState.PackageRows.Clear()
        Lookup.DialogResult = DialogResult.OK
        Lookup.Close()
    End Sub

#End Region

#Region "Работа с гридом"
    ''' <summary>
    ''' Rebuilds the grid while it is hidden. The columns are the analytics columns followed by the
    ''' current filter's columns, and Source is the data. Resizing and the loading indicator are
    ''' skipped under testing.
    ''' </summary>
    Private Sub _EnterToGrid()
        Me.Lookup.ContentViewGrid.Visible = False
        MyState.GridInf =
            New GridSettings("Lookup list", String.Empty, String.Empty, True)
        Dim listColumns As List(Of ColumnInfo) = LookupFilter.ColumnsAnalytics.ToList
        If Not IsNothing(MyState.FilterCurrent) Then
            listColumns.AddRange(MyState.FilterCurrent.Columns.ToList)
        End If
        GridHelper.FillGridSettings(MyState.GridInf, listColumns)
        Lookup.ContentViewGrid.DataLoad(MyState.GridInf, Me, MyState.Source, False)
        If Not MyState.Settings.IsUnderTesting Then
            Lookup.ContentViewGrid.Cursor = Cursors.Arrow
            Lookup.ContentViewGrid.EndLoading()
            DoCommand("ResizeCtrl")
        End If
        If _prevSelectValue IsNot Nothing Then
            _SetCurrentRowByStrValues()
        End If
        Me.Lookup.ContentViewGrid.Visible = True
    End Sub

    ''' <summary>
    ''' For example, if the snapshot was {"A1","B2"} and the reloaded grid gives {"A1","B2","C3"},
    ''' Except yields "C3", and the row whose filter columns concatenate to "C3" becomes current and
    ''' takes focus. The snapshot is cleared whether or not a row is found.
    ''' </summary>
    Private Sub _SetCurrentRowByStrValues()
        Dim prevSelectedValue As List(Of String) = _ПолучитьЗначенияКолонокИзГрида()
        Dim mirror As String = prevSelectedValue.Except(_prevSelectValue).FirstOrDefault
        Dim newCurrentRow As Xceed.Grid.DataRow =
                Lookup.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(
                    Function(gridRow)
                        Dim str As New System.Text.StringBuilder
                        For i As Integer = 0 To MyState.FilterCurrent.Columns.Count - 1
                            Dim value = gridRow.Cells(MyState.FilterCurrent.Columns(i).FieldName).Value.ToString
                            str.Append(value)
                        Next
                        Return str.ToString = mirror
                    End Function)

        If newCurrentRow IsNot Nothing Then
            SetCurentRow(newCurrentRow)
            Lookup.ContentViewGrid.Focus()
        End If

        _prevSelectValue = Nothing
    End Sub

    Private Sub SetCurentRow(row As Xceed.Grid.DataRow)
        Lookup.ContentViewGrid.SetCurrentRow(row)
    End Sub

    ''' <summary>
    ''' Builds one string per grid row, in display order, from the current filter's columns only,
    ''' joined without a separator; analytics columns are not included.
    ''' </summary>
    Private Function _ПолучитьЗначенияКолонокИзГрида() As List(Of String)
        Return Lookup.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Select(
                    Function(r As Xceed.Grid.DataRow)
                        Dim str As New System.Text.StringBuilder
                        For i As Integer = 0 To MyState.FilterCurrent.Columns.Count - 1
                            str.Append(r.Cells(MyState.FilterCurrent.Columns(i).FieldName).Value.ToString)
                        Next
                        Return str.ToString
                    End Function).ToList()
    End Function

    ''' <summary>
    ''' Selects the first row and sets an OK result without closing the form.
    ''' </summary>
    Public Sub SelectFirst()
        Lookup.ContentViewGrid.SelectFirst()
        Lookup.DialogResult = DialogResult.OK
    End Sub

#End Region

    Sub New(view As IView)
        MyBase.New(view)
        _ИнициализироватьПоиск()
    End Sub


#Region "Асинхронный поиск"

    ''' <summary>
    ''' Pipeline: searcher, then SearchThread, then AsynchronousDispatcher, then SearchSpec, whose
    ''' RequestDispatcher is attached here.
    ''' </summary>
    Private Sub _ИнициализироватьПоиск()
        _dataLoader = New LookupDataBaseSearcher
        _загрузчик = New AsynchronousDispatcher(New SearchThread(_dataLoader))

        Заменить_request_dispatcher(
            New SearchSpec("параллельный", _загрузчик).RequestDispatcher)

    End Sub

    ''' <summary>
    ''' Detaches the callback from the previous dispatcher before replacing it, so an old dispatcher
    ''' cannot keep delivering into this controller.
    ''' </summary>
    Private Sub Заменить_request_dispatcher(requestDispatcher As IRevisionedRequestDispatcher)
        If _requestDispatcher IsNot Nothing Then _requestDispatcher.OnFindPortion = Nothing

        _requestDispatcher = requestDispatcher
        _requestDispatcher.OnFindPortion = AddressOf ПолученаПорция
    End Sub

    ' Обрабатывает каждую порцию найденных объектов
    ' Вызывается из фоновых потоков
    Private Sub ПолученаПорция(revision As Integer, portion As Object)

        Try
            ' Invoke needs a window handle, so the calling thread pumps messages until the form
            ' has one.
            While Not Lookup.IsHandleCreated
                Application.DoEvents()
            End While
            ' Invoke runs the update on the UI thread and blocks the background thread until it
            ' finishes.
            Lookup.Invoke(New MethodInvoker(
                Sub()
                    Dim isTable As Boolean = TypeOf portion Is KeyValuePair(Of DataTable, ArrayList)
                    ' Batches from an older revision are discarded, but a full table is accepted
                    ' whatever its revision.
                    If revision = _requestDispatcher.Revision OrElse isTable Then
                        Lookup.ContentViewGrid.Grid.SuspendLayout()
                        If isTable Then
                            Dim kvp As KeyValuePair(Of DataTable, ArrayList) =
                                    DirectCast(portion,
                                               KeyValuePair(Of DataTable, ArrayList))
                            ' Stores copies, so the state owns its own table and list rather than
                            ' the sender's.
                            MyState.Source = kvp.Key.Copy
                            MyState.ArrRows = DirectCast(kvp.Value.Clone, ArrayList)
                            _EnterToGrid()
                        Else
                            ' A batch that arrives before any full table is dropped; layout is
                            ' resumed before returning.
                            If IsNothing(MyState.Source) Then
                                Lookup.ContentViewGrid.Grid.ResumeLayout()
                                Return
                            End If

                            Dim col As ICollection(Of KeyValuePair(Of DataRow, DataRow)) =
                                    TryCast(portion, ICollection(Of KeyValuePair(Of DataRow, DataRow)))
                            If Not IsNothing(col) Then
                                For Each pair As KeyValuePair(Of DataRow, DataRow) In col
                                    ' Each pair's key supplies the displayed row, and its value
                                    ' goes to ArrRows at the same index. That shared index is what
                                    ' ReturnRowByIndex relies on.
                                    MyState.Source.Rows.Add(pair.Key.ItemArray)
                                    MyState.ArrRows.Add(pair.Value)
                                Next
                            End If
                        End If
                        Lookup.ContentViewGrid.Grid.ResumeLayout()

                    End If
                End Sub))
        Catch ex As ObjectDisposedException
            _log.Debug(ex)
        Catch ex As InvalidOperationException
            _log.Debug(ex)
        Catch ex As NullReferenceException
            _log.Debug(ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
