' Tracks whether the analytics service is reachable and runs contact searches against it once it
' is. Run raises ConnectEvent or DisconnectEvent for the current flag, subscribes to the service's
' error event and starts a timer that checks authorization every 30 seconds. The timer stops
' itself once authorized and is rearmed when a service error arrives. Search reads the same flag,
' refuses to query while disconnected, and sets isSearch so a check that fires mid-search leaves
' the flag alone. Dispose undoes what Run set up, so Run should come first and Dispose last.
Imports System.ComponentModel
Imports System.Threading

Imports log4net
Imports OBVEVO.Analytics.API


Namespace Lookup
    Public Class LookupAnalyticsAPI
        Implements IDisposable

        ''' <summary>
        ''' Raised once at the start of each search that actually queries the service, with both
        ''' sender and arguments Nothing.
        ''' </summary>
        Public Event ProgressSearchEvent As ProgressChangedEventHandler

        Private ReadOnly _log As ILog = log4net.LogManager.GetLogger(GetType(LookupAnalyticsAPI))

        Public Event DisconnectEvent As EventHandler

        Public Event ConnectEvent As EventHandler
        ''' <summary>
        ''' Максимальное кол-во возвращаемых результатов (по умолчанию 25)
        ''' </summary>
        Public Property MaximumNumberResults() As Integer = 25

        ''' <summary>
        ''' True only while Search is enumerating results; CheckConnection skips its authorization
        ''' check in that window.
        ''' </summary>
        Private isSearch As Boolean = False
        Private conn As Boolean = False

        ''' <summary>
        ''' Field names shared by the lookup grid: LookupXceedControl and ImageColumnViewer match
        ''' columns and cells against these strings to place and draw the analytics marker.
        ''' </summary>
        Public Class LookupAnalyticsColumnInfo

            Public Shared analytics_image As String = "analytics_image"
            Public Shared ogrn As String = "analytics_ogrn"
            Public Shared inn As String = "analytics_inn"
            Public Shared okpo As String = "analytics_okpo"
            Public Shared stitle As String = "analytics_stitle"
            Public Shared title As String = "analytics_title"
            Public Shared fio As String = "analytics_fio"
            Public Shared address As String = "analytics_address"
            Public Shared addressf As String = "analytics_addressf"
            Public Shared date_reg As String = "analytics_date_reg"
            Public Shared region As String = "analytics_region"
            Public Shared id As String = "analytics_id"

        End Class

        ''' <summary>
        ''' Подключена к аналитике
        ''' </summary>
        Public Property ConnectedToServer() As Boolean
            Get
                Return conn
            End Get
            Set(ByVal value As Boolean)
                conn = value
            End Set
        End Property

        Public Sub Run()
            ' Before the first timer check the flag is False, so this normally raises
            ' DisconnectEvent at once, unless StopChangeStatus is set.
            CheckProcess()
            AddHandler ContactAPI.Instance.OnError, AddressOf CheckProcess
            ' Due time 0 runs the first authorization check immediately on a thread-pool thread;
            ' the period of timerTime repeats it until CheckConnection pauses the timer.
            TimerStatus = New Threading.Timer(AddressOf CheckProcess2, Nothing, 0, timerTime)
        End Sub

        ''' <summary>
        ''' замена поиска из класса LookupAnalytics
        ''' </summary>
        Public Function Search(ByVal txt As String, ByVal options As SearchOptions) As IList(Of Analytics.Serialization.ContactLite)
            Dim analyticsList = New List(Of Analytics.Serialization.ContactLite)()
            If String.IsNullOrEmpty(txt) Then
                Return analyticsList
            End If

            Dim count = 0
            ' No request is sent while disconnected; the caller gets an empty list rather than an
            ' error.
            If Not ConnectedToServer Then
                Return analyticsList
            End If

            isSearch = True
            Try
                Progress()
                For Each contact In ContactAPI.Instance.SearchContragents(txt, options)
                    analyticsList.Add(contact)
                    count += 1
                    ' The limit is checked after each add, so with the default 25 at most 25
                    ' contacts come back, and a limit of 0 or less still returns the first
                    ' contact.
                    If count >= MaximumNumberResults Then
                        Exit For
                    End If
                Next
            Finally
                ' Cleared in Finally so an exception from the service does not block the timer
                ' checks for good; on that path the status events after the loop are skipped.
                isSearch = False
            End Try
            CheckProcess()
            Return analyticsList
        End Function

        Public Sub Dispose() Implements System.IDisposable.Dispose
            If TimerStatus IsNot Nothing Then
                TimerStatus.Change(-1, -1)
                TimerStatus.Dispose()
            End If
            RemoveHandler ContactAPI.Instance.OnError, AddressOf CheckProcess
            ConnectedToServer = False
        End Sub

        ''' <summary>
        ''' Проверить соединение с аналитики на предмет обрыва связи
        ''' </summary>
        Private Sub CheckProcess(ByVal sender As BaseAPI, ByVal e As APIEventArgs)
            ' Any service error is treated as a lost connection; with the flag now False, the
            ' parameterless CheckProcess raises DisconnectEvent.
            ConnectedToServer = False
            If StopChangeStatus = False Then
                CheckProcess()
                ' When the error arises outside the timer's own callback, the timer is rearmed to
                ' check after 30 seconds and every 30 seconds after that; on the timer thread it
                ' is left as it is.
                If Not Thread.CurrentThread.Equals(WaitMessage) Then
                    ChangeTimerEvent(timerTime, timerTime)
                End If
            End If
            _log.Debug(e.Exception.ToString())
        End Sub

        Private _stopChangeStatus As Boolean
        ''' <summary>
        ''' Остановить отслеживание статуса подключения к серверу
        ''' </summary>
        Public Property StopChangeStatus() As Boolean
            Get
                Return _stopChangeStatus
            End Get
            Set(ByVal value As Boolean)
                ' Setting True pauses the checks; setting False again does not restart the timer,
                ' which happens only on the next service error.
                If value AndAlso Not IsNothing(TimerStatus) Then
                    ChangeTimerEvent(-1, -1)
                End If
                _stopChangeStatus = value
            End Set
        End Property
        ''' <summary>
        ''' Поток, обрабатывающий события, запускающий таймер 
        ''' </summary>
        Private WaitMessage As Thread
        ''' <summary>
        ''' Таймер для проверки наличия подключения к серверу
        ''' </summary>
        Private TimerStatus As Threading.Timer

        ''' <summary>
        ''' Swallows ObjectDisposedException, so calls that follow or race with Dispose are ignored.
        ''' </summary>
        Private Sub ChangeTimerEvent(ByVal dueTime As Integer, ByVal period As Integer)
            Try
                TimerStatus.Change(dueTime, period)
            Catch exc As ObjectDisposedException
            End Try
        End Sub
        ''' <summary>
        ''' Интервал проверки связи
        ''' </summary>
        Private Const timerTime As Integer = 30 * 1000

        ''' <summary>
        ''' Raises exactly one of ConnectEvent or DisconnectEvent according to ConnectedToServer, or
        ''' neither when StopChangeStatus is True.
        ''' </summary>
        Private Sub CheckProcess()
            If ConnectedToServer Then
                If (StopChangeStatus = False) Then
                    RaiseEvent ConnectEvent(Me, Nothing)
                End If
            Else
                If (StopChangeStatus = False) Then
                    RaiseEvent DisconnectEvent(Me, Nothing)
                End If
            End If
        End Sub

        Private Sub Progress()
            RaiseEvent ProgressSearchEvent(Nothing, Nothing)
        End Sub

        Private Sub CheckProcess2(ByVal state As Object)
            CheckConnection()
        End Sub

        Private Sub CheckConnection()
            ' Records which thread ran the check so the error handler can tell whether an error
            ' came from inside this callback.
            WaitMessage = Thread.CurrentThread
            ' A check that lands during a search changes nothing and leaves the timer running for
            ' the next period.
            If Not isSearch Then
                ConnectedToServer = ContactAPI.Instance.IsAuthorized()
                CheckProcess()
                ' Once authorized the timer is paused; only the error handler rearms it.
                If ConnectedToServer Then
                    ChangeTimerEvent(-1, -1)
                End If
            End If
        End Sub
    End Class
End Namespace
