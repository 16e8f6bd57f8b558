' Part of the main controller that drives navigation in the main window: choosing and switching
' the active manager procedure, deciding whether a section needs reloading, placing section views,
' building the window title and opening datamart pages in the browser. Switching goes through
' SelectManagerProcedure or SwitchToProcedure. Each stores the debtor and procedure IDs in
' AMAState, clears ProcedureDataCache, may redirect the current section, retitles the window,
' records the switch date, then refreshes views and menus through DoCommand. The ShouldRefresh and
' Can predicates take a section name and read the shared AMAState flags and keys. The datamart
' openers share BuildDatamartAuthArgument and OpenUrlInBrowser, and each still opens the bare URL
' when building the auth part fails.
Imports log4net
Imports GARTARO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Data.CS.AnalysisOfCompletedProcedure.Forms
Imports GARTARO.Common.CS
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
    Partial Public Class MainController
        Inherits AMABaseController
        Implements Interop.Datamart.IDatamartSender

#Region "Properties"

#End Region 'Properties

#Region "Public Methods"

        ''' <summary>
        ''' Acts only when the task panel is not already recorded as open. It stores the show flag
        ''' in Settings before showing the panel, so the persisted setting and the visible state
        ''' agree.
        ''' </summary>
        Private Sub ShowManagerTaskPanelIfClosed()
            If Not Settings.Instance.AManagerTaskOpened Then
                Settings.Instance.AShowManagerTaskPanel = True
                AMAState.MainForm.ShowManagerTaskPanel()
            End If
        End Sub

        Private Sub HideManagerTaskPanel()
            Settings.Instance.AShowManagerTaskPanel = False
            AMAState.MainForm.HideManagerTaskPanel()
        End Sub

        Public Sub ReloadMainForm()
            AMAState.MainForm.RefreshContent()
        End Sub


        Public Sub ResetMainForm()
            AMAState.MainForm.ResetContent()
        End Sub

        ''' <summary>
        ''' Tries the shell association first. On any exception it logs at debug level and starts
        ''' iexplore.exe with the same URL. An exception from that fallback is not caught here.
        ''' </summary>
        Private Sub OpenUrlInBrowser(ByVal url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _logger.Debug(String.Format("can not ShellExecute url ""{0}""", url), ex)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        ''' <summary>
        ''' Opens ui.php under the configured datamart link. If building the auth argument throws,
        ''' the error is logged and the URL opens without the auth query string.
        ''' </summary>
        Private Sub OpenDatamartHome()
            Dim url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
            Try
                Dim auth As String = BuildDatamartAuthArgument()
                url = String.Format("{0}?auth={1}", url, auth)
            Catch ex As Exception
                _logger.Error("can not prepare datamart url", ex)
            End Try

            OpenUrlInBrowser(url)
        End Sub

        Private Sub ShowChildDialog()
            Dim dealsDialog As New DealsForm
            dealsDialog.ShowDialog(AMAState.MainForm)
        End Sub

        ''' <summary>
        ''' Loads the current procedure and refuses to open the analysis when its own type or its
        ''' parent type matches any of the listed kinds. In that case it shows an info alert and
        ''' returns. If no row is found, the check is skipped and the form opens anyway.
        ''' </summary>
        Private Sub OpenCompletedProcedureAnalysis()
            Dim mpdsServer As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            If mpdsServer.ManagerProcedure.Count > 0 Then
                If mpdsServer.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse
                    mpdsServer.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse
                    mpdsServer.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) OrElse
                    mpdsServer.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)) OrElse
                    mpdsServer.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) OrElse
                    mpdsServer.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) OrElse
                    mpdsServer.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) OrElse
                    mpdsServer.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
                    Alert.Info(Nothing, "Данный функционал доступен только в процедурах физлиц (РИ, РД, УД)")
                    Exit Sub
                End If
            End If
            Dim mDepositBridge As New DepositBridge
            Using form As New FormAnalysisOfCompletedProcedure(mDepositBridge, CreditorClaims.WorkspaceState.CurrentManagerId, Common.g_IsProPlus)
                form.ShowDialog(AMAState.MainForm)
                ' Sends the statistic after the modal dialog returns but before the form is
                ' disposed, so it is sent once per opening, whatever the dialog result.
                DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ExpressAnalysis, Nothing)
            End Using
        End Sub

        ''' <summary>
        ''' Same URL scheme as OpenDatamartHome, with section=sl appended. The analytics action is
        ''' sent only when the auth argument was built, because it sits inside the same Try.
        ''' </summary>
        Private Sub OpenSubsistenceMinimumReference()
            Dim url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
            Try
                Dim auth As String = BuildDatamartAuthArgument()
                url = String.Format("{0}?auth={1}&section=sl", url, auth)
                GoogleAnalytics.Instance().SendAction("Прожиточный минимум", "Справочник прожиточных минимумов", "Справочник прожиточных минимумов")
            Catch ex As Exception
                _logger.Error("can not prepare datamart url", ex)
            End Try

            OpenUrlInBrowser(url)
        End Sub

        Private Sub OpenDatamartAppointments()
            Dim url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
            Try
                Dim auth As String = BuildDatamartAuthArgument()
                url = String.Format("{0}?auth={1}&section=appointments", url, auth)
            Catch ex As Exception
                _logger.Error("can not prepare datamart url", ex)
            End Try

            OpenUrlInBrowser(url)
        End Sub

        Private Sub OpenDatamartRegAppointment()
            Dim url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
            Try
                Dim auth As String = BuildDatamartAuthArgument()
                url = String.Format("{0}?auth={1}&section=reg-appointment", url, auth)
            Catch ex As Exception
                _logger.Error("can not prepare datamart url", ex)
            End Try

            OpenUrlInBrowser(url)
        End Sub

        ''' <summary>
        ''' Builds the auth value from the current license id and the default contract number. In
        ''' ProPlus mode no manager details are sent. Otherwise the current manager's row is loaded
        ''' and its name parts, registry number and INN are passed. Manager(0) raises if no manager
        ''' row exists for the current id.
        ''' </summary>
        Private Function BuildDatamartAuthArgument() As String
            Dim license_id As String = LicenseManager2.CurrentLicense.license_id
            Dim licenseKey As String = LicenseManager2.DefaultContractNumber
            Dim manager As gartaro.datamart.Client.Manager_for_auth = Nothing
            If Not Common.g_IsProPlus Then
                Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(CreditorClaims.WorkspaceState.CurrentManagerId).Manager(0)
                manager = New gartaro.datamart.Client.Manager_for_auth
                manager.name = managerRow.firstname
                manager.surname = managerRow.lastname
                manager.patronymic = managerRow.middlename
                manager.efrsb_number = managerRow.elrolor_regnum
                manager.inn = managerRow.inn
            End If
            Return gartaro.datamart.Client.PrepareUrlArgument_auth(license_id, licenseKey, manager, Nothing)
        End Function

        ''' <summary>
        ''' Проверяет, нужно ли загружать раздел
        ''' </summary>
        ''' <param name="sSectionName">имя раздела</param>
        ''' <returns>нужно ли загружать</returns>
        Protected Function ShouldRefreshCurrentSection(ByVal sSectionName As String) As Boolean
            ' True when the user moves to a different section, or during the first load. Both
            ' operands of Or are always evaluated.
            Return Me.AMAState.CurrentSection <> sSectionName Or Me.AMAState.IsFirstLoading
        End Function

        ''' <summary>
        ''' True when a procedure is selected and the registry key differs, or on the registry enter
        ''' flag, or on first load. ShouldRefreshRegistryProcedure uses the same condition.
        ''' </summary>
        Protected Function ShouldRefreshRegistrySection(ByVal sSectionName As String) As Boolean
            Return (Me.AMAState.IsProcedureSelected AndAlso Me.AMAState.RegistryClaimSectionKey <> sSectionName) _
                Or Me.AMAState.IsRegistrySectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        Protected Function ShouldRefreshMailSection(ByVal sSectionName As String) As Boolean
            Return (Me.AMAState.IsProcedureSelected AndAlso Me.AMAState.MailOutSectionKey <> sSectionName) _
                Or Me.AMAState.IsMailSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        Protected Function ShouldRefreshRegistryProcedure(ByVal sSectionName As String) As Boolean
            Return (Me.AMAState.IsProcedureSelected AndAlso Me.AMAState.RegistryClaimSectionKey <> sSectionName) _
                Or Me.AMAState.IsRegistrySectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        Protected Function ShouldRefreshRegistryCurSection(ByVal sSectionName As String) As Boolean
            Return (Me.AMAState.IsProcedureSelected AndAlso Me.AMAState.RegistryClaimCurSectionKey <> sSectionName) _
                Or Me.AMAState.IsRegistryCurSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        ''' <summary>
        ''' Keyed on IsBuilderDeptor rather than IsProcedureSelected, so for a non-builder debtor
        ''' only the enter flag or first load triggers a reload.
        ''' </summary>
        Protected Function ShouldRefreshBuildingsSection(ByVal sSectionName As String) As Boolean
            Return (Me.AMAState.IsBuilderDeptor AndAlso Me.AMAState.RegistryClaimBuildingsSectionKey <> sSectionName) _
                Or Me.AMAState.IsRegistryBuildingsSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        Protected Function ShouldRefreshMassaProcedure(ByVal sSectionName As String) As Boolean
            Return (Me.AMAState.IsProcedureSelected AndAlso Me.AMAState.MassaAllSectionKey <> sSectionName) _
                Or Me.AMAState.IsMassaSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        ''' <summary>
        ''' True when the procedure, or its parent, is one of three kinds: PropertyRealization,
        ''' DebtRestructuring or DeceasedDebtor. Returns False when no procedure row is found. The
        ''' section name is not used.
        ''' </summary>
        Protected Function IsSpecialProcedureSelected(ByVal sSectionName As String) As Boolean
            Dim dsManagerProcedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            If dsManagerProcedure.ManagerProcedure.Count = 0 Then
                Return False
            Else
                Dim procedureId = dsManagerProcedure.ManagerProcedure(0).procedure_id
                Dim proc_parent_id = dsManagerProcedure.ManagerProcedure(0).p_parent_id
                If procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse proc_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                    procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse proc_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                    procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) OrElse proc_parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Like IsSpecialProcedureSelected, but the matched set is PropertyRealization,
        ''' CompetitiveProceedingsNew and DeceasedDebtor, checked on the procedure's own ID or its
        ''' parent ID.
        ''' </summary>
        Protected Function IsPhysicalProcedureSelected(ByVal sSectionName As String) As Boolean
            Dim dsManagerProcedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            If dsManagerProcedure.ManagerProcedure.Count = 0 Then
                Return False
            Else
                Dim procedureId = dsManagerProcedure.ManagerProcedure(0).procedure_id
                Dim parentProcId = dsManagerProcedure.ManagerProcedure(0).p_parent_id
                If dsManagerProcedure.ManagerProcedure.Count = 0 Then
                    Return False
                ElseIf (procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse parentProcId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) _
                    OrElse procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse parentProcId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) _
                    OrElse procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) OrElse parentProcId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Requires a builder debtor whose procedure, or parent procedure, is one of three kinds:
        ''' CompetitiveProceedingsNew, AbsentDebtorNew or ExternalManagementNew. Every path that
        ''' returns False first shows the info alert, including when no procedure row exists.
        ''' </summary>
        Protected Function CanShowDebtorsMeeting(ByVal sSectionName As String) As Boolean
            Dim dsManagerProcedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            If dsManagerProcedure.ManagerProcedure.Count > 0 AndAlso AMAState.IsBuilderDeptor Then
                If dsManagerProcedure.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse
                dsManagerProcedure.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse
                dsManagerProcedure.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) OrElse
                dsManagerProcedure.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) OrElse
                dsManagerProcedure.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) OrElse
                     dsManagerProcedure.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then

                    Return True
                End If
            End If
            Alert.Info(Nothing, "Собрание дольщиков доступно только для процедур банкротства должников-застройщиков в КП, ОД и ВУ.")
            Return False
        End Function

        ''' <summary>
        ''' Unlike ShouldRefreshMassaProcedure, this does not require a selected procedure: any
        ''' change of the massa key reloads.
        ''' </summary>
        Protected Function ShouldRefreshMassaSection(ByVal sSectionName As String) As Boolean
            Return Me.AMAState.MassaAllSectionKey <> sSectionName Or Me.AMAState.IsMassaSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        Protected Function ShouldRefreshAccountingSection(ByVal sSectionName As String) As Boolean
            Return Me.AMAState.AccountingSummarySectionKey <> sSectionName Or Me.AMAState.IsAccountingSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        ''' <summary>
        ''' Predicate for sections with no refresh condition; the section name is ignored.
        ''' </summary>
        Protected Function AlwaysEnabled(ByVal sSectionName As String) As Boolean
            Return True
        End Function

        Protected Function ShouldRefreshCashOperations(ByVal sSectionName As String) As Boolean
            ' Because the two key comparisons are joined by Or, this is False only when both keys
            ' already equal the section name, neither flag is set, and it is not the first load.
            ' For example, with a matching registry key but a different accounting key, the result
            ' is True.
            Return Me.AMAState.RegistryClaimCurSectionKey <> sSectionName Or Me.AMAState.AccountingSummarySectionKey <> sSectionName Or Me.AMAState.IsCashOperationsSectionEnter Or Me.AMAState.IsFirstLoading
        End Function

        Protected Function ShouldRefreshNonPhysicalSection(ByVal sSectionName As String) As Boolean
            ' And binds the whole left part, so for a physical debtor the result is always False.
            Return (Me.AMAState.CurrentSection <> sSectionName Or Me.AMAState.IsFirstLoading) And Not Me.AMAState.IsPhysicalDeptor
        End Function

        ''' <summary>
        ''' For DeceasedDebtor procedures only AssemblyCreditorSection may open; any other assembly
        ''' section shows an alert and returns False. Otherwise the usual selected-procedure, key,
        ''' enter-flag and first-load rule applies.
        ''' </summary>
        Protected Function CanOpenAssemblySection(ByVal sSectionName As String) As Boolean
            If Me.IsProcedureOfType(Me.AMAState.ProcedureID, DBCommon.ManagerProcedureType.DeceasedDebtor) AndAlso sSectionName <> "AssemblyCreditorSection" Then
                Alert.Info(Me.AMAState.MainForm, "Данный вид собраний временно недоступен для процедур УД")
                Return False
            End If
            Return (Me.AMAState.IsProcedureSelected AndAlso Me.AMAState.AssemblyCreditorSectionKey <> sSectionName) _
               Or Me.AMAState.IsAssemblySectionEnter Or Me.AMAState.IsFirstLoading
        End Function


