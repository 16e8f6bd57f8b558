' Code-behind for the main window's top toolbar, together with the view-model and menu-action
' classes it binds to. InitToolbar must run first: it builds the MainToolbarState, sets it as
' DataContext and initialises the child menus. Refresh later queues the same child refreshes onto
' the UI dispatcher and recomputes visibility from the procedure list, the license state and the
' current procedure's type. Resizing the main form caps the procedures control's width to whatever
' space the other toolbar parts leave free. UIAction, UIActionStatus and ParentAction raise
' property-change notifications so bound menu items re-read their enabled state, title or
' sub-items.
Imports System.Windows.Navigation
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports ManagerProcedureForms
Imports log4net

Namespace OBVEVO.UI
Partial Public Class MainToolbar
    Inherits Windows.Controls.UserControl

    Private Shared _opLog As ILog = OptimizationLog.Log
    Private Const MARGIN_WIDTH As Double = 56
    Private Const MAX_WIDTH As Integer = 717
    ''' <summary>
    ''' Set only by InitToolbar; it stays 1 until then.
    ''' </summary>
    Private _currentDPIRatio As Double = 1
    Private _state As MainToolbarState

    Private ReadOnly Property CurrentDPIRatio() As Double
        Get
            ' A zero or negative ratio is treated as 1, so widths scaled by it never collapse to
            ' zero or turn negative.
            If _currentDPIRatio <= 0 Then
                Return 1
            Else
                Return _currentDPIRatio
            End If
        End Get
    End Property
    Private ReadOnly Property ProcedureMaxWidth() As Double
        Get
            ' Scales a base of 1000 by the ratio, e.g. 1.5 gives 1500.
            Return 1000 * CurrentDPIRatio
        End Get
    End Property
    Public ReadOnly Property State() As MainToolbarState
        Get
            Return _state
        End Get
    End Property

    Public ReadOnly Property ProceduresList() As List(Of viewManagerProcedureListDS.ViewManagerProcedureListRow)
        Get
            ' Builds a new list on each read by projecting every ProcedureItem in the procedures
            ' control's state to its Row.
            Return (From proc As ProcedureItem In Me.Procedures.State.Procedures
                              Select proc.Row).ToList()
        End Get
    End Property

    Public Sub InitToolbar(mainForm As MainForm2, dpiRatio As Double)
        ' The state must exist before it becomes the DataContext, and Refresh relies on it, so
        ' InitToolbar has to run before Refresh.
        _state = New MainToolbarState(mainForm.AMAState)
        _currentDPIRatio = dpiRatio
        Me.DataContext = State
        Me.ctlRegistryMailIn.Init()
        Me.mainMenu.Init()
        Me.userMenu.Init()
        Me.ElrolorMenu.InitElrolor()
        Me.ArbitrMenu.InitArbitr()
        Me.ctlMessages.Init(mainForm)
        Me.offlineMenu.Init()
        ' Procedures is initialised before the visibility updates below, because they read
        ' Procedures.State.
        Me.Procedures.Init()
        UpdateVisibleMsg()
        UpdateVisibleDemoInfo()
        UpdateReportPreviewButtonVisibility()
    End Sub

    Public Sub Refresh()
        ' BeginInvoke returns at once; the body runs later on the UI thread, so callers on any
        ' thread may call this but must not expect the toolbar to be updated when it returns.
        Me.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Normal, New Invoker(
            Sub()
                ' Locks on the control itself, so this body cannot overlap other code that locks
                ' the same instance.
                SyncLock Me
                    Try

                        _opLog.Info("Начали обновление интерфейса верхнего меню главной формы")

                        State.Refresh()
                        Me.ctlRegistryMailIn.Refresh()
                        Me.ucManagerReportMenu.Refresh()
                        Me.userMenu.Refresh()
                        Me.ElrolorMenu.Refresh()
                        Me.mainMenu.Refresh()
                        Me.Procedures.Refresh()
                        Me.ctlMessages.Refresh()
                        UpdateVisibleMsg()
                        UpdateVisibleDemoInfo()
                        Me.offlineMenu.Refresh()

                        ' Runs after Procedures.Refresh so the report button reads the refreshed
                        ' current procedure.
                        UpdateReportPreviewButtonVisibility()

                        ' ProceduresList is rebuilt on each access here. Hidden, unlike Collapsed,
                        ' keeps the controls' layout space, so the toolbar does not shift.
                        If Me.ProceduresList.Any() AndAlso Me.ProceduresList.Item(0) IsNot Nothing Then
                            Me.ctlRegistryMailIn.Visibility = Windows.Visibility.Visible
                            Me.ctlUpdateDataFromGalteNor.Visibility = Windows.Visibility.Visible
                        Else
                            Me.ctlRegistryMailIn.Visibility = Windows.Visibility.Hidden
                            Me.ctlUpdateDataFromGalteNor.Visibility = Windows.Visibility.Hidden
                        End If

                        _opLog.Info("Закончили обновление интерфейса верхнего меню главной формы")
                    Catch ex As Exception
                        ' The exception is logged and swallowed, so any refresh steps after the
                        ' failing one are skipped for this pass.
                        AppInfo.Log.Error("Error MainToolbar.Refresh", ex)
                    End Try
                End SyncLock
            End Sub))

    End Sub

    Private Sub UpdateVisibleMsg()
        ' With no procedures state yet, the messages control keeps whatever visibility it already
        ' had.
        If Me.Procedures.State Is Nothing Then Exit Sub
        If Me.Procedures.State.AllProcedures.Count = 0 Then
            Me.ctlMessages.Visibility = Windows.Visibility.Collapsed
        Else
            Me.ctlMessages.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub UpdateReportPreviewButtonVisibility()
        If Me.Procedures.State Is Nothing OrElse Me.Procedures.State.AllProcedures.Count = 0 Then
            Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
        Else
            Try
                ' If CurrentProcedure is Nothing or not a ProcedureItem, this line throws and the
                ' Catch below hides the button.
                Dim idProc As Guid = DirectCast(Me.Procedures.State.CurrentProcedure, ProcedureItem).ProcedureID
                ' The report menu is shown only when the current procedure is one of the nine
                ' listed types; any other type hides it.
                If idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) AndAlso
                            idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) AndAlso
                             idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) AndAlso
                              idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) AndAlso
                               idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) AndAlso idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) AndAlso
                               idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement) AndAlso
                               idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso
                               idProc <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                    Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
                Else
                    Me.ucManagerReportMenu.Visibility = Windows.Visibility.Visible
                End If
            Catch ex As Exception
                Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
            End Try
        End If
    End Sub

    Private Sub UpdateVisibleDemoInfo()
        ' Trial takes priority over subscription, and subscription over the tech-support notice;
        ' only one banner text is produced per call.
        If LicenseInfo2.Instance.IsTrial Then
            UpdateVisibleDemoInfoForTrial()
        ElseIf LicenseManager3.HasSubscriptionDate() Then
            UpdateVisibleDemoInfoForSubscription()
        Else
            UpdateVisibleInfoDateTillEndTechSupport()
        End If
    End Sub

    Private Sub UpdateVisibleDemoInfoForTrial()
        labelRemainingDaysDemo.Visibility = Windows.Visibility.Visible
        ' May be negative once the trial end has passed.
        Dim timeDemoLeft As TimeSpan = WorkspaceState.MaxTrialDate.Subtract(Date.Now)
        Dim remainingDemoTimeText As String
        ' Under one day it shows hours and minutes padded to two digits, e.g. 5 h 3 min becomes
        ' "05 час. 03 мин."; otherwise it shows whole days.
        If timeDemoLeft.Days < 1 Then
            remainingDemoTimeText = "Демо версия, осталось: " + String.Format("{0:00} час. {1:00} мин.", timeDemoLeft.Hours, timeDemoLeft.Minutes)
        Else
            remainingDemoTimeText = "Демо версия, осталось: " + String.Format("{0} д.", timeDemoLeft.Days)
        End If
        labelRemainingDaysDemoLinkText.Text = remainingDemoTimeText
        labelRemainingDaysDemoLink.NavigateUri = New Uri(LicenseManager3.BuildDordadorBuyUrl())
    End Sub

    Private Sub UpdateVisibleInfoDateTillEndTechSupport()
        Dim daysBeforeEndTechSupport = 7
        ' Date.Parse uses the current culture and throws if the license field cannot be parsed.
        Dim dateEndTechSupport = Date.Parse(LicenseManager2.CurrentLicense.tech_support)
        ' Picks "ending" or "ended" wording depending on whether the end date is still in the
        ' future.
        Dim isActive As String = If(dateEndTechSupport > DateTime.Now, "заканчивается", "закончилось")
        Dim remainingText As String = $"Действие услуги ""Техническая поддержка"" {isActive} {dateEndTechSupport.ToShortDateString()}"
        Dim linkUrl As String = "https://shop.example/buy/product/ama/update/"
        ' Shown only within 7 days of the end date, and also at any time after it.
        UpdateLabelRemainingDaysWithGrowingOpacity(daysBeforeEndTechSupport, dateEndTechSupport, remainingText, linkUrl)
    End Sub

    Private Sub UpdateVisibleDemoInfoForSubscription()
        ' The subscription banner appears from 30 days before its end.
        Dim daysBeforeEndSubscription As Integer = 30
        Dim dateEndSubscription = Date.Parse(LicenseManager2.CurrentLicense.subscription_date_end)
        Dim remainingDemoText As String = $"LORDATEC по подписке доступно до {dateEndSubscription.ToShortDateString()}"
        Dim linkUrl As String = "https://shop.example/buy/product/ama/newSubscription/"
        UpdateLabelRemainingDaysWithGrowingOpacity(daysBeforeEndSubscription, dateEndSubscription, remainingDemoText, linkUrl)
    End Sub

    Private Sub UpdateLabelRemainingDaysWithGrowingOpacity(daysBeforeEnd As Integer, dateEnd As DateTime, remainingText As String, linkUrl As String)
        ' Compares calendar dates, so the time of day is ignored. This method never hides the
        ' label; outside the window it keeps its previous visibility.
        If dateEnd.Date.Subtract(Date.Now.Date).Days <= daysBeforeEnd Then
            labelRemainingDaysDemo.Visibility = Windows.Visibility.Visible
            labelRemainingDaysDemoLinkText.Text = remainingText
            labelRemainingDaysDemo.Opacity = CalculateOpacityForSubscriptionLabel(daysBeforeEnd, dateEnd)
            labelRemainingDaysDemoLink.NavigateUri = New Uri(linkUrl)
        End If
    End Sub

    ''' <summary>
    ''' Opacity grows linearly from 0.2 and reaches 1.0 five days before the end. Example with 30
    ''' days: the span is 25, and with 20 days left remainingDays is 10, so 0.2 + 0.8 / 25 × 10 =
    ''' 0.52. With 5 or fewer days left, or past the end, Math.Min caps the result at 1.0. With 7
    ''' days: 7 left gives 0.2, 6 left gives 0.6, and 5 left gives 1.0.
    ''' </summary>
    Private Function CalculateOpacityForSubscriptionLabel(daysBeforeEndSubscription As Integer, dateEndSubscription As DateTime) As Double
        Dim daysBeforeEndSubscriptionWithFullOpacity As Integer = 5
        Dim startOpacity As Double = 0.2
        Dim daysBeforeEndSubscriptionWithFullOpacityRemoved As Integer = daysBeforeEndSubscription - daysBeforeEndSubscriptionWithFullOpacity
        Dim availableRangeOpacityBeforeEndSubscription = 1 - startOpacity
        ' Uses the full timestamp here, so the whole-day count can differ by one from the
        ' calendar-date check in the caller.
        Dim remainingDays = daysBeforeEndSubscription - dateEndSubscription.Subtract(Date.Now).Days
        Dim addOpacityForRemainingDays = availableRangeOpacityBeforeEndSubscription / daysBeforeEndSubscriptionWithFullOpacityRemoved * Math.Min(remainingDays, daysBeforeEndSubscriptionWithFullOpacityRemoved)
        Dim opacity = startOpacity + addOpacityForRemainingDays
        Return opacity
    End Function

    Private Sub labelRemainingDaysDemoLink_Click(sender As System.Object, e As RequestNavigateEventArgs) Handles labelRemainingDaysDemoLink.RequestNavigate
        ' Hands the link to the operating-system shell, which opens it in the default handler for
        ' that URI.
        Process.Start(e.Uri.ToString())
    End Sub

#Region "new ui"

    ''' <summary>
    ''' Обновление объектов в меню, таких как список доступных сотрудников, процедур, банкротов и т.д.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshAccessDB()
        ' Only these two menus are refreshed, not the whole toolbar, and the call runs
        ' synchronously on the caller's thread.
        mainMenu.Refresh()
        offlineMenu.Refresh()
    End Sub

#End Region

#Region "Открытие меню процедур"

    Public Sub OpenProceduresMenu()
        Procedures.ToggleProceduresMenu()
    End Sub

#End Region

    Private Sub ManagerProps_Click(sender As Object, e As Windows.RoutedEventArgs)
        AMABaseController.Instance.DoCommand("ManagerSettings")
        ' Marks the routed event handled so it does not bubble to parent elements.
        e.Handled = True
    End Sub

    Public Sub MainFormResize(sender As Object, e As EventArgs)
        Dim freeWidth = GetFreeWidth()
        ' Uses the free space only when it is between 0 and 717. E.g. ActualWidth 1500 with the
        ' other parts summing to 900 gives 1500 − 956 = 544. A non-positive value, such as before
        ' layout has run, falls back to 717.
        If freeWidth > 0 AndAlso freeWidth < MAX_WIDTH Then
            Procedures.MaxWidth = freeWidth
        Else
            Procedures.MaxWidth = MAX_WIDTH
        End If
    End Sub

    Private Function GetFreeWidth() As Double
        ' A collapsed messages control contributes an ActualWidth of 0, which leaves more room for
        ' the procedures control.
        Return Me.ActualWidth - (gridReport.ActualWidth +
                                ctlMessages.ActualWidth +
                                ucMainDebtorProps.ActualWidth +
                                ucMainProcedureProps.ActualWidth +
                                ManagerProps.ActualWidth +
                                MARGIN_WIDTH)
    End Function

    ''' <summary>
    ''' A parameterless delegate that wraps the lambda passed to Dispatcher.BeginInvoke, which
    ''' requires a Delegate.
    ''' </summary>
    Public Delegate Sub Invoker()

End Class

#Region "MainToolbarState"

''' <summary>
''' View-model bound as the toolbar's DataContext; it reads the selected procedure from the shared
''' workspace state passed in.
''' </summary>
Public Class MainToolbarState
    Inherits NotifyPropertyChanged

    Private _amaState As WorkspaceState
    Private _managerPhoto As Windows.Media.ImageSource

    Public Sub New(state As WorkspaceState)
        _amaState = state
    End Sub

    Public ReadOnly Property IsProcedureSelected() As Boolean
        Get
            ' Computed on each read, so bindings only see a change after Refresh raises the
            ' notification.
            Return _amaState.ManProcId <> Guid.Empty
        End Get
    End Property

    Public Property ManagerPhoto() As Windows.Media.ImageSource
        Get
            Return _managerPhoto
        End Get
        Set(value As Windows.Media.ImageSource)
            _managerPhoto = value
            OnPropertyChanged("ManagerPhoto")
        End Set
    End Property

    ''' <summary>
    ''' Decodes the raw bytes into a BitmapImage from a rewound memory stream and publishes it
    ''' through the ManagerPhoto setter, which notifies bindings.
    ''' </summary>
    Public Sub SetPhoto(rawData As Byte())
        Dim mem As New System.IO.MemoryStream(rawData)
        Dim bitmapIMage As New Windows.Media.Imaging.BitmapImage
        bitmapIMage.BeginInit()
        mem.Seek(0, System.IO.SeekOrigin.Begin)
        bitmapIMage.StreamSource = mem
        bitmapIMage.EndInit()
        ManagerPhoto = bitmapIMage
    End Sub

    Public Sub Refresh()
        OnPropertyChanged("IsProcedureSelected")
    End Sub

End Class

#End Region

#Region "UIAction"

''' <summary>
''' Действие для ui с т.з. MVVM, для раздельных действий, типа создать договор или соглашение
''' </summary>
Public Class UIAction
    Inherits UIActionBase

    ''' <summary>
    ''' Protected so that subclasses can set the fallback flag after the base constructor has run.
    ''' </summary>
    Protected _isEnabled As Boolean = True
    Private _delegateCheckEnabled As CheckEnabled

    Public ReadOnly Property IsEnabled() As Boolean
        Get
            ' A supplied check delegate takes precedence over the stored flag and is evaluated on
            ' every read.
            If _delegateCheckEnabled IsNot Nothing Then
                Return _delegateCheckEnabled()
            Else
                Return _isEnabled
            End If
        End Get
    End Property

    Public Sub New(title As String, command As String)
        Me.New(title, command, True)
    End Sub

    Public Sub New(title As String, command As String, isEnabled As Boolean)
        MyBase.New(title, command, False)
        _isEnabled = isEnabled
        ' Raises the IsEnabled notification once, right after construction.
        Refresh()
    End Sub

    Public Sub New(title As String, command As String, isEnabled As CheckEnabled)
        MyBase.New(title, command, False)
        _delegateCheckEnabled = isEnabled
        Refresh()
    End Sub

    Public Overrides Sub Refresh()
        OnPropertyChanged("IsEnabled")
    End Sub

End Class

Public Class UIActionStatus
    Inherits UIAction

    Public Sub New()
        MyBase.New("Статус: доступна основная база", String.Empty)
        ' Set after the base constructor, so this status entry reports as disabled.
        _isEnabled = False
    End Sub

    ''' <summary>
    ''' Replaces the IsEnabled notification with a recomputation of the title.
    ''' </summary>
    Public Overrides Sub Refresh()
        UpdateTitle()
    End Sub

    Private Sub UpdateTitle()
        ' Assumes the controller instance is a MainController and picks the title from whether the
        ' master database is reachable.
        _title = IIf(CType(UIBase.AMABaseController.Instance, MainController).AMAState.IsAccessMasterDB, "Статус: доступна основная база", "Статус: нет связи с основной базой")
        OnPropertyChanged("Title")
    End Sub

