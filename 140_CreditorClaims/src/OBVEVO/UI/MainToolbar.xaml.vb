' Code-behind for the main form's top toolbar. InitToolbar must run first: it builds the
' MainToolbarState, binds it as DataContext and initialises each child menu. After that, Refresh
' re-queries the children on the UI dispatcher and recomputes which parts are visible from the
' procedures selector's state and the licence status. MainFormResize keeps the procedures selector
' within whatever width the neighbouring panels leave free. The licence label shows trial time, a
' subscription end or a tech-support end, fading in as the end date approaches.
Imports System.ComponentModel
Imports System.Windows.Navigation
Imports System.Windows.Media.Animation
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Partial Public Class MainToolbar
    Inherits Windows.Controls.UserControl
    ''' <summary>
    ''' Shared logger used to time the start and end of each Refresh pass.
    ''' </summary>
    Private Shared _opLog As log4net.ILog = OBVEVO.Common.OptimizationLog.Log
#Region "Constants"
    Private Const MARGIN_WIDTH As Double = 56 ' отступ между объектами панели
    ''' <summary>
    ''' Upper limit for the procedures selector's MaxWidth, used when the free width is unknown or
    ''' larger.
    ''' </summary>
    Private Const MAX_WIDTH As Integer = 717
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Коэффициент +DPI. По умолчанию равно 1 (те значению при 100% DPI). 
    ''' </summary>
    Private _currentDPIRatio As Double = 1 ' По умолчанию рассчитываем DPI равно 100%

    ''' <summary>
    ''' Created in InitToolbar; it is Nothing until then, so State and bindings have no value before
    ''' initialisation.
    ''' </summary>
    Private _state As MainToolbarState
#End Region