#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Replaces whatever view occupies the right bottom panel, docks the new one to fill it and
        ''' loads its data. On the first opening of manager tasks it only clears the flag and
        ''' returns, skipping the task-list collapse and the main form refresh. Later calls do both.
        ''' </summary>
        Private Sub ShowSectionControl(ByVal view As BaseContentView)
            AMAState.MainForm.pnlRightBottom.Controls.Clear()
            AMAState.MainForm.pnlRightBottom.Controls.Add(view)
            view.Dock = DockStyle.Fill
            view.LoadData()
            If Settings.Instance.IsFirstOpenManagerTasks Then
                Settings.Instance.IsFirstOpenManagerTasks = False
                Return
            End If

            AMAState.MainForm.CollapseManagerTaskList()
            Me.ReloadMainForm()
        End Sub

        ''' <summary>
        ''' Holds two entries, or three in ProPlus mode where a create-manager action is added. The
        ''' list always ends with TemplateActions.EmptyAction.
        ''' </summary>
        Private ReadOnly Property FirstManagerMenuActions() As IList
            Get
                Dim list As IList = New ArrayList
                list.Add(New Action("ManagerSettings", "Свойства управляющего"))
                If Common.g_IsProPlus Then
                    list.Add(New Action(AppCommands.Manager.Create, "Новый управляющий"))
                End If
                list.Add(TemplateMenu.TemplateActions.EmptyAction)
                Return list
            End Get
        End Property

        ''' <summary>
        ''' Concatenates the manager actions and SectionCatalog.SectionActions into one array. VB
        ''' array bounds are upper indexes, so the size is count + length - 1. For example, 3
        ''' manager actions and 5 section actions give upper bound 7, which is 8 slots, all filled
        ''' by the two loops in order.
        ''' </summary>
        Private ReadOnly Property ManagerMenuActions() As Action()
            Get
                Dim managerActions As IList = Me.FirstManagerMenuActions
                Dim totalActions(managerActions.Count + SectionCatalog.SectionActions.Length - 1) As Action
                Dim i As Integer = 0
                For Each act As Action In managerActions
                    totalActions(i) = act
                    i += 1
                Next
                For Each act As Action In SectionCatalog.SectionActions
                    totalActions(i) = act
                    i += 1
                Next
                Return totalActions
            End Get
        End Property

        ''' <summary>
        ''' установка контекста приложения автоматически на последние значения
        ''' </summary>
        Private Sub ApplyLastManagerSelection()
            ' Falls back when the last manager differs from the registered one, is empty, or the
            ' saved manager/procedure/debtor triple maps to no manager procedure. Note that
            ' GetManProcID takes procedure before debtor, while SelectManagerProcedure takes
            ' debtor before procedure.
            If Settings.Instance.ALastManager <> Settings.Instance.LastManagerRegister _
                     OrElse Settings.Instance.ALastManager = Guid.Empty _
                     OrElse ManagerProcedureBO.GetManProcID(Settings.Instance.ALastManager, Settings.Instance.ALastProcedure, Settings.Instance.ALastDeptor, Nothing) = Guid.Empty Then

                ' In ProPlus mode everything is cleared. Otherwise the last manager is kept, with
                ' no debtor or procedure selected.
                If Common.g_IsProPlus Then
                    SelectManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty, Nothing)
                Else
                    SelectManagerProcedure(Settings.Instance.ALastManager, Guid.Empty, Guid.Empty, Nothing)
                End If
            Else
                SelectManagerProcedure(Settings.Instance.ALastManager, Settings.Instance.ALastDeptor, Settings.Instance.ALastProcedure, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Reselects the current manager, debtor and procedure if they still resolve to a manager
        ''' procedure. Otherwise it clears the selection entirely.
        ''' </summary>
        Private Sub ApplyCurrentProcedureSelection()
            If ManagerProcedureBO.GetManProcID(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, Nothing) = Guid.Empty Then
                SelectManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty, Nothing)
            Else
                SelectManagerProcedure(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Without a ProPlus manager procedure, the title holds only the cached workspace title. In
        ''' ProPlus mode it loads the project group into AMAState, finds the current user's role for
        ''' it and shows the role title, or a fixed fallback text when no role matches. On an
        ''' exception the role part is dropped. Offline mode and the database location (Postgres
        ''' server, port and name, or the connected DB path) are appended in every case.
        ''' </summary>
        Private Function BuildMainFormTitle(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As String
            Dim sb As New System.Text.StringBuilder
            Dim role As ProjectGroupUserRole

            If manProcId <> Guid.Empty AndAlso Common.g_IsProPlus Then
                Try
                    AMAState.ProjectGroup = ProjectGroupController.Instance.GetByManProcId(manProcId, connection)
                    role = CreditorClaims.WorkspaceState.CurrentUser.UserRoles.FirstOrDefault(AddressOf IsCurrentProjectGroupUser)
                    Dim roleTitle As String = "Неизвестно"
                    If role IsNot Nothing Then
                        roleTitle = role.Role.Title
                    End If
                    sb.AppendFormat("Помощник арбитражного управляющего ({0} - {1} - {2})", CreditorClaims.WorkspaceState.CachedTitle, AMAState.ProjectGroup.Title, roleTitle)
                Catch ex As Exception
                    sb.AppendFormat("Помощник арбитражного управляющего ({0} - {1})", CreditorClaims.WorkspaceState.CachedTitle, AMAState.ProjectGroup.Title)
                End Try
            Else
                sb.AppendFormat("Помощник арбитражного управляющего ({0})", CreditorClaims.WorkspaceState.CachedTitle)
            End If
            If Settings.Instance.IsLocalDB Then
                sb.Append(" [Автономный режим]")
            End If
            If Settings.Instance.DBConnectionType = "PG" Then
                sb.AppendFormat(" (Postgres\{0}:{1}\{2})", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
            Else
                sb.AppendFormat(" ({0})", Settings.Instance.AConnectedDBPath)
            End If
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Returns True when the open section must be replaced by ShowAssemblySection. The first
        ''' case is the developers' assembly view while the debtor is not a builder, or while it is
        ''' a builder whose procedure is none of the three listed kinds. The second is a
        ''' DeceasedDebtor procedure whose stored assembly key is not the creditor section. For a
        ''' builder in CompetitiveProceedingsNew on that view, isDevelopersView is False.
        ''' </summary>
        Private Function ShouldReloadAssemblyView() As Boolean
            Dim isDevelopersView As Boolean
            If AMAState.CurrentSection.Equals("AssemblyDevelopers") Then
                If Not AMAState.IsBuilderDeptor OrElse
                   (AMAState.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) OrElse
                    AMAState.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse
                    AMAState.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew))) Then
                    isDevelopersView = Not AMAState.IsBuilderDeptor
                Else
                    isDevelopersView = True
                End If
            Else
                isDevelopersView = False
            End If
            Dim cCondition As Boolean
            cCondition = IsProcedureOfType(AMAState.ProcedureID, DBCommon.ManagerProcedureType.DeceasedDebtor) AndAlso AMAState.AssemblyCreditorSectionKey <> "AssemblyCreditorSection"
            Return isDevelopersView OrElse cCondition
        End Function

        ''' <summary>
        ''' True only when an auction section is open and the new procedure is neither
        ''' PropertyRealization nor CompetitiveProceedingsNew. The caller then moves the user to the
        ''' massa section.
        ''' </summary>
        Private Function ShouldReloadAuctionView() As Boolean
            If AMAState.CurrentSection.Equals("Auction") OrElse
                   AMAState.CurrentSection.Equals("Auction2") Then
                If (Not AMAState.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) AndAlso
                           Not AMAState.ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew))) Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' The IDs are assigned first because ShouldReloadAuctionView and ShouldReloadAssemblyView
        ''' read AMAState.ProcedureID. The cache is cleared before any section is redisplayed.
        ''' </summary>
        Public Sub SelectManagerProcedure(ByVal managerId As Guid, ByVal debtorId As Guid, ByVal procedureId As Guid, Optional ByVal connection As IDbConnection = Nothing)
            AMAState.DebtorID = debtorId
            AMAState.ProcedureID = procedureId

            ProcedureDataCache.Instance.ClearData()

            If ShouldReloadAuctionView() Then
                ShowMassaSection()
            End If
            If ShouldReloadAssemblyView() Then
                ShowAssemblySection()
            End If

            ' A title failure is logged and leaves ProjectGroup as Nothing, so the switch still
            ' completes.
            Try
                GAppContext.Instance.MainForm.Text = BuildMainFormTitle(AMAState.ManProcId, connection)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при получении рабочей группы процедуры по типу, АУ и должнику:\r\n{0}", ex)
                AMAState.ProjectGroup = Nothing
            End Try
            ' Failure to record the switch date is logged and does not stop the switch.
            Try
                ManagerProcedureBO.UpdateAMAProcedureSwitchDate(AMAState.ManProcId, DateTime.Now, connection)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при сохранении даты последнего переключения на процедуру.", ex)
            End Try

            ' View refresh, action menu rebuild and a final Refresh command run in this order,
            ' after the state above is set.
            RefreshProcedureViews(connection)
            RefreshActionMenu()
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Same steps as SelectManagerProcedure, but the debtor and procedure come from the stored
        ''' row for manProcId, and the title and switch date are set before the cache is cleared.
        ''' The lookup is indexed at row 0, so an unknown id raises before any state changes.
        ''' </summary>
        Public Sub SwitchToProcedure(ByVal manProcId As Guid)
            Dim dsMP As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            AMAState.DebtorID = dsMP.ManagerProcedure(0).deptor_id
            AMAState.ProcedureID = dsMP.ManagerProcedure(0).procedure_id
            Try
                GAppContext.Instance.MainForm.Text = BuildMainFormTitle(manProcId, Nothing)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при получении рабочей группы по идентфикатору процедуры: {0}\r\n{1}", manProcId, ex)
                AMAState.ProjectGroup = Nothing
            End Try
            Try
                ManagerProcedureBO.UpdateAMAProcedureSwitchDate(manProcId, DateTime.Now, Nothing)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при сохранении даты последнего переключения на процедуру.", ex)
            End Try

            ProcedureDataCache.Instance.ClearData()

            If ShouldReloadAuctionView() Then
                ShowMassaSection()
            End If
            If ShouldReloadAssemblyView() Then
                ShowAssemblySection()
            End If

            RefreshProcedureViews(Nothing)
            RefreshActionMenu()
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' During the first load, the procedure state update and the manager menu refresh are
        ''' skipped. The Refresh and UpdateActionMenu commands always run. The connection argument
        ''' is not used.
        ''' </summary>
        Private Sub RefreshProcedureViews(Optional ByVal connection As IDbConnection = Nothing)

            If Not AMAState.IsFirstLoading Then
                RunProcedureStateUpdate()
                RefreshManagerMenu()
            End If

            DoCommand("Refresh")
            DoCommand("UpdateActionMenu")
        End Sub

        ''' <summary>
        ''' The list is refilled and ProcedureChanging is raised before the cache is cleared, so the
        ''' final Refresh runs on an empty cache.
        ''' </summary>
        Private Sub FillProcedureListAndRefresh()
            DoCommand("FillProcedureList")
            DoCommand("ProcedureChanging")
            ProcedureDataCache.Instance.ClearData()
            DoCommand("Refresh")
        End Sub

        Private Sub InvokeMainFormHelper()
            LicenseManager3.MoveWorkplace()
        End Sub


        ''' <summary>
        ''' Rebuilds the activity list from scratch. The first item covers all active procedures
        ''' through the " a_done=0 " filter and empty IDs. Each procedure row adds an item labelled
        ''' "shortname: debtor name", with a filter on its procedure and debtor IDs. Closed
        ''' procedures are included only when the show-closed setting is on. If no current item
        ''' remains, the debtor and procedure IDs are reset to empty.
        ''' </summary>
        Private Sub LoadProcedureMenuItems()
            ProcedureDataCache.Instance.ClearData()
            AMAState.ActivityItems.Clear()
            AMAState.ActivityItems.Add(New HardwareIdentifier("Все активные процедуры…", CreditorClaims.WorkspaceState.CurrentManagerId, Guid.Empty, Guid.Empty, Guid.Empty, " a_done=0 "))
            Dim mpds As ManagerProcedureDS = ManagerProcedureBO.GetByManagerIdWithOpenFilter(CreditorClaims.WorkspaceState.CurrentManagerId, Not Settings.Instance.AManagerProcedureShowClosed, Nothing)
            For Each mpRow As ManagerProcedureDS.ManagerProcedureRow In mpds.ManagerProcedure
                AMAState.ActivityItems.Add(New HardwareIdentifier(String.Format("{1}: {0}", mpRow.d_name, mpRow.p_shortname), mpRow.manager_id, mpRow.deptor_id, mpRow.procedure_id, mpRow.manproc_id, String.Format(" procedure_id='{0}' and deptor_id='{1}' ", mpRow.procedure_id, mpRow.deptor_id)))
            Next
            If AMAState.CurrentActivityItem Is Nothing Then
                AMAState.DebtorID = Guid.Empty
                AMAState.ProcedureID = Guid.Empty
            End If
        End Sub

        Public Sub ShowMainFormBusy()
            AMAState.MainForm.SetBusy(True)
        End Sub

        Public Sub HideMainFormBusy()
            AMAState.MainForm.SetBusy(False)
        End Sub


        ''' <summary>
        ''' DialogResult is set before Close, so code waiting on this form sees OK.
        ''' </summary>
        Public Sub CloseMainFormWithOk()
            AMAState.MainForm.DialogResult = DialogResult.OK
            AMAState.MainForm.Close()
        End Sub

        ''' <summary>
        ''' After confirmation, auto-login is turned off and the stored password hash is cleared, so
        ''' the next login must be entered by hand. All windows are then closed and the main window
        ''' is reopened.
        ''' </summary>
        Public Sub SignOutAndReturnToLogin()
            If Alert.YesNo(AMAState.MainForm, "Вы уверены что хотите войти под другим именем?") Then
                Settings.Instance.AIsAutoLogin = False
                Settings.Instance.APasswdHash = String.Empty
                WindowManager.Instance.CloseWindows()
                OpenMainWindow()
            End If
        End Sub

        ''' <summary>
        ''' After confirmation, the admin form is shown and made the application context's main form
        ''' before the old main form is closed. AMAState is marked uninitialized, and the
        ''' startMaintenance flag is passed to the admin form.
        ''' </summary>
        Public Sub OpenMaintenanceSettings(Optional ByVal startMaintenance As Boolean = False)
            If Alert.YesNo(AMAState.MainForm, "Вы хотите перейти в режим настроек LORDATEC?") Then
                WindowManager.Instance.CloseWindows()
                Dim form As New AdminForm
                form.StartMaintenanceForm = startMaintenance
                form.Show()
                GAppContext.Instance.MainForm = form
                AMAState.IsInitialized = False
                AMAState.MainForm.Close()
            End If

        End Sub
#End Region

    End Class
End Namespace
