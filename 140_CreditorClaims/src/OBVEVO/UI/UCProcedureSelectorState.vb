' Holds the bindable state of the procedure selector. It loads the current manager's procedures,
' which the enterprise edition filters by permitted project groups, and sorts them open first,
' then by title. The visible subset goes out through Procedures. Search text and search mode
' changes are queued to a ProcedureSearchQueue built over the full list, and its SearchCompleted
' event refills Procedures. InitProcedures detaches and disposes the old queue, reloads, chooses
' the current procedure, and only then builds the new queue. PanelEmptyConverter shows the empty
' panel only when the current item is a SelectProcedureItem.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports CreditorClaims

Namespace OBVEVO.UI
Public Class UCProcedureSelectorState
    Inherits NotifyPropertyChanged
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCProcedureSelectorState))

    Public ReadOnly Property CountOfClosedProcs() As Integer
        Get
            Return _countOfClosedProcs
        End Get
    End Property
    Public Property TextSearch() As String
        Get
            Return _textSearch
        End Get
        Set(value As String)
            _textSearch = value
            ' The new text is queued instead of searched at once; results come back through
            ' SearchProcedure_Completed.
            OnPropertyChanged("TextSearch")
            If (_searchQueue Is Nothing = False) Then
                _searchQueue.Enqueue(_textSearch)
            End If
        End Set
    End Property
    Public ReadOnly Property TitleShowClosed() As String
        Get
            ' The label tells the user what the toggle will do next, so it names the opposite of
            ' the current setting.
            Return IIf(Settings.Instance.AManagerProcedureShowClosed, "Скрыть архивные процедуры", "Показать архивные процедуры")
        End Get
    End Property
    Public ReadOnly Property IsEnabledButton() As Boolean
        Get
            _log.Debug("Проверяем доступность кнопки:")
            _log.DebugFormat("Признак триала: {0}", LicenseManager.HasTrialStartDate().ToString())
            Dim enableButton As Boolean = True
            Try
                If (Common.Common.g_IsEnterprise = True) Then
                    ' In the enterprise edition, the user's permission to create procedures
                    ' decides the result. If the check throws, the error is logged and the button
                    ' stays enabled.
                    enableButton = Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                    Global.GARTARO.Common.CS.AppCommands.ManagerProcedure.Create)
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            End Try
            ' A trial manager license disables the button whatever the permission check said.
            Return enableButton _
            AndAlso LicenseManager.IsTrialManager() = False
        End Get
    End Property
    Public ReadOnly Property IsSearchVisible() As Boolean
        Get
            Return _isSearchVisible
        End Get
    End Property
    Public ReadOnly Property CurrentProcedure() As BaseProcedureItem
        Get
            Return _currentProcedure
        End Get
    End Property
    Public ReadOnly Property AllProcedures() As List(Of ProcedureItem)
        Get
            Return _allProcedures
        End Get
    End Property
    Public ReadOnly Property Procedures() As ObservableCollection(Of ProcedureItem)
        Get
            Return _procedures
        End Get
    End Property
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
    Public ReadOnly Property IsMonitoringProceduresVisible() As Boolean
        Get
            Return (Common.Common.g_IsLite = False)
        End Get
    End Property
    Public ReadOnly Property IsDocumentPrintButtonsVisible() As Boolean
        Get
            Return (Common.Common.g_IsLite = True)
        End Get
    End Property

    Public Property SearchFromBeginning() As Boolean
        Get
            Return Settings.Instance.ASearchProceduresFromStrBegin
        End Get

        Set(value As Boolean)
            Settings.Instance.ASearchProceduresFromStrBegin = value
            OnPropertyChanged("SearchFromBeginning")
            If (_searchQueue Is Nothing = False) Then
                ' The unchanged text is queued again so the shown results follow the new match
                ' mode.
                _searchQueue.Enqueue(_textSearch)
            End If
        End Set
    End Property


    Dim _countOfClosedProcs As Integer = 0
    Dim _textSearch As String
    Dim _isSearchVisible As Boolean
    Dim _currentProcedure As BaseProcedureItem

    ''' <summary>
    ''' The full loaded, filtered and sorted list. Searches and the current procedure lookup run
    ''' against it, not against the filtered view.
    ''' </summary>
    Dim _allProcedures As New List(Of ProcedureItem)
    ''' <summary>
    ''' The shown collection is changed in place, so bindings keep the same instance.
    ''' </summary>
    Dim _procedures As ObservableCollection(Of ProcedureItem) = New ObservableCollection(Of ProcedureItem)
    Dim _searchQueue As ProcedureSearchQueue = Nothing

    Public Sub New()
        InitProcedures()
    End Sub

    Public Sub InitProcedures()
        'поиск
        If (_searchQueue Is Nothing = False) Then
            Try
                ' Detaching first stops a late result from the old queue from refilling the list.
                RemoveHandler _searchQueue.SearchCompleted, AddressOf SearchProcedure_Completed
            Catch ex As Exception

            End Try
            _searchQueue.Dispose()
        End If
        TextSearch = String.Empty
        ' The closed count lets SetCurrentProcedure tell "no procedures at all" from "only
        ' archived ones hidden".
        _countOfClosedProcs = ManagerProcedureBO.GetCountClosed()

        _allProcedures = New List(Of ProcedureItem)
        Dim manProcList As viewManagerProcedureListDS = Nothing
        Dim projectGroupIdOs As List(Of Guid) = Nothing

        If (Common.Common.g_IsEnterprise = True) Then
            manProcList = ViewManagerProcedureListBO.GetManagerProcedureList(Settings.Instance.AManagerProcedureShowClosed)
            Dim controller = New Global.GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
            Dim availableProjectGroup = controller.GetAvailableProjectGroup(WorkspaceState.CurrentUser, 4)
            Dim projectGroupList = availableProjectGroup
            projectGroupIdOs = controller.GetAvailableProceduresIdByProjectGroupList(projectGroupList)
        Else
            manProcList = ViewManagerProcedureListBO.GetManagerProcedureListByManager(Settings.Instance.AManagerProcedureShowClosed, WorkspaceState.CurrentManagerId)
        End If

        For Each manProcRow As viewManagerProcedureListDS.ViewManagerProcedureListRow In manProcList.ViewManagerProcedureList
            ' The second argument marks the item that matches the procedure open in the workspace.
            Dim procItem As New ProcedureItem(manProcRow, manProcRow.manproc_id = AMAState.ManProcId)
            If (Common.Common.g_IsEnterprise = True) Then

                ' In the enterprise edition, only procedures whose id is in the permitted list are
                ' kept.
                If projectGroupIdOs.Contains(manProcRow.manproc_id) Then
                    _allProcedures.Add(procItem)
                End If
            Else
                _allProcedures.Add(procItem)
            End If
        Next

        ' The sort runs before filling and before the search queue is built, so both see the same
        ' order.
        _allProcedures.Sort(New ProcedureComparer())

        'заполняем коллекцию

        FillProceduresList(_allProcedures)

        'обновление кнопок записи на прием и регистрации процедуры
        OnPropertyChanged("IsEnabledButton")
        OnPropertyChanged("TitleShowClosed")

        'устанавливаем CurrentProcedure - поиск идет по allProcedures
        SetCurrentProcedure()

        'Теперь инициализируем поиск с TextSearch перед этим
        _searchQueue = New ProcedureSearchQueue(_allProcedures)
        ' The queue gets the same list instance that _allProcedures holds.
        AddHandler _searchQueue.SearchCompleted, AddressOf SearchProcedure_Completed


    End Sub

    Private Sub FillProceduresList(procedures As IList(Of ProcedureItem))
        ' The collection is emptied from the end, so removal indexes stay valid.
        For i As Integer = _procedures.Count - 1 To 0 Step -1
            _procedures.RemoveAt(i)
        Next
        For Each procedureItem As ProcedureItem In procedures
            _procedures.Add(procedureItem)
        Next
        If _procedures.Count = 0 Then
            ' Placeholder choice when nothing is shown: if nothing is loaded at all
            ' (e.g. 3 closed, archived hidden, 0 loaded), it reads as "all closed";
            ' otherwise the search found nothing.
            If _allProcedures.Count = 0 Then
                _procedures.Add(New AllProceduresIsClosedItem())
            Else
                _procedures.Add(New SearchEmptyProcedureItem)
            End If
        End If
        ' Raised after refilling, so bound views pick up the rebuilt collection.
        OnPropertyChanged("Procedures")
    End Sub

    Private Sub SearchProcedure_Completed(procedures As IList(Of ProcedureItem))
        FillProceduresList(procedures)
    End Sub

    Private Sub SetCurrentProcedure()
        ' With nothing loaded and no closed procedures, the user is offered to create one.
        If (_allProcedures.Count = 0 AndAlso _countOfClosedProcs = 0) Then
            _currentProcedure = New CreateProcedureItem()
        Else
            ' True when the current item is a real procedure that no longer appears in the
            ' reloaded list.
            Dim flagSearchCurrProc = TypeOf _currentProcedure Is ProcedureItem _
                AndAlso CType(_currentProcedure, ProcedureItem).Id <> Guid.Empty _
                AndAlso _allProcedures.FirstOrDefault(Function(item) item.Equals(_currentProcedure)) Is Nothing

            ' A new choice is made only when the current item is a placeholder, is missing,
            ' differs from the workspace's ManProcId, or has dropped out of the list.
            If TypeOf _currentProcedure Is CreateProcedureItem OrElse _currentProcedure Is Nothing OrElse _currentProcedure.Id <> AMAState.ManProcId OrElse flagSearchCurrProc Then
                If _allProcedures.Count > 0 Then
                    If AMAState.ManProcId = Guid.Empty Then
                        ' With no procedure open in the workspace, the first sorted item is
                        ' opened. The controller gets that item's manager, debtor and procedure
                        ' ids, or empty ids if its row cannot be read.
                        _currentProcedure = _allProcedures.First()
                        Dim controller = CType(AMABaseController.Instance, MainController)
                        Dim manProcDS = ManagerProcedureBO.GetByManProcId(_currentProcedure.Id)
                        If manProcDS.ManagerProcedure.Count = 0 Then
                            controller.NewManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                        Else
                            Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = manProcDS.ManagerProcedure(0)
                            controller.NewManagerProcedure(manProcRow.manager_id, manProcRow.deptor_id, manProcRow.procedure_id)
                        End If
                    Else
                        ' This gives Nothing if the workspace procedure was filtered out, which
                        ' falls through to the placeholder below.
                        _currentProcedure = _allProcedures.FirstOrDefault(Function(item) item.Id = AMAState.ManProcId)
                    End If
                Else
                    _currentProcedure = Nothing
                End If

                If _currentProcedure Is Nothing Then
                    ' The controller is reset to empty ids so the workspace matches the "select a
                    ' procedure" state.
                    _currentProcedure = New SelectProcedureItem()
                    CType(AMABaseController.Instance, MainController).NewManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                End If
            End If
        End If
        OnPropertyChanged("CurrentProcedure")
    End Sub
    Public Sub Refresh()
        InitProcedures()
        ' SetCurrentProcedure runs again here against the state InitProcedures just left.
        SetCurrentProcedure()
    End Sub
    Public Sub UpdateSearchVisible(visible As Boolean)
        ' The search stays visible while it holds text, even when hiding is requested.
        _isSearchVisible = visible OrElse String.IsNullOrEmpty(TextSearch) = False
        OnPropertyChanged("IsSearchVisible")
    End Sub
End Class


''' <summary>
''' Orders open procedures before closed ones, then by Title with String.Compare. For example, an
''' open "Б" sorts before a closed "А", and two open items sort by title.
''' </summary>
Public Class ProcedureComparer
    Implements IComparer(Of ProcedureItem)
    Public Function Compare(x As ProcedureItem, y As ProcedureItem) As Integer Implements IComparer(Of ProcedureItem).Compare
        If Not x.IsClosed And y.IsClosed Then
            Return -1
        ElseIf x.IsClosed And Not y.IsClosed Then
            Return 1
        Else
            Return String.Compare(x.Title, y.Title)
        End If
    End Function
End Class

<ValueConversion(GetType(Object), GetType(Boolean))>
Public Class PanelEmptyConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' The empty panel appears only for the "select a procedure" placeholder; every other value
        ' collapses it.
        Return IIf(TypeOf value Is SelectProcedureItem, Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class
End Namespace
