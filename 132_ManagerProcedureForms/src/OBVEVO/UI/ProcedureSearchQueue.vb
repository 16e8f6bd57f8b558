' Runs procedure searches over a fixed in-memory list on a BackgroundWorker and keeps only the
' newest query. Enqueue, called from the UI, replaces any waiting query and starts the worker if
' it is idle. The worker filters the list by prefix or by substring, depending on a setting. On
' completion the result is raised through SearchCompleted, and the worker starts again if a query
' arrived in the meantime.
Imports System.ComponentModel

Namespace OBVEVO.UI
''' <summary>
''' Очередь запросов на поиск процедур
''' </summary>
Public Class ProcedureSearchQueue
    Implements IDisposable

    ''' <summary>
    ''' Holds at most one pending query, since Enqueue clears it first. Access is locked because the
    ''' worker thread dequeues from it.
    ''' </summary>
    Private ReadOnly _queue As New Queue(Of String)
    Private ReadOnly _searchBgw As BackgroundWorker
    Private ReadOnly _allProcedures As IList(Of ProcedureItem)

    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureSearchQueue))

    Public Event SearchCompleted As Action(Of IList(Of ProcedureItem))

    ''' <summary>
    ''' Set when a search starts and cleared only in SearchProcedures_Completed. This lets Enqueue
    ''' avoid starting a worker that is already busy.
    ''' </summary>
    Private _isSearching As Boolean = False
    Public ReadOnly Property IsSearching As Boolean
        Get
            Return _isSearching
        End Get
    End Property

    Sub New(_allProcedures As IList(Of ProcedureItem))
        Me._allProcedures = _allProcedures
        _searchBgw = New BackgroundWorker()
        _searchBgw.WorkerSupportsCancellation = True
        AddHandler _searchBgw.DoWork, AddressOf SearchProcedures_Work
        AddHandler _searchBgw.RunWorkerCompleted, AddressOf SearchProcedures_Completed
    End Sub

    ''' <summary>
    ''' Добавление элемента в очередь и запуск фонового потока если он не был запущен [UI]
    ''' </summary>
    ''' <param name="query"></param>
    ''' <remarks></remarks>
    Public Sub Enqueue(query As String)
        ' Example: typing "77" and then "770" while the first search runs leaves only "770"
        ' queued, and the completion handler then restarts the worker for it.
        SyncLock _queue
            _queue.Clear()
            _queue.Enqueue(query)
        End SyncLock
        If Not _isSearching Then
            _isSearching = True
            _searchBgw.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Получение первого элемента из очереди (первая строка в очереди, а не обрабатываемая) [WORKER]
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Dequeue() As String
        SyncLock _queue
            If _queue.Count > 0 Then
                Return _queue.Dequeue()
            Else
                ' The worker treats this like an empty query and returns the full procedure list.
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
    ''' Остановка процесса поиска процедур если таков имеется. Используется при переключении фильтрации.
    ''' </summary>
    Public Sub Cancel()
        ' CancelAsync only sets CancellationPending, which the worker checks between items. The
        ' completion handler then raises no event and does not restart.
        If _searchBgw.IsBusy Then
            _searchBgw.CancelAsync()
        End If
    End Sub

    Private Sub SearchProcedures_Work(sender As Object, e As DoWorkEventArgs)
        Dim query = Dequeue()
        Dim result As List(Of ProcedureItem)
        If String.IsNullOrEmpty(query) Then
            ' With no query there is no filtering, so the full list is returned as it is.
            result = _allProcedures
        Else
            result = New List(Of ProcedureItem)
            Dim searchPredicate As Func(Of String, ProcedureItem, Boolean) = Nothing
            If Common.Settings.Instance.ASearchProceduresFromStrBegin Then
                searchPredicate = AddressOf StartsWith
            Else
                searchPredicate = AddressOf ContainsQuery
            End If
            For Each procedure In _allProcedures
                If _searchBgw.CancellationPending Then
                    ' The partial result is dropped, and because e.Cancel is set, SearchCompleted
                    ' is not raised.
                    result = _allProcedures
                    e.Cancel = True
                    Exit For
                End If
                If searchPredicate(query, procedure) Then
                    result.Add(procedure)
                End If
            Next
        End If
        e.Result = result
    End Sub

    ''' <summary>
    ''' Substring match. Inn, Ogrn and both SNILS forms use the default case-sensitive IndexOf,
    ''' while VerdictId and Title ignore case. Example: query "12" matches Inn "771234" here but not
    ''' in StartsWith.
    ''' </summary>
    Private Function ContainsQuery(query As String, procedure As ProcedureItem) As Boolean
        If procedure.Inn.IndexOf(query) <> -1 Then
            Return True
        ElseIf procedure.Ogrn.IndexOf(query) <> -1 Then
            Return True
        ElseIf procedure.Snils.IndexOf(query) <> -1 Then
            Return True
        ElseIf procedure.FormattedSnils.IndexOf(query) <> -1 Then
            Return True
        ElseIf procedure.VerdictId.IndexOf(query, StringComparison.OrdinalIgnoreCase) <> -1 Then
            Return True
        ElseIf procedure.Title.IndexOf(query, StringComparison.OrdinalIgnoreCase) <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Prefix counterpart of ContainsQuery, with the same fields and the same case rules.
    ''' </summary>
    Private Function StartsWith(query As String, procedure As ProcedureItem) As Boolean
        If procedure.Inn.StartsWith(query) Then
            Return True
        ElseIf procedure.Ogrn.StartsWith(query) Then
            Return True
        ElseIf procedure.Snils.StartsWith(query) Then
            Return True
        ElseIf procedure.FormattedSnils.StartsWith(query) Then
            Return True
        ElseIf procedure.VerdictId.StartsWith(query, StringComparison.OrdinalIgnoreCase) Then
            Return True
        ElseIf procedure.Title.StartsWith(query, StringComparison.OrdinalIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' RunWorkerCompleted is raised through the synchronization context that was current when
    ''' RunWorkerAsync was called, so UI-started searches finish on the UI thread.
    ''' </summary>
    Private Sub SearchProcedures_Completed(sender As Object, e As RunWorkerCompletedEventArgs)
        If e.Error Is Nothing Then
            If Not e.Cancelled Then
                Dim res As List(Of ProcedureItem) = Nothing
                If e.Result IsNot Nothing Then
                    res = TryCast(e.Result, List(Of ProcedureItem))
                End If
                ' A missing or non-List result is replaced by an empty list, so subscribers never
                ' receive Nothing.
                If res Is Nothing Then
                    res = New List(Of ProcedureItem)
                End If
                RaiseEvent SearchCompleted(res)
                ' A non-empty queue means Enqueue ran during this search. Restarting while the
                ' flag is still set keeps the newer query from being lost.
                If GetQueueCount() > 0 Then
                    _searchBgw.RunWorkerAsync()
                Else
                    _isSearching = False
                End If
            Else
                _isSearching = False
            End If
        Else
            ' The flag is cleared after a failure so the next Enqueue can start a new search.
            _log.Error("Произошла ошибка во время поиска процедур", e.Error)
            _isSearching = False
        End If
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' Обнаружение избыточных вызовов

    ' IDisposable
    Protected Overridable Sub ReleaseResources(disposing As Boolean)
        ' disposedValue makes repeated Dispose calls detach and dispose the worker only once.
        If Not Me.disposedValue Then
            RemoveHandler _searchBgw.DoWork, AddressOf SearchProcedures_Work
            RemoveHandler _searchBgw.RunWorkerCompleted, AddressOf SearchProcedures_Completed
            _searchBgw.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' Код, добавленный Visual Basic для правильной реализации шаблона высвобождаемого класса.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Не изменяйте этот код. Разместите код очистки выше в методе ReleaseResources(ByVal disposing As Boolean).
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
