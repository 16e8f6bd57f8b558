' Runs procedure searches over a fixed list on a BackgroundWorker and keeps only the newest
' requested query, so fast typing does not pile up stale searches. Enqueue replaces any waiting
' query and starts the worker if it is idle. The worker thread dequeues one query and filters with
' a prefix or substring matcher chosen from settings. The completion handler raises
' SearchCompleted and then restarts for any query queued in the meantime. The _isSearching flag is
' set when a run starts and cleared only when a run ends with nothing queued, is cancelled or
' fails.
Namespace OBVEVO.UI
Public Class ProcedureSearchQueue
    Implements IDisposable

    ''' <summary>
    ''' Holds at most one pending query, because Enqueue clears it before adding. It is locked
    ''' because the worker thread dequeues from it.
    ''' </summary>
    Private ReadOnly _queue As New Queue(Of String)
    Private ReadOnly _searchBgw As System.ComponentModel.BackgroundWorker
    Private ReadOnly _allProcedures As IList(Of ProcedureItem)
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureSearchQueue))
    ''' <summary>
    ''' Raised from the completion handler only for runs that finish without error or cancellation,
    ''' and the list passed is never Nothing.
    ''' </summary>
    Public Event SearchCompleted As Action(Of IList(Of ProcedureItem))

    Private _isSearching As Boolean = False
    Public ReadOnly Property IsSearching As Boolean
        Get
            Return _isSearching
        End Get
    End Property

    Public Sub New(ByVal procedures As IList(Of ProcedureItem))
        _allProcedures = procedures
        _searchBgw = New System.ComponentModel.BackgroundWorker
        _searchBgw.WorkerSupportsCancellation = True

        AddHandler _searchBgw.DoWork, AddressOf SearchProcedures_Work
        AddHandler _searchBgw.RunWorkerCompleted, AddressOf SearchProcedures_Completed
    End Sub

    Public Sub Enqueue(ByVal query As String)
        SyncLock _queue
            ' Dropping the waiting query lets a later call replace one that has not started yet.
            ' Example: Enqueue("77") starts a run, and Enqueue("7701") during that run leaves only
            ' "7701" queued, so subscribers get results for "77" and then for "7701".
            _queue.Clear()
            _queue.Enqueue(query)
        End SyncLock

        ' While a run is active no new run starts here; the completion handler picks up the queued
        ' query instead.
        If Not _isSearching Then
            _isSearching = True
            _searchBgw.RunWorkerAsync()
        End If
    End Sub

    Private Function Dequeue() As String
        SyncLock _queue
            If _queue.Count > 0 Then
                Return _queue.Dequeue()
            Else
                ' An empty queue yields an empty query, which the worker treats as a request for
                ' every procedure.
                Return String.Empty
            End If
        End SyncLock
    End Function

    Private Function GetQueueCount() As Integer
        SyncLock _queue
            Return _queue.Count
        End SyncLock
    End Function

    ''' <summary>
    ''' Only requests cancellation. The worker checks for it between items, so a run with an empty
    ''' query still completes normally.
    ''' </summary>
    Public Sub Cancel()
        If _searchBgw.IsBusy Then
            _searchBgw.CancelAsync()
        End If
    End Sub

    Private Sub SearchProcedures_Work(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim query As String = Dequeue()

        Dim _foundProcedures As List(Of ProcedureItem)
        ' An empty query returns the whole list unfiltered.
        If String.IsNullOrEmpty(query) Then
            _foundProcedures = _allProcedures
        Else
            _foundProcedures = New List(Of ProcedureItem)
            Dim eSearchProcedures As Func(Of String, ProcedureItem, Boolean) = Nothing
            ' The setting is read on each run, so changing it affects the next search.
            If Common.Settings.Instance.ASearchProceduresFromStrBegin Then
                eSearchProcedures = AddressOf StartsWith
            Else
                eSearchProcedures = AddressOf ContainsQuery
            End If

            For Each item As ProcedureItem In _allProcedures
                ' Checked before each item. On cancel the partial matches are discarded and the
                ' full list becomes the result, but the completion handler raises no event for
                ' cancelled runs.
                If _searchBgw.CancellationPending Then
                    _foundProcedures = _allProcedures
                    e.Cancel = True
                    Exit For
                End If

                If eSearchProcedures.Invoke(query, item) Then
                    _foundProcedures.Add(item)
                End If
            Next
        End If

        e.Result = _foundProcedures
    End Sub

    ''' <summary>
    ''' Inn, Ogrn, Snils and FormattedSnils are matched case-sensitively under the current culture,
    ''' while VerdictId and Title use ordinal case-insensitive matching. All six properties must be
    ''' non-null, and the first field that matches returns True.
    ''' </summary>
    Private Function ContainsQuery(ByVal query As String, ByVal item As ProcedureItem) As Boolean
        If item.Inn.IndexOf(query) <> -1 Then Return True
        If item.Ogrn.IndexOf(query) <> -1 Then Return True
        If item.Snils.IndexOf(query) <> -1 Then Return True
        If item.FormattedSnils.IndexOf(query) <> -1 Then Return True
        If item.VerdictId.IndexOf(query, StringComparison.OrdinalIgnoreCase) <> -1 Then Return True
        If item.Title.IndexOf(query, StringComparison.OrdinalIgnoreCase) <> -1 Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Uses the same fields and comparison rules as ContainsQuery, but a field matches only when it
    ''' begins with the query.
    ''' </summary>
    Private Function StartsWith(ByVal query As String, ByVal item As ProcedureItem) As Boolean
        If item.Inn.StartsWith(query) Then Return True
        If item.Ogrn.StartsWith(query) Then Return True
        If item.Snils.StartsWith(query) Then Return True
        If item.FormattedSnils.StartsWith(query) Then Return True
        If item.VerdictId.StartsWith(query, StringComparison.OrdinalIgnoreCase) Then Return True
        If item.Title.StartsWith(query, StringComparison.OrdinalIgnoreCase) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' BackgroundWorker raises this on the context that called RunWorkerAsync, so subscribers
    ''' started from a UI thread can update controls directly.
    ''' </summary>
    Private Sub SearchProcedures_Completed(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error Is Nothing Then
            If Not e.Cancelled Then
                Dim result As List(Of ProcedureItem) = Nothing
                If Not e.Result Is Nothing Then result = TryCast(e.Result, List(Of ProcedureItem))
                ' Guarantees subscribers a list even when the result was missing or of another
                ' type.
                If result Is Nothing Then result = New List(Of ProcedureItem)
                RaiseEvent SearchCompleted(result)
                ' A query queued during this run starts a new run at once, and _isSearching stays
                ' True.
                If GetQueueCount() > 0 Then
                    _searchBgw.RunWorkerAsync()
                Else
                    _isSearching = False
                End If
            Else
                ' A cancelled run raises no event, and any queued query waits until the next
                ' Enqueue replaces it.
                _isSearching = False
            End If
        Else
            ' Errors are logged and end searching without notifying subscribers.
            _log.Error("Произошла ошибка во время поиска процедур", e.Error)
            _isSearching = False
        End If
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' Для определения избыточных вызовов

    ' Этот код добавлен Visual Basic для реализации шаблона высвобождаемого объекта. Он позволяет гарантировать правильную очистку кода в случае указания переменной Dim ... As New.
    Protected Overridable Sub DisposeResources(ByVal disposing As Boolean)
        ' The guard makes repeated Dispose calls harmless. Handlers are detached before the worker
        ' is disposed.
        If Not Me.disposedValue Then
            RemoveHandler _searchBgw.DoWork, AddressOf SearchProcedures_Work
            RemoveHandler _searchBgw.RunWorkerCompleted, AddressOf SearchProcedures_Completed
            _searchBgw.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' Этот код добавлен Visual Basic для правильной реализации высвобождаемого шаблона.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Не изменяйте этот код. Поместите код очистки выше, в методе DisposeResources(ByVal disposing As Boolean).
        DisposeResources(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
End Namespace