End Class

''' <summary>
''' Родительское действие, при нажатии на него всплывают дочерние подкоманды с действиями
''' </summary>
Public Class ParentAction
    Inherits UIActionBase

    ''' <summary>
    ''' Each item is refreshed whenever the parent is refreshed.
    ''' </summary>
    Private _subActions As List(Of UIActionBase)
    Public Property SubActions() As List(Of UIActionBase)
        Get
            Return _subActions
        End Get
        Set(value As List(Of UIActionBase))
            _subActions = value
            OnPropertyChanged("SubActions")
        End Set
    End Property

    Public Sub New(title As String, actions As List(Of UIActionBase))
        MyBase.New(title, String.Empty, False)
        Me.SubActions = actions
    End Sub

    Public Overrides Sub Refresh()
        ' Cascades to every sub-action so the nested menu items re-evaluate their enabled state or
        ' titles.
        For Each act In _subActions
            act.Refresh()
        Next
    End Sub
End Class

#End Region

''' <summary>
''' Base for items in the procedure list. Id defaults to Guid.Empty when the parameterless
''' constructor is used.
''' </summary>
Public Class BaseProcedureItem

    Public Const TitleCreateProc As String = "+ Зарегистрировать процедуру"

    Public Id As Guid = Guid.Empty
    Public ReadOnly Property IsCreateProcedure() As Boolean
        Get
            ' Marks the "register a procedure" entry by comparing titles with the constant. The
            ' base Title is empty, so only a subclass whose Title returns that constant is treated
            ' as this entry.
            Return Me.Title = TitleCreateProc
        End Get
    End Property

    Public Overridable ReadOnly Property Title() As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(procID As Guid)
        Id = procID
    End Sub
End Class

End Namespace
