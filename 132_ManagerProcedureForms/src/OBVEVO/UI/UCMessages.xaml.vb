' Shows the current user's notification messages and tracks their read state. UCNotificationState
' loads messages from the database on a BackgroundWorker, filters and trims them, and returns the
' list through ReportProgress. There the list is sorted and published as Messages, along with the
' unread count in TopMessage. Refresh restarts the load, first cancelling any load still running.
' The control binds to the state in Init and marks the loaded messages read when the messages
' toggle is unchecked.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Imports OBVEVO.Common.CS.UI.Base
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics.API
Imports ManagerProcedureForms

Namespace OBVEVO.UI

Partial Public Class UCMessages
    Inherits UserControl

    Private _state As UCNotificationState

    ''' <summary>
    ''' Shared, so each Init replaces the command used by every instance.
    ''' </summary>
    Public Shared OpenObjectForm As BaseCommand

    Public ReadOnly Property State As UCNotificationState
        Get
            Return _state
        End Get
    End Property

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Must run before Refresh or the unchecked handler, because both use State, which is Nothing
    ''' until this point.
    ''' </summary>
    Public Sub Init(mainForm As MainForm2)
        OpenObjectForm = New MessageObjectCommand(mainForm)
        CommandBindings.Add(OpenObjectForm.Binding)

        _state = New UCNotificationState
        DataContext = State
    End Sub

    ''' <summary>
    ''' Writes to the database only when the unread count is positive and some loaded message is
    ''' still unread. It then reloads so the list and the count reflect the change.
    ''' </summary>
    Private Sub cbMessages_Unchecked(sender As Object, e As RoutedEventArgs)
        If State.TopMessage.Count > 0 AndAlso
           State.Messages.LongCount(Function(item As MessageObject) (Not item.IsReaded)) > 0 Then

            Using conn As IDbConnection = DB.GetConnectionByConfig
                conn.Open()

                MessageBO.SetReaded(State.Messages.Select(Function(item As MessageObject) item.MessageRow).ToArray(), conn)

                conn.Close()
            End Using
            State.Refresh
        End If
    End Sub

    Public Sub Refresh()
        State.Refresh
    End Sub

End Class

Public Class UCNotificationState
    Inherits NotifyPropertyChanged

    Private _topMessage As TopMessage = New TopMessage
    Private _messages As ObservableCollection(Of MessageObject)

    Public ReadOnly Property TopMessage As TopMessage
        Get
            Return _topMessage
        End Get
    End Property

    Public ReadOnly Property Messages As ObservableCollection(Of MessageObject)
        Get
            Return _messages
        End Get
    End Property

    Private WithEvents _worker As System.ComponentModel.BackgroundWorker = Nothing
    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCNotificationState))

    Public Sub New()
        _worker = New System.ComponentModel.BackgroundWorker
        _worker.WorkerReportsProgress = True
        _worker.WorkerSupportsCancellation = True
        InitMessages()
    End Sub

    ''' <summary>
    ''' Runs off the UI thread, so it builds a new list and never touches Messages; the result
    ''' leaves only through ReportProgress. Cancellation is checked before the query, inside the
    ''' filter and in both copy loops.
    ''' </summary>
    Private Sub DoWork(sender As Object, e As DoWorkEventArgs) Handles _worker.DoWork
        Dim messageObjectList As New List(Of MessageObject)

        If _worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        Dim messagesDT As MessagesDS.MessagesDataTable = Nothing
        Dim queryDS As AnalyticsQueryDS = Nothing
        Using conn As IDbConnection = DB.GetConnectionByConfig()
            DB.OpenDbConnection(conn)

            messagesDT = MessageBO.GetAll(CreditorClaims.WorkspaceState.CurrentUser.Id, conn).Messages
            ' The analytics query lookup runs only when some row needs it; otherwise queryDS stays
            ' Nothing.
            If messagesDT.Cast(Of MessagesDS.MessagesRow)().Any(Function(row As MessagesDS.MessagesRow) row.object_type = 4) Then 'MessagesObjectType.AnalyticsQuery
                queryDS = AnalyticsQueryBO.GetByEmail(AnalyticsAPI.Instance.GetCurrentEmail(), conn)
            End If
            conn.Close()
        End Using

        ' This filter is deferred and runs again for each Any and Where below. Analytics-query
        ' rows are kept only if their object_id matches a query returned for the current email;
        ' all other rows pass.
        Dim messagesEnumerable = messagesDT.Where(Function(row As MessagesDS.MessagesRow)
                If _worker.CancellationPending Then
                    e.Cancel = True
                    Return False
                Else
                    If row.object_type = 4 Then 'MessagesObjectType.AnalyticsQuery
                        If Not IsNothing(queryDS) Then
                            Return queryDS.AnalyticsQuery.Any(Function(query As AnalyticsQueryDS.AnalyticsQueryRow) query.analytics_query_id = row.object_id)
                        Else
                            Return False
                        End If
                    Else
                        Return True
                    End If
                End If
        End Function)

        Dim unreadFilter = Function(item As MessagesDS.MessagesRow) (Not item.is_readed)
        Dim readFilter = Function(item As MessagesDS.MessagesRow) item.is_readed
        ' Read messages only top the list up to 30 entries, while all unread ones are kept. With
        ' 12 unread and 50 read, the list holds the 12 plus 18 read; with 40 unread, it holds the
        ' 40 and no read ones.
        Dim topCount As Integer = 30

        If messagesEnumerable.Any Then
            For Each message As MessagesDS.MessagesRow In messagesEnumerable.Where(unreadFilter)
                If _worker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If
                messageObjectList.Add(New MessageObject(message))
            Next
        End If

        _topMessage.Count = messageObjectList.Count

        If messageObjectList.Count < topCount Then
            For Each message As MessagesDS.MessagesRow In messagesEnumerable.Where(readFilter)
                If _worker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If

                messageObjectList.Add(New MessageObject(message))

                If messageObjectList.Count = topCount Then
                    Exit For
                End If
            Next
        End If

        ' A placeholder entry keeps the list from being empty when nothing passes the filters.
        If messageObjectList.Count = 0 Then
            messageObjectList.Add(New EmptyMessageObject())
        End If

        _worker.ReportProgress(0, messageObjectList)
    End Sub

    ''' <summary>
    ''' Runs on the thread that started the worker, so the collection is replaced and change notices
    ''' are raised there; the list is sorted before it is wrapped.
    ''' </summary>
    Private Sub ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles _worker.ProgressChanged
        Dim messageObjectList As List(Of MessageObject) = TryCast(e.UserState, List(Of MessageObject))
        If messageObjectList IsNot Nothing Then
            messageObjectList.Sort(New MessageComparer)
            _messages = New ObservableCollection(Of MessageObject)(messageObjectList)
            OnPropertyChanged("Messages")
            OnPropertyChanged("TopMessage")
        End If
    End Sub

    Private Sub RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _worker.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            _log.Error("Ошибка при загрузке сообщений", e.Error)
        End If
    End Sub

    ''' <summary>
    ''' RunWorkerAsync cannot start while the worker is busy. A running load is therefore asked to
    ''' cancel, and the message loop is pumped until it finishes, so its events are delivered before
    ''' the new load starts.
    ''' </summary>
    Private Sub InitMessages()
        If _worker.IsBusy Then
            _worker.CancelAsync()
            While _worker.IsBusy
                System.Windows.Forms.Application.DoEvents()
            End While
        End If
        _worker.RunWorkerAsync()
    End Sub

    Public Sub Refresh()
        InitMessages()
    End Sub

End Class

Public Class MessageComparer
    Implements IComparer(Of MessageObject)

    ''' <summary>
    ''' Unread messages sort before read ones. Within the same read state, newer date_created comes
    ''' first, because y is compared with x.
    ''' </summary>
    Public Function Compare(x As MessageObject, y As MessageObject) As Integer Implements IComparer(Of MessageObject).Compare
        If (Not x.IsReaded And y.IsReaded) Then
            Return -1
        ElseIf x.IsReaded And Not y.IsReaded Then
            Return 1
        Else
            Return DateTime.Compare(y.MessageRow.date_created, x.MessageRow.date_created)
        End If
    End Function
End Class

End Namespace
