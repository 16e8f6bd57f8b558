' Holds the state behind the procedure selector. It loads procedures from the database, limits
' them to permitted projects in the ProPlus edition, sorts them with open ones first, and exposes
' a display list that searches refill. InitProcedures runs from the constructor and from Refresh.
' It detaches the old ProcedureSearchQueue, rebuilds _allProcedures, fills Procedures, picks
' CurrentProcedure, syncs the controller's selection, and then creates a new queue over the new
' list. Setting TextSearch or SearchFromBeginning enqueues a search, and its completion replaces
' the contents of Procedures.
Imports OBVEVO.Data
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class UCProcedureSelectorState
    Inherits NotifyPropertyChanged

    ''' <summary>
    ''' Passed to GetAvailableProjectGroup when collecting the project groups whose procedures the
    ''' current user may see.
    ''' </summary>
    Private Const MIN_ACCESS_LEVEL As Integer = 4

    Private Shared _log As ILog = log4net.LogManager.GetLogger(GetType(UCProcedureSelectorState))

    ''' <summary>
    ''' Counts closed procedures in the database whatever the show-closed setting is. It decides
    ''' which placeholder an empty list gets and whether CreateProcedureItem is offered.
    ''' </summary>
    Private _countOfClosedProcs As Integer = 0
    Private _textSearch As String
    Private _isSearchVisible As Boolean

    Private _currentProcedure As BaseProcedureItem
    ''' <summary>
    ''' _allProcedures is the full sorted list the search queue works on, and InitProcedures
    ''' replaces it with a new instance on every reload. _procedures is never reassigned; it is
    ''' cleared and refilled in place so bound views keep the same collection.
    ''' </summary>
    Private _allProcedures As New List(Of ProcedureItem)
    Private _procedures As New ObjectModel.ObservableCollection(Of ProcedureItem)

    Private _searchQueue As ProcedureSearchQueue = Nothing

    Public ReadOnly Property CountOfClosedProcs As Integer
        Get
            Return _countOfClosedProcs
        End Get
    End Property

    Public Property TextSearch As String
        Get
            Return _textSearch
        End Get
        Set(value As String)
            _textSearch = value
            OnPropertyChanged("TextSearch")

            ' Before any queue exists, as during the first InitProcedures, setting the text only
            ' raises the notification.
            If (_searchQueue IsNot Nothing) Then _searchQueue.Enqueue(_textSearch)
        End Set
    End Property

    Public ReadOnly Property TitleShowClosed As String
        Get
            ' The caption follows the stored setting. InitProcedures raises its change after each
            ' reload.
            Return IIf(Settings.Instance.AManagerProcedureShowClosed, "Скрыть архивные процедуры", "Показать архивные процедуры")
        End Get
    End Property

    Public ReadOnly Property IsEnabledButton As Boolean
        Get
            _log.Debug("Проверяем доступность кнопки:")
            _log.DebugFormat("Признак триала: {0}", ManagerProcedureForms.LicenseManager3.IsTrialStarted().ToString())

            Dim IsAccessibleCommand As Boolean = True

            ' The permission check runs only in ProPlus. If it throws, the error is logged and
            ' IsAccessibleCommand stays True, so only the trial-manager licence check can still
            ' disable the button.
            Try
                If OBVEVO.Common.Common.g_IsProPlus Then
                    IsAccessibleCommand = Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, Global.GARTARO.Common.CS.AppCommands.ManagerProcedure.Create)
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try

            Return IsAccessibleCommand AndAlso Not ManagerProcedureForms.LicenseManager3.IsTrialManager()
        End Get
    End Property

    Public ReadOnly Property IsSearchVisible As Boolean
        Get
            Return _isSearchVisible
        End Get
    End Property

    Public ReadOnly Property CurrentProcedure As BaseProcedureItem
        Get
            Return _currentProcedure
        End Get
    End Property

    Public ReadOnly Property AllProcedures As List(Of ProcedureItem)
        Get
            Return _allProcedures
        End Get
    End Property

    Public ReadOnly Property Procedures As ObjectModel.ObservableCollection(Of ProcedureItem)
        Get
            Return _procedures
        End Get
    End Property

    Private ReadOnly Property AMAState As CreditorClaims.WorkspaceState
        Get
            ' Assumes the controller instance is a MainController; any other type makes DirectCast
            ' throw InvalidCastException.
            Return DirectCast(AMABaseController.Instance, ManagerProcedureForms.MainController).AMAState
        End Get
    End Property

    Public ReadOnly Property IsMonitoringProceduresVisible As Boolean
        Get
            Return (Not OBVEVO.Common.Common.g_IsLite)
        End Get
    End Property

    Public ReadOnly Property IsDocumentPrintButtonsVisible As Boolean
        Get
            Return OBVEVO.Common.Common.g_IsLite
        End Get
    End Property

    Public Property SearchFromBeginning As Boolean
        Get
            Return Settings.Instance.ASearchProceduresFromStrBegin
        End Get
        Set(value As Boolean)
            Settings.Instance.ASearchProceduresFromStrBegin = value
            OnPropertyChanged("SearchFromBeginning")

            ' Changing the match mode re-runs the current search text under the new mode.
            If (_searchQueue IsNot Nothing) Then _searchQueue.Enqueue(_textSearch)
        End Set
    End Property

    Public Sub New()
        InitProcedures()
    End Sub

    Public Sub InitProcedures()
        ' The old queue is unhooked before disposal so that its completions no longer refill this
        ' list. Any error from RemoveHandler is ignored.
        If (_searchQueue IsNot Nothing) Then
            Try
                RemoveHandler _searchQueue.SearchCompleted, AddressOf SearchProcedure_Completed
            Catch ex As Exception
            End Try

            _searchQueue.Dispose()
        End If

        Using connection As IDbConnection = Global.GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig()
            ' Each reload clears the search text, so the display list starts unfiltered.
            TextSearch = String.Empty
            _allProcedures = New List(Of ProcedureItem)

            Dim allowedProcedures As New HashSet(Of Guid)
            Dim managerProcedureTable As viewManagerProcedureListDS = Nothing

            _countOfClosedProcs = BO.ManagerProcedureBO.GetCountClosed(connection)
            ' ProPlus reads the general procedure list and keeps only ids in allowedProcedures.
            ' Other editions read only the current manager's procedures and keep them all.
            If OBVEVO.Common.Common.g_IsProPlus Then
                managerProcedureTable = BO.ViewManagerProcedureListBO.GetManagerProcedureList(connection, Settings.Instance.AManagerProcedureShowClosed)

                Dim userPermissionController As New Global.GARTARO.Data.CS.UserPermission.UserPermissionController(connection)
                Dim availableProjects As List(Of Global.GARTARO.Domain.ProjectGroup) = userPermissionController.GetAvailableProjectGroup(CreditorClaims.WorkspaceState.CurrentUser, MIN_ACCESS_LEVEL)
                allowedProcedures = userPermissionController.GetAvailableProceduresIdByProjectGroupList(availableProjects).ToHashSet()
            Else
                managerProcedureTable = BO.ViewManagerProcedureListBO.GetManagerProcedureListByManager(connection, Settings.Instance.AManagerProcedureShowClosed, CreditorClaims.WorkspaceState.CurrentManagerId)
            End If

            For Each managerProcedureRow As viewManagerProcedureListDS.ViewManagerProcedureListRow In managerProcedureTable.ViewManagerProcedureList
                ' The second argument marks the row matching the procedure currently held in
                ' WorkspaceState.
                Dim item As New ProcedureItem(managerProcedureRow, managerProcedureRow.manproc_id = AMAState.ManProcId)

                If OBVEVO.Common.Common.g_IsProPlus Then
                    If allowedProcedures.Contains(managerProcedureRow.manproc_id) Then _allProcedures.Add(item)
                Else
                    _allProcedures.Add(item)
                End If
            Next

            ' The list is sorted before it reaches the display list and the new search queue, so
            ' both see the same order.
            _allProcedures.Sort(New ProcedureComparer())
            FillProceduresList(_allProcedures)
            OnPropertyChanged("IsEnabledButton")
            OnPropertyChanged("TitleShowClosed")

            ' Must run after _allProcedures is rebuilt, because the choice of current procedure
            ' searches that list.
            SetCurrentProcedure(connection)
        End Using

        ' A new queue is needed because _allProcedures is now a different list instance from the
        ' one the old queue held.
        _searchQueue = New ProcedureSearchQueue(_allProcedures)
        AddHandler _searchQueue.SearchCompleted, AddressOf SearchProcedure_Completed
    End Sub

    Private Sub FillProceduresList(items As IList(Of ProcedureItem))
        ' Items are removed one by one from the end instead of being replaced, so the same
        ' ObservableCollection stays bound.
        For i As Integer = _procedures.Count - 1 To 0 Step -1
            _procedures.RemoveAt(i)
        Next

        For Each item As ProcedureItem In items
            _procedures.Add(item)
        Next

        ' An empty display list gets one placeholder row. With 3 closed and 0 loaded it gives
        ' AllProceduresIsClosedItem. With 0 closed, 5 loaded and no search match it gives
        ' SearchEmptyProcedureItem.
        If _procedures.Count = 0 Then
            ' The placeholder decides what is shown in place of results.
            If (_allProcedures.Count = 0) AndAlso (_countOfClosedProcs > 0) Then
                _procedures.Add(New AllProceduresIsClosedItem())
            Else
                _procedures.Add(New SearchEmptyProcedureItem())
            End If
        End If

        OnPropertyChanged("Procedures")
    End Sub

    Private Sub SearchProcedure_Completed(items As IList(Of ProcedureItem))
        FillProceduresList(items)
    End Sub

    Private Sub SetCurrentProcedure(connection As IDbConnection)
        ' With no open and no closed procedures at all, CreateProcedureItem is offered and the
        ' controller selection is left untouched.
        If (_allProcedures.Count = 0) AndAlso (_countOfClosedProcs = 0) Then
            _currentProcedure = New CreateProcedureItem()
            OnPropertyChanged("CurrentProcedure")
            Exit Sub
        End If

        ' True when the current item is a real procedure with a non-empty Id that is no longer
        ' found, by Equals, in the reloaded list.
        Dim isNeedSwitchProcedure As Boolean = (TypeOf _currentProcedure Is ProcedureItem) AndAlso
                                               Not DirectCast(_currentProcedure, ProcedureItem).Id.Equals(Guid.Empty) AndAlso
                                               _allProcedures.FirstOrDefault(Function(m) m.Equals(_currentProcedure)) Is Nothing

        ' A new choice is made when nothing is selected, a create placeholder is held, the Id
        ' differs from WorkspaceState, or the procedure vanished. Otherwise the current item is
        ' kept and only the change is raised.
        If (_currentProcedure Is Nothing) OrElse TypeOf (_currentProcedure) Is CreateProcedureItem OrElse _currentProcedure.Id <> AMAState.ManProcId OrElse isNeedSwitchProcedure Then

            If (_allProcedures.Any()) Then

                ' When WorkspaceState has no procedure yet, the first listed one is picked and selected
                ' in the controller. If its record is missing, the controller selection is cleared
                ' with empty ids.
                If AMAState.ManProcId = Guid.Empty Then
                    _currentProcedure = _allProcedures.First()

                    Dim ctrl As ManagerProcedureForms.MainController = DirectCast(AMABaseController.Instance, ManagerProcedureForms.MainController)

                    Dim man_proc_set As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(_currentProcedure.Id, connection)
                    If man_proc_set.ManagerProcedure.Count = 0 Then
                        ctrl.SelectManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty, connection)
                    Else
                        Dim proc As ManagerProcedureDS.ManagerProcedureRow = man_proc_set.ManagerProcedure.Item(0)
                        ctrl.SelectManagerProcedure(proc.manager_id, proc.deptor_id, proc.procedure_id, connection)
                    End If
                Else
                    ' Otherwise the procedure WorkspaceState already holds is kept. This gives Nothing
                    ' when it is not in the list.
                    _currentProcedure = _allProcedures.FirstOrDefault(Function(m) m.Id = AMAState.ManProcId)
                End If
            Else
                ' The list can be empty here only while closed procedures exist but are hidden.
                _currentProcedure = Nothing
            End If

            ' For example, WorkspaceState holds a procedure filtered out of the list, so
            ' FirstOrDefault gives Nothing. The SelectProcedureItem placeholder is shown and the
            ' controller selection is cleared with empty ids.
            If (_currentProcedure Is Nothing) Then
                _currentProcedure = New SelectProcedureItem()

                Dim ctrl As ManagerProcedureForms.MainController = DirectCast(AMABaseController.Instance, ManagerProcedureForms.MainController)
                ctrl.SelectManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty, connection)
            End If
        End If

        OnPropertyChanged("CurrentProcedure")
    End Sub

    Public Sub Refresh()
        InitProcedures()
    End Sub

    Public Sub UpdateSearchVisible(visible As Boolean)
        ' The search area stays visible while any search text remains, even when visible is False.
        _isSearchVisible = visible OrElse Not String.IsNullOrEmpty(TextSearch)
        OnPropertyChanged("IsSearchVisible")
    End Sub
End Class

''' <summary>
''' Orders open procedures before closed ones, and then by Title with culture-sensitive
''' String.Compare. For example, an open "B" comes before a closed "A", and a closed "A" comes
''' before a closed "B".
''' </summary>
Public Class ProcedureComparer
    Implements IComparer(Of ProcedureItem)

    Public Function Compare(x As ProcedureItem, y As ProcedureItem) As Integer Implements IComparer(Of ProcedureItem).Compare
        If (Not x.IsClosed) And (y.IsClosed) Then Return -1
        If (x.IsClosed) And (Not y.IsClosed) Then Return 1

        Return String.Compare(x.Title, y.Title)
    End Function
End Class
End Namespace
