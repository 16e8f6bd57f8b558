' Decides which commands of the manager workspace are enabled, based on the type of the selected
' procedure, the current manager and user, and the registration status. EnabledCommand classifies
' the selected procedure through repeated IsProcedureOfType calls. It combines those classes into
' derived flags, then maps each command name to a rule. Names it does not match fall through to
' the base controller. IsProcedureOfType reads a procedure table that is loaded on first use and
' kept in an instance field, and workspace state is reached through AMAState, which reads and
' writes the view's State.
Imports OBVEVO.Common
Imports GARTARO.Common.CS
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.ProcedureDS
Imports log4net

Namespace ManagerProcedureForms

	Partial Public Class MainController
		Inherits AMABaseController
		Implements Interop.Datamart.IDatamartSender

		Public Const MaxManagerType As Integer = 11
		Private Shared _previewVersionRelease As OBVEVO.Common.VersionRelease
		Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(MainController))


		''' <summary>
		''' Procedure table that IsProcedureOfType fills on its first call and reuses on later
		''' calls, so repeated classification scans memory instead of calling ProcedureBO.GetAll
		''' again.
		''' </summary>
		Private _procedureCache As OBVEVO.Data.ProcedureDS = Nothing

		Private WithEvents xTimer As New Windows.Forms.Timer()
		''' <summary>
		''' Typed view onto the view's State; the setter writes straight back to View.State, so both
		''' sides always see the same object.
		''' </summary>
		Public Property AMAState As CreditorClaims.WorkspaceState
			Get
				' CType throws if the view's State is not an WorkspaceState.
				Return CType(Me.View.State, CreditorClaims.WorkspaceState)
			End Get
			Set(value As CreditorClaims.WorkspaceState)
				Me.View.State = value
			End Set
		End Property

		''' <summary>
		''' MyBase.New must run first so the base controller holds the view before this instance is
		''' stored in m_Inst and registered with WindowManager as the current folder.
		''' </summary>
		Public Sub New(ByVal view As IView)
			MyBase.New(view)
			m_Inst = Me
			WindowManager.Instance.SetCurrentFolder(Me)
		End Sub

		''' <summary>
		''' Checks an operation name against the current user's permissions through
		''' PermissionChecker; no procedure state is involved.
		''' </summary>
		Public Function IsCommandPermitted(ByVal operation As String) As Boolean
			Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, operation)
		End Function

		''' <summary>
		''' Returns True when the procedure, or its parent if the row is marked custom, has the Guid
		''' that DBCommon.GetGuid gives for procedureType, so a custom procedure derived from
		''' Observation counts as Observation.
		''' </summary>
		Private Function IsProcedureOfType(ByVal procedureID As Guid, ByVal procedureType As DBCommon.ManagerProcedureType) As Boolean

			Dim filter As New ProcedureIdFilter()
			' The filter carries the id into MatchesProcedure, which FirstOrDefault calls once per
			' row.
			filter._procedureId = procedureID

			' Lazy load: only the first classification in this instance touches the data layer; a
			' table loaded here is not refreshed by this method.
			If IsNothing(_procedureCache) Then
				_procedureCache = OBVEVO.Data.BO.ProcedureBO.GetAll()
			End If

			Try
				' FirstOrDefault yields Nothing when no cached row matches the id, for example a
				' procedure added after the cache was loaded.
				Dim procedureRow As OBVEVO.Data.ProcedureDS.ProcedureRow = _procedureCache.Procedure.FirstOrDefault(New Func(Of ProcedureDS.ProcedureRow, Boolean)(AddressOf filter.MatchesProcedure))

				If procedureRow IsNot Nothing AndAlso procedureRow.custom Then
					' A custom row is judged by its parent_id; its own id is never compared with
					' the type Guid.
					Return procedureRow.parent_id = OBVEVO.Data.DBCommon.GetGuid(procedureType)
				Else
					' Reached for non-custom rows and for ids absent from the cache; either way
					' the raw id itself must equal the type Guid.
					Return filter._procedureId = OBVEVO.Data.DBCommon.GetGuid(procedureType)
				End If

			Catch ex As Exception
				' Any failure during lookup or comparison is logged at error level and the method
				' falls through to return False, so a command depending on that type stays
				' disabled rather than raising.
				_logger.ErrorFormat("Ошибка при определении типа процедуры: {0}", ex)
			End Try

			Return False
		End Function

		Public Overrides Function EnabledCommand(ByVal Commands As String) As Boolean
			Dim isEnabled As Boolean = True
			Dim isImportLocked As Boolean = False
			Dim canImportCreditors As Boolean = False

			canImportCreditors = True
			Dim usePermissionCheck As Boolean = False
			' Each pair covers the old and the "New" variant of a type. Up to eleven
			' IsProcedureOfType scans run on every call, whichever command is being checked.
			Dim isObservation As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.Observation) OrElse IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.ObservationNew)
			Dim isExternalManagement As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagement) OrElse IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.ExternalManagementNew)
			Dim isCompetitiveProceedings As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedings) OrElse IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
			Dim isFinancialRecovery As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtor) OrElse IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.AbsentDebtorNew)
			Dim IsBankruptProcedure As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)
			Dim IsBankruptProcedureMarkedtoDelete As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization)
			Dim IsBankruptProcedureLiberationAU As Boolean = IsProcedureOfType(AMAState.ProcedureID, OBVEVO.Data.DBCommon.ManagerProcedureType.DeceasedDebtor)

			' IsAMA excludes Observation and DebtRestructuring; IsSimpleAMA also excludes
			' PropertyRealization. Example: a DebtRestructuring procedure gives IsAMA False, so
			' ServiceElrolorNewTradeMessage and ServiceElrolorReceivingDemand are disabled.
			Dim IsAMA As Boolean = Not isObservation AndAlso Not IsBankruptProcedure
			Dim IsSimpleAMA As Boolean = Not isObservation AndAlso Not IsBankruptProcedure AndAlso Not IsBankruptProcedureMarkedtoDelete
			' Equivalent to isExternalManagement OrElse isCompetitiveProceedings; these are the
			' only types that enable the inventory-result command.
			Dim hasInventory As Boolean = If(isExternalManagement, True, isCompetitiveProceedings)
			Dim IsAddress As Boolean = Not isObservation AndAlso Not isFinancialRecovery AndAlso Not IsBankruptProcedureMarkedtoDelete AndAlso Not IsBankruptProcedure
			Dim IsNumberAndDocument As Boolean = Not isFinancialRecovery AndAlso Not IsBankruptProcedureMarkedtoDelete AndAlso Not IsBankruptProcedure
			Dim IsCreditor As Boolean = isExternalManagement Or isCompetitiveProceedings Or IsBankruptProcedureMarkedtoDelete Or IsBankruptProcedure
			Dim IsFio As Boolean = Not isFinancialRecovery AndAlso Not isCompetitiveProceedings
			' Equivalent to true when any of ExternalManagement, Observation, PropertyRealization
			' or DebtRestructuring holds.
			Dim IsAllWithoutLiberationAUss As Boolean = If(Not isExternalManagement AndAlso Not isObservation AndAlso Not IsBankruptProcedureMarkedtoDelete, IsBankruptProcedure, True)

			Select Case Commands
				Case "ActionSection", "ContactSection"
					' Section commands delegate to helpers that receive the command name, so one
					' helper can decide for several related sections.
					isEnabled = ShouldRefreshCurrentSection(Commands)
				Case "MailInSection", "MailOutSection", "MailRegistrySection", "MailAgreementSection", "MailOrderSection", "MailOtherSection"
					isEnabled = ShouldRefreshMailSection(Commands)
				Case "RegistryClaimSection", "RegistryCreditorSection"
					isEnabled = ShouldRefreshRegistryProcedure(Commands)
				Case "RegistryClaimBuildingsSection", "RegistryCreditorBuildingsSection", "RegistryObjectBuildingsSection"
					isEnabled = ShouldRefreshBuildingsSection(Commands)
				Case "MassaAllSectionByGroup", "MassaAllSectionByList", "MassaDeptorsPropertySection"
					isEnabled = ShouldRefreshMassaProcedure(Commands)
				Case "PersonalItemList"
					isEnabled = IsSpecialProcedureSelected(Commands)
				Case "Auction", "Auction2"
					isEnabled = IsPhysicalProcedureSelected(Commands)
				Case "AccountingAllSection", "AccountingIncomeSection", "AccountingOutcomeSection", "AccountingSummarySection", "RegistryClaimCurSection", "RegistryCreditorCurSection"
					isEnabled = ShouldRefreshCashOperations(Commands)
				Case "AnalyticsCardIndex", "AnalyticsRequestHistoryWEB", "AnalyticsProfile"
					isEnabled = AlwaysEnabled(Commands)
				Case "FASection"
					isEnabled = ShouldRefreshNonPhysicalSection(Commands)
				Case "AssemblyCreditorSection", "«Перейти в раздел электронных собраний кредиторов»", "AssemblyCommitteeCreditorSection", "AssemblyWorkerSection"
					isEnabled = CanOpenAssemblySection(Commands)
				Case "AssemblyDevelopers"
					isEnabled = CanShowDebtorsMeeting(Commands)
				Case "ManagerSettings"
					' Needs a current manager; Guid.Empty means none is chosen.
					isEnabled = CreditorClaims.WorkspaceState.CurrentManagerId <> Guid.Empty
				Case AppCommands.User.ShowAll, "ServiceLicenceManager"
					' With usePermissionCheck set to False above, only the admin flag decides
					' here; the permission path would check the ShowAll operation even for
					' ServiceLicenceManager.
					If usePermissionCheck Then
						isEnabled = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AppCommands.User.ShowAll)
					Else
						isEnabled = CreditorClaims.WorkspaceState.IsAdmin
					End If
				Case "AccountTransaction1CImport"
					isEnabled = AMAState.IsProcedureSelected
				Case "Km1CImport"
					isEnabled = AMAState.IsProcedureSelected
				Case "ServiceElrolorStatementAU"
					' Requires both a selected procedure and IsAppointfoundation on the workspace
					' state.
					isEnabled = AMAState.IsProcedureSelected AndAlso AMAState.IsAppointfoundation
				Case AppMenuCommands.Import.UniversalFromExcel.MassaObject, AppMenuCommands.Import.UniversalFromExcel.MassaNDS, AppMenuCommands.Import.UniversalFromExcel.MassaCash, AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt, AppMenuCommands.Import.UniversalFromExcel.Contacts, AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome, AppMenuCommands.Import.StandartForms.MassaObject, AppMenuCommands.Import.StandartForms.Creditors
					isEnabled = Not isImportLocked
				Case "ServiceImportAssets", "ServiceImportCreditorExcel", "ServiceExportProcedure", "ServiceExportReportXML", "ServiceExportReportXMLN"
					' Guests are excluded from these import and export services even with a
					' procedure selected.
					isEnabled = (Not CreditorClaims.WorkspaceState.IsGuest) AndAlso AMAState.IsProcedureSelected
				Case "ImportFrom1CCommand"
					isEnabled = Not isImportLocked
				Case "ServiceElrolorAssembly"
					isEnabled = AMAState.IsProcedureSelected
				Case "ServiceElrolorNewDeptor"
					isEnabled = AMAState.IsDebtorProcedureSelected
				Case "ServiceElrolorNewTradeMessage"
					isEnabled = AMAState.IsDebtorProcedureSelected AndAlso IsAMA
				Case "ServiceElrolorAssemblyResult"
					isEnabled = AMAState.IsDebtorProcedureSelected
				Case "ServiceElrolorCommAssembly"
					isEnabled = AMAState.IsDebtorProcedureSelected
				Case "ServiceElrolorCommAssemblyResult"
					isEnabled = AMAState.IsDebtorProcedureSelected
				Case "ServiceElrolorWorkerAssembly"
					' Worker and later services share the base rule that a manager is set and a
					' procedure is selected, with extra type conditions added per command.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected
				Case "ServiceElrolorWorkerAssemblyResult"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected
				Case "ServiceElrolorBuilderAssembly"
					' Builder assembly commands also need IsSimpleAMA and exclude DeceasedDebtor,
					' so Observation, DebtRestructuring, PropertyRealization and DeceasedDebtor
					' procedures all disable them.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso IsSimpleAMA AndAlso Not IsBankruptProcedureLiberationAU
				Case "ServiceElrolorBuilderAssemblyResult"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso IsSimpleAMA AndAlso Not IsBankruptProcedureLiberationAU
				Case "ServiceElrolorProcedureExtension"
					' The If form gives False without a manager and IsProcedureSelected otherwise,
					' so it is the same manager-and-selection rule written differently.
					isEnabled = If(Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId, False, AMAState.IsProcedureSelected) AndAlso IsAMA
				Case "ServiceElrolorAppraiserReport"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso IsSimpleAMA AndAlso Not IsBankruptProcedureLiberationAU
				Case "ServiceElrolorDeliberateBankruptcy"
					' Passes for PropertyRealization, DebtRestructuring or DeceasedDebtor; the If
					' returns True for the first two and falls back to the DeceasedDebtor check
					' otherwise.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso If(IsBankruptProcedureMarkedtoDelete OrElse IsBankruptProcedure, True, IsBankruptProcedureLiberationAU)
				Case "ServiceElrolorFailureToApplyRulesOnExemption"
					' Narrower than the previous case: only PropertyRealization or DeceasedDebtor
					' qualify.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso If(IsBankruptProcedureMarkedtoDelete, True, IsBankruptProcedureLiberationAU)
				Case "ServiceElrolorDeclarationPersonSubsidiary"
					' IsNumberAndDocument rules out AbsentDebtor, PropertyRealization and
					' DebtRestructuring, and DeceasedDebtor is excluded separately.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso IsNumberAndDocument AndAlso Not IsBankruptProcedureLiberationAU
				Case "ServiceElrolorActPersonSubsidiary"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso IsNumberAndDocument AndAlso Not IsBankruptProcedureLiberationAU
				Case "ServiceElrolorCreditorChoiceRightSubsidiary"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso IsNumberAndDocument AndAlso Not IsBankruptProcedureLiberationAU
				Case "ServiceElrolorPropertyInventoryResult"
					isEnabled = If(Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId, False, AMAState.IsProcedureSelected) AndAlso hasInventory
				Case "ServiceElrolorCompletionOfProcedures"
					' Passes when IsCreditor holds (ExternalManagement, CompetitiveProceedings,
					' PropertyRealization or DebtRestructuring) or the procedure is
					' DeceasedDebtor.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected AndAlso If(IsCreditor, True, IsBankruptProcedureLiberationAU)
				Case "ServiceElrolorOnTerminationOfProceedings"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelected
				Case "ServiceElrolorAboutLiberationAU"
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelect
				Case "ServiceEFRSBFinalReport"
					' Excludes both AbsentDebtor variants, which set isFinancialRecovery.
					isEnabled = Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId AndAlso AMAState.IsProcedureSelect AndAlso Not isFinancialRecovery
				Case "ServiceArbitrActOfWebsite", "ServiceCourtDocuments"
					isEnabled = AMAState.IsDebtorProcedureSelected
				Case AppMenuCommands.Export.Procedure
					' Export requires a manager, a non-guest user and a selected procedure unless
					' the import lock is set.
					If isImportLocked Then
						isEnabled = False
					Else
						isEnabled = (Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId) AndAlso Not CreditorClaims.WorkspaceState.IsGuest AndAlso AMAState.IsProcedureSelected
					End If
				Case AppMenuCommands.Import.Procedure
					' Import is possible when a manager is already current or at least one manager
					' exists in storage; the second check queries ManagerBO.GetAll on each
					' evaluation.
					isEnabled = (Not Guid.Empty = CreditorClaims.WorkspaceState.CurrentManagerId) OrElse ManagerBO.GetAll(Nothing).Manager.Count > 0
				Case AppMenuCommands.Import.StandartForms.Creditors
					isEnabled = usePermissionCheck Or canImportCreditors
				Case "ServiceElrolorNewMessage"
					isEnabled = AMAState.IsProcedureSelected
				Case "ActionLog"
					' Enabled only while the licence sets no debtor limit (MaxDeptors 0).
					isEnabled = Launcher.Host.MaxDebtors = 0
				Case "ServiceElrolorReceivingDemand"
					isEnabled = AMAState.IsDebtorProcedureSelected AndAlso IsAMA
				Case "ServiceFedresursArbitralDecree"
					' IsFio rules out AbsentDebtor and CompetitiveProceedings procedures.
					isEnabled = AMAState.IsDebtorProcedureSelected AndAlso IsFio
				Case "OpenDatamart", "ServiceLivingWage"
					' Disabled only for the two pure trial statuses; every other registration
					' status enables it.
					isEnabled = CreditorClaims.WorkspaceState.GetStatusRegistred <> OBVEVO.WorkContext.StatusRegistred.PureTrial AndAlso CreditorClaims.WorkspaceState.GetStatusRegistred <> OBVEVO.WorkContext.StatusRegistred.PureTrialExpired
				Case Else
					' Unmatched commands return the base controller's answer directly, skipping
					' the isEnabled default of True.
					Return MyBase.EnabledCommand(Commands)
			End Select
			Return isEnabled
		End Function

	End Class


End Namespace