#Region "Functions And Subs"

    ''' <summary>
    ''' Example: toolbar width 1500 and neighbours summing to 700 give 1500 - (700 + 56) = 744,
    ''' which is not below 717, so the cap 717 applies. A width of 500 is used as is. A free width
    ''' of zero or less also falls back to 717.
    ''' </summary>
    Public Sub MainFormResize(sender As Object, e As EventArgs)
        Dim currentWidth As Double = GetFreeWidth()

        If currentWidth > 0 AndAlso currentWidth < MAX_WIDTH Then
            Procedures.MaxWidth = currentWidth
        Else
            Procedures.MaxWidth = MAX_WIDTH
        End If
    End Sub

    Private Function GetFreeWidth() As Double
        ' Free width is the toolbar's width minus every other panel in the row and the fixed gap,
        ' so it can be negative before layout has run.
        Return ActualWidth - (gridReport.ActualWidth + ctlMessages.ActualWidth + ucMainDebtorProps.ActualWidth + ucMainProcedureProps.ActualWidth + ManagerProps.ActualWidth + MARGIN_WIDTH)
    End Function

#Region "Init"
    Public ReadOnly Property ProceduresList() As List(Of viewManagerProcedureListDS.ViewManagerProcedureListRow)
        Get
            ' Projects the rows out of the selector's procedure items into a new list on each
            ' access.
            Return Procedures.State.Procedures.Select(Function(item) item.Row).ToList
        End Get
    End Property

    ''' <summary>
    ''' Order matters: _state must exist before DataContext is set, and Procedures.Init must run
    ''' before the visibility updates, which read Procedures.State.
    ''' </summary>
    Public Sub InitToolbar(ByVal mainForm As CreditorClaims.MainForm2, ByVal dpiRatio As Double)

        _state = New MainToolbarState(mainForm.AMAState)
        _currentDPIRatio = dpiRatio

        Me.DataContext = Me.State

        ctlRegistryMailIn.Init()
        mainMenu.Init()
        userMenu.Init()
        ElrolorMenu.InitElrolor()
        ArbitrMenu.InitArbitr()
        AUCommunityMenu.InitAUCommunity()
        ctlMessages.Init(mainForm)
        offlineMenu.Init()
        Procedures.Init()


        UpdateVisibleMsg()
        UpdateVisibleDemoInfo()
        UpdateReportPreviewButtonVisibility()

    End Sub
#End Region

#Region "Menu"
    Public ReadOnly Property State() As MainToolbarState
        Get
            Return _state
        End Get
    End Property

#End Region

    Public Sub Refresh()
        ' Queues the work on the control's dispatcher and returns at once, so callers on any
        ' thread can request a refresh. The toolbar changes happen later, on the UI thread.
        Me.Dispatcher.BeginInvoke(
            Windows.Threading.DispatcherPriority.Normal,
            New Invoker(
                Sub()
                    ' Holds a lock on the control for the whole pass, excluding any other code
                    ' that locks on the same instance.
                    SyncLock Me
                        ' Any exception is logged and swallowed, so a failing child refresh skips
                        ' every step after it in this pass.
                        Try

                            _opLog.Info("Начали обновление интерфейса верхнего меню главной формы")

                            State.Refresh()
                            ctlRegistryMailIn.Refresh()
                            ucManagerReportMenu.Refresh()
                            userMenu.Refresh()
                            ElrolorMenu.Refresh()
                            mainMenu.Refresh()

                            ' Procedures is refreshed before the visibility updates below, because
                            ' they read its State.
                            Procedures.Refresh()
                            ctlMessages.Refresh()

                            UpdateVisibleMsg()
                            UpdateVisibleDemoInfo()
                            offlineMenu.Refresh()
                            UpdateReportPreviewButtonVisibility()

                            ' Both controls are shown only when the first procedure row exists.
                            ' Hidden, unlike Collapsed, keeps their space in the layout.
                            If ProceduresList.Count > 0 AndAlso Not ProceduresList(0) Is Nothing Then
                                ctlRegistryMailIn.Visibility = Windows.Visibility.Visible
                                ctlUpdateDataFromGalteNor.Visibility = Windows.Visibility.Visible 'B.14443
                            Else
                                ctlRegistryMailIn.Visibility = Windows.Visibility.Hidden
                                ctlUpdateDataFromGalteNor.Visibility = Windows.Visibility.Hidden 'B.14443
                            End If

                            _opLog.Info("Закончили обновление интерфейса верхнего меню главной формы")
                        Catch ex As Exception
                            CreditorClaims.AppInfo.Log.Error("Error MainToolbar.Refresh", ex)
                        End Try
                    End SyncLock
                End Sub))
    End Sub


    ''' <summary>
    ''' With no procedures the messages control is collapsed. If the selector has no State yet,
    ''' visibility is left unchanged.
    ''' </summary>
    Private Sub UpdateVisibleMsg()
        If Not Me.Procedures.State Is Nothing Then
            If Me.Procedures.State.AllProcedures.Count = 0 Then
                Me.ctlMessages.Visibility = Windows.Visibility.Collapsed
            Else
                Me.ctlMessages.Visibility = Windows.Visibility.Visible
            End If
            End If
    End Sub

 
    ''' <summary>
    ''' The report menu is visible only when the current procedure's type is one of the nine listed
    ''' types. It is hidden when the list is empty, the State is missing or the lookup fails.
    ''' </summary>
    Private Sub UpdateReportPreviewButtonVisibility()
        If Not Me.Procedures.State Is Nothing Then
            If Me.Procedures.State.AllProcedures.Count = 0 Then
                Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
            Else

                Try
                    ' Throws if the current item is not a ProcedureItem or is Nothing. The Catch
                    ' below then hides the menu.
                    Dim procType As Guid = DirectCast(Me.Procedures.State.CurrentProcedure, ProcedureItem).ProcedureID

                    If (procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) AndAlso
                        procType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) Then
                        Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
                    Else
                        Me.ucManagerReportMenu.Visibility = Windows.Visibility.Visible
                    End If
                Catch ex As Exception
                    Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
                End Try
            End If
        Else
            Me.ucManagerReportMenu.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Обновление данных об оставшихся днях в режиме "Пробная версия"
    ''' Изменение прозрачности текста
    ''' </summary>
    Private Sub UpdateVisibleDemoInfo()
        ' Priority: trial first, then a subscription end date, otherwise the tech-support end
        ' date. Only one message is shown.
        If (CreditorClaims.Launcher.Host.IsTrial) Then
            UpdateVisibleDemoInfoForTrial()
            Return
        End If

        If CreditorClaims.LicenseManager.HasSubscriptionEndDate() Then
            UpdateVisibleDemoInfoForSubscription()
            Return
        End If

        UpdateVisibleInfoDateTillEndTechSupport()

    End Sub
    Private Sub UpdateVisibleDemoInfoForTrial()
        labelRemainingDaysDemo.Visibility = Windows.Visibility.Visible

        ' Example: 30 hours left gives Days = 1 and "1 д.". 5 h 20 min left gives Days = 0, so the
        ' text becomes "05 час. 20 мин.".
        Dim daysLeft As TimeSpan = CreditorClaims.WorkspaceState.MaxTrialDate.Subtract(DateTime.Now)

        If daysLeft.Days < 1 Then
            labelRemainingDaysDemoLinkText.Text = "Демо версия, осталось: " & String.Format("{0:00} час. {1:00} мин.", daysLeft.Hours, daysLeft.Minutes)
        Else
            labelRemainingDaysDemoLinkText.Text = "Демо версия, осталось: " & String.Format("{0} д.", daysLeft.Days)
        End If

        labelRemainingDaysDemoLink.NavigateUri = New Uri(CreditorClaims.LicenseManager.GetDordadorBuyUrl())
    End Sub
    Private Sub UpdateVisibleInfoDateTillEndTechSupport()
        Const MAX_DAYS_LEFT As Integer = 7
        ' Parsed with the current culture. An unparsable value throws here and is not caught in
        ' this method.
        Dim endDate As Date = Date.Parse(CreditorClaims.LicenseManager2.CurrentLicense.tech_support)

        ' The verb switches between "ending" and "ended" depending on whether the end date is
        ' still after the current time.
        Dim displayText = String.Format("Действие услуги ""Техническая поддержка"" {0} {1}",
            If(Date.Compare(endDate, Date.Now) > 0,
               "заканчивается",
               "закончилось"),
               endDate.ToShortDateString
        )
        Dim link = "https://vendor.example/buy/product/ama/update/"

        ' Shown during the last 7 days and on every day after the end date, since a negative count
        ' also passes the window check.
        UpdateLabelRemainingDaysWithGrowingOpacity(MAX_DAYS_LEFT, endDate, displayText, link)
    End Sub
    Private Sub UpdateVisibleDemoInfoForSubscription()
        ' The subscription notice opens 30 days before the end date.
        Const MAX_DAYS_LEFT = 30

        Dim subscriptionEndDate = Date.Parse(CreditorClaims.LicenseManager2.CurrentLicense.subscription_date_end)
        Dim displayText = String.Format("LORDATEC по подписке доступно до {0}", subscriptionEndDate.ToShortDateString)
        Dim link = "https://vendor.example/buy/product/ama/newSubscription/"

        UpdateLabelRemainingDaysWithGrowingOpacity(MAX_DAYS_LEFT, subscriptionEndDate, displayText, link)
    End Sub
    ''' <summary>
    ''' The label is only ever made visible here, never hidden, so a label shown earlier keeps its
    ''' state when the date is outside the window.
    ''' </summary>
    Private Sub UpdateLabelRemainingDaysWithGrowingOpacity(maxDaysLeft As Integer, endDate As Date, displayText As String, linkToTechSupportUpdate As String)
        Dim currentEndDate = CDate(endDate).Date
        ' Compares calendar dates only, so the time of day does not shift the count.
        Dim daysLeft = (currentEndDate - DateTime.Now.Date).Days

        If daysLeft <= maxDaysLeft Then
            labelRemainingDaysDemo.Visibility = Windows.Visibility.Visible
            labelRemainingDaysDemoLinkText.Text = displayText
            labelRemainingDaysDemo.Opacity = CalculateOpacityForSubscriptionLabel(maxDaysLeft, endDate)
            labelRemainingDaysDemoLink.NavigateUri = New Uri(linkToTechSupportUpdate)
        End If
    End Sub
    ''' <summary>
    ''' Opacity grows from 0.2 to 1 over the first (maxDaysLeft - 5) days of the window and then
    ''' stays at 1. Example with 30: the fade lasts 25 days and 20 days remaining means 10 days
    ''' elapsed, so 0.2 + 0.8 / 25 × 10 = 0.52. With 5 or fewer days remaining the value is 1. With
    ''' 7: 7 days remaining gives 0.2, 6 gives 0.6, and 5 or fewer gives 1.
    ''' </summary>
    Private Function CalculateOpacityForSubscriptionLabel(maxDaysLeft As Integer, endDate As Date) As Double
        Const daysDiff = 5
        Const minOpacity = 0.2
        Const maxOpacity = 1

        Dim fadeInDuration = maxDaysLeft - daysDiff
        Dim opacityDiff = maxOpacity - minOpacity
        ' Despite its name, this counts days already elapsed in the window. The subtraction uses
        ' the full timestamp, and .Days drops the fractional day.
        Dim daysLeft = maxDaysLeft - (CDate(endDate) - DateTime.Now).Days
        Dim fadeInProgressPart = Math.Min(daysLeft, fadeInDuration)
        Dim addingToMinOpacity = opacityDiff / fadeInDuration * fadeInProgressPart
        Return minOpacity + addingToMinOpacity
    End Function
    Private Sub labelRemainingDaysDemoLink_Click(sender As Object, e As System.Windows.Navigation.RequestNavigateEventArgs) Handles labelRemainingDaysDemoLink.RequestNavigate
        ' Opens the link through the shell with the system's default handler, because a Hyperlink
        ' outside a navigation host does not navigate by itself.
        Diagnostics.Process.Start(e.Uri.ToString)
    End Sub

 
    ''' <summary>
    ''' Refreshes only the two menus tied to database access, synchronously on the caller's thread.
    ''' </summary>
    Public Sub RefreshAccessDB()
        mainMenu.Refresh()
        offlineMenu.Refresh()
    End Sub

    Public Sub OpenProceduresMenu()
        Procedures.ToggleProceduresMenu()
    End Sub

    Private ReadOnly Property CurrentDPIRatio As Double
        Get
            ' A ratio of zero or less is treated as 100% DPI.
            Return If(_currentDPIRatio <= 0, 1, _currentDPIRatio)
        End Get
    End Property

    Private ReadOnly Property ProcedureMaxWidth As Double
        Get
            ' Example: a DPI ratio of 1.25 gives 1250.
            Return 1000 * CurrentDPIRatio
        End Get
    End Property

    Private Sub ManagerProps_Click(sender As Object, e As Windows.RoutedEventArgs)
        AMABaseController.Instance.DoCommand("ManagerSettings")
        ' Marks the click handled so it does not bubble further up the visual tree.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Parameterless delegate type that lets Refresh pass a lambda to Dispatcher.BeginInvoke.
    ''' </summary>
    Public Delegate Sub Invoker()

#End Region

   
End Class

End Namespace
