' Holds the state of the main workspace window: the current content view and section, the selected
' debtor and procedure, and flags recording which sections have been entered. It answers
' permission and selection questions from that state. Setting DebtorID refreshes the builder and
' physical flags from the manager's debtor set, and ManProcId resolves and caches the
' manager-procedure id that ProjectGroup then loads its group from. Shared members hold the
' signed-in user and manager, which every instance uses, plus licence and version data.
' InitializeLicense must run before LegalVersion, MaxSupportDate, MaxTrialDate, IsLegalUpdate or
' GetStatusRegistred return meaningful values, because it computes them from the licence list, the
' release table and the database status.
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports OBVEVO.WorkContext

Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DB
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup

Imports UserAccessLevel = GARTARO.Domain.AccessLevel

Namespace CreditorClaims
    ''' <summary>
    ''' Passes the view straight to BaseState. MainForm, ContentView, CurrentRow and SelectedRows
    ''' all assume concrete types for that view and its content, and their casts throw when those
    ''' types do not hold.
    ''' </summary>
    Public Class WorkspaceState
        Inherits BaseState

        ''' <summary>
        ''' Backing field for ContentView. Because it is public, assigning it directly skips the
        ''' setter's step of disposing the previous content.
        ''' </summary>
        Public CurrentContent As BaseContentView
        Public IsReady As Boolean = True
        Public IsBusy As Boolean = False
        ''' <summary>
        ''' Untyped list scanned by CurrentActivityItem. That scan treats every element as a
        ''' HardwareIdentifier, so an element of any other type makes the scan throw
        ''' InvalidCastException.
        ''' </summary>
        Public ActivityItems As New ArrayList
        ''' <summary>
        ''' Each of these fields holds a fixed key string for one section. They are instance fields,
        ''' not constants, so any holder of the state can overwrite them.
        ''' </summary>
        Public ActionNameSectionKey As String = "ActionNameSection"
        Public ContactSectionKey As String = "ContactSectionByType"
        Public MailOutSectionKey As String = "MailOutSection"
        Public RegistryClaimSectionKey As String = "RegistryClaimSection"
        Public RegistryClaimCurSectionKey As String = "RegistryClaimCurSection"
        Public RegistryClaimBuildingsSectionKey As String = "RegistryClaimBuildingsSection"
        Public MassaAllSectionKey As String = "MassaAllSectionByList"
        Public AccountingSummarySectionKey As String = "AccountingSummarySection"
        Public AnalyticsProfileKey As String = "AnalyticsProfile"
        Public AssemblyCreditorSectionKey As String = "AssemblyCreditorSection"
        ''' <summary>
        ''' Holds the same text as AccountingSummarySectionKey, so both fields name the same entry.
        ''' </summary>
        Public AccountingSummaryReportKey As String = "AccountingSummarySection"
        ''' <summary>
        ''' FromDate and ToDate both start at the day the instance is created, so the range covers
        ''' that single day until a caller changes it.
        ''' </summary>
        Public FromDate As Date = Date.Today
        Public ToDate As Date = Date.Today
        ''' <summary>
        ''' Evaluated once, when the instance is constructed. An instance created on day D holds D
        ''' plus 3, and the value does not move forward if the instance lives into later days.
        ''' </summary>
        Public ReminderDate As Date = Date.Today.AddDays(3)

        ''' <summary>
        ''' Fallback that CurrentSection returns and stores whenever no section name, or an empty
        ''' one, has been set.
        ''' </summary>
        Public Const DefaultSectionName As String = "ActionSection"
        ''' <summary>
        ''' These shared fields hold one value for the whole process, not one per workspace. The
        ''' integer AccessLevel is what IsAdmin compares; it is kept apart from
        ''' CurrentUser.AccessLevel, which the other role checks read.
        ''' </summary>
        Public Shared CachedTitle As String
        Public Shared AccessLevel As Integer

        ''' <summary>
        ''' Shared signed-in user, read by every role check in this class. The non-enterprise
        ''' branches read its AccessLevel directly, so this field must be assigned before any of
        ''' those checks runs or they throw NullReferenceException.
        ''' </summary>
        Public Shared CurrentUser As GARTARO.Domain.User = Nothing
        ''' <summary>
        ''' Shared manager id. It is one of the three keys of the ManProcId cache and is passed to
        ''' the ManagerDeptors and IsAppointfoundation queries, so changing it affects every
        ''' workspace instance.
        ''' </summary>
        Public Shared CurrentManagerId As Guid = Guid.Empty

        ''' <summary>
        ''' The view given here becomes BaseState's View, which MainForm later casts.
        ''' </summary>
        Public Sub New(view As IView)
            MyBase.New(view)
        End Sub

        Public ReadOnly Property MainForm() As MainForm2
            Get
                ' DirectCast throws InvalidCastException if the view passed to the constructor is
                ' not a MainForm2.
                Return DirectCast(Me.View, MainForm2)
            End Get
        End Property

        ''' <summary>
        ''' Current content view of the workspace. The setter takes ownership of the previous
        ''' content and disposes it when a different view replaces it.
        ''' </summary>
        Public Property ContentView() As BaseContentView
            Get
                Return CurrentContent
            End Get
            Set(ByVal Value As BaseContentView)
                ' Disposes the old view only when one exists and the new value is a different
                ' object by Equals. Assigning the same instance again keeps it alive. Assigning
                ' Nothing disposes the old view, because Equals(Nothing) is false.
                If CurrentContent IsNot Nothing AndAlso Not CurrentContent.Equals(Value) Then
                    CurrentContent.Dispose()
                End If
                CurrentContent = Value
            End Set
        End Property

        Public ReadOnly Property GridContentView() As ExtGridControl
            Get
                ' Throws InvalidCastException when the current content is not an ExtGridControl,
                ' and returns Nothing when there is no content.
                Return DirectCast(Me.ContentView, ExtGridControl)
            End Get
        End Property

        Private _currentSection As String
        Public Property CurrentSection() As String
            Get
                ' In Visual Basic, Nothing compares equal to String.Empty, so both a never-set
                ' field and an explicit "" take this branch. For example, after CurrentSection =
                ' "" a read returns "ActionSection".
                If _currentSection = String.Empty Then
                    _currentSection = DefaultSectionName
                End If
                Return _currentSection
            End Get
            Set(ByVal Value As String)
                _currentSection = Value
            End Set
        End Property

        ''' <summary>
        ''' Enterprise mode delegates the check to PermissionChecker. Otherwise the result is true
        ''' only for an exact Superuser access level, with no ordering between levels.
        ''' </summary>
        Public Shared ReadOnly Property IsSuperuser() As Boolean
            Get
                If Common.g_IsEnterprise Then
                    Return PermissionChecker.IsSuperuser(CurrentUser)
                End If

                Return CurrentUser.AccessLevel = UserAccessLevel.Superuser
            End Get
        End Property

        ''' <summary>
        ''' Same two-mode rule as IsSuperuser, applied to the Leader level.
        ''' </summary>
        Public Shared ReadOnly Property IsLeader() As Boolean
            Get
                If Common.g_IsEnterprise Then
                    Return PermissionChecker.IsLeader(CurrentUser)
                End If

                Return CurrentUser.AccessLevel = UserAccessLevel.Leader
            End Get
        End Property

        ''' <summary>
        ''' In enterprise mode, each call loads the project group for the given manager-procedure id
        ''' and asks PermissionChecker whether the user manages it, so every call costs one lookup.
        ''' </summary>
        Public Shared Function IsManagerForProcess(dificationId As Guid) As Boolean
            If Common.g_IsEnterprise Then
                Dim processGroup As ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(dificationId)

                Return PermissionChecker.IsManager(CurrentUser, processGroup)
            End If

            ' Outside enterprise mode the id is ignored, and only the Leader access level counts
            ' as manager of any process.
            Return ((CurrentUser.AccessLevel = UserAccessLevel.Leader))
        End Function

        ''' <summary>
        ''' Mirrors IsManagerForProcess, asking PermissionChecker about the employer role in
        ''' enterprise mode.
        ''' </summary>
        Public Shared Function IsEmployerForProcess(dificationId As Guid) As Boolean
            If Common.g_IsEnterprise Then
                Dim processGroup As ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(dificationId)

                Return PermissionChecker.IsEmployer(CurrentUser, processGroup)
            End If

            ' Outside enterprise mode the id is ignored, and the Lawyer and Manager access levels
            ' both qualify.
            Return CurrentUser.AccessLevel = UserAccessLevel.Lawyer Or
                CurrentUser.AccessLevel = UserAccessLevel.Manager
        End Function

        ''' <summary>
        ''' In either mode the result is the same access-level comparison against
        ''' RegistratorManagerProcedures.
        ''' </summary>
        Public Shared ReadOnly Property IsGuest() As Boolean
            Get
                If Common.g_IsEnterprise Then
                End If

                Return CurrentUser.AccessLevel = UserAccessLevel.RegistratorManagerProcedures
            End Get
        End Property

        ''' <summary>
        ''' Starts as Guid.Empty, which IsProcedureSelected and IsDebtorProcedureSelected treat as
        ''' "no debtor chosen".
        ''' </summary>
        Dim _DebtorID As Guid = Guid.Empty

        ''' <summary>
        ''' Every assignment, even of the value already held, runs RefreshDeptorCara. That call
        ''' reads ManagerDeptors and may therefore fetch the debtor set.
        ''' </summary>
        Public Property DebtorID() As Guid
            Get
                Return _DebtorID
            End Get
            Set(ByVal Value As Guid)
                ' The field must be stored before the refresh, because RefreshDeptorCara looks up
                ' the row by reading DebtorID.
                _DebtorID = Value
                RefreshDeptorCara()
            End Set
        End Property

        Dim _ProcedureID As Guid = Guid.Empty

        ''' <summary>
        ''' Unlike DebtorID, this setter triggers no refresh. ManProcId detects the change on its
        ''' next read by comparing against its cached keys.
        ''' </summary>
        Public Property ProcedureID() As Guid
            Get
                Return _ProcedureID
            End Get
            Set(ByVal Value As Guid)
                _ProcedureID = Value
            End Set
        End Property


        ''' <summary>
        ''' Lazily loads the project group for the cached manager-procedure id. A value set through
        ''' the setter, or loaded once, stays until it is set again, even if the debtor or procedure
        ''' later changes.
        ''' </summary>
        Public Property ProjectGroup As ProjectGroup
            Get
                ' Reads the cache field directly rather than the ManProcId property. A group is
                ' therefore loaded only after ManProcId has been read at least once and resolved
                ' to a non-empty id.
                If IsNothing(_projectGroup) AndAlso Not _manProcIdCache = Guid.Empty Then
                    _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcIdCache)
                End If

                Return _projectGroup
            End Get
            Set(ByVal value As ProjectGroup)
                _projectGroup = value
            End Set
        End Property
        Private _projectGroup As ProjectGroup

        ''' <summary>
        ''' The id resolved by GetManProcId, followed by the manager, procedure and debtor ids it
        ''' was resolved for. All four start as Guid.Empty.
        ''' </summary>
        Private _manProcIdCache As Guid
        Private _manProcGroupCache As Guid
        Private _manProcManProcCache As Guid
        Private _manProcDebtorCache As Guid

        ''' <summary>
        ''' Cached manager-procedure id for the current manager, procedure and debtor, recomputed
        ''' only when one of those three ids differs from the ids stored at the last resolution.
        ''' </summary>
        Public ReadOnly Property ManProcId As Guid
            Get
                ' Because the key fields start as Guid.Empty, a first read while all three ids are
                ' still empty finds no difference and returns Guid.Empty without a query. Once
                ' CurrentManagerId is set, the next read differs in that key and runs
                ' GetManProcId.
                If Not CurrentManagerId = _manProcGroupCache OrElse Not ProcedureID = _manProcManProcCache OrElse Not DebtorID = _manProcDebtorCache Then
                    _manProcIdCache = GetManProcId()
                    _manProcGroupCache = CurrentManagerId
                    _manProcManProcCache = ProcedureID
                    _manProcDebtorCache = DebtorID
                End If

                Return _manProcIdCache
            End Get
        End Property

        ''' <summary>
        ''' Looks up manager-procedure rows matching the manager, procedure and debtor ids currently
        ''' held.
        ''' </summary>
        Private Function GetManProcId() As Guid
            Dim manProcDs As ManagerProcedureDS = ManagerProcedureBO.GetById(CurrentManagerId, ProcedureID, DebtorID)


            ' Only an unambiguous match counts. Zero rows, or two or more, both yield Guid.Empty,
            ' which ProjectGroup treats as "nothing to load".
            If manProcDs.ManagerProcedure.Count = 1 Then
                Return manProcDs.ManagerProcedure(0).manproc_id
            Else
                Return Guid.Empty
            End If

        End Function

        ''' <summary>
        ''' Written only by RefreshDeptorCara, so it reflects the debtor set at the last DebtorID
        ''' assignment.
        ''' </summary>
        Private _isBuilderDeptor As Boolean = False
        Public ReadOnly Property IsBuilderDeptor() As Boolean
            Get
                Return _isBuilderDeptor
            End Get
        End Property

        ''' <summary>
        ''' Same refresh rule as IsBuilderDeptor.
        ''' </summary>
        Private _isPhysicalDeptor As Boolean = False
        Public ReadOnly Property IsPhysicalDeptor() As Boolean
            Get
                Return _isPhysicalDeptor
            End Get
        End Property

        ''' <summary>
        ''' Recomputes both debtor flags from the debtor row that ManagerDeptors holds for the
        ''' current DebtorID.
        ''' </summary>
        Private Sub RefreshDeptorCara()
            Dim row As DeptorDS.DeptorRow = Me.ManagerDeptors.Deptor.FindBydeptor_id(DebtorID)

            ' When no row is found, which includes Guid.Empty and debtors outside the manager's
            ' set, both flags are reset so that values from the previously selected debtor do not
            ' carry over.
            If row Is Nothing Then
                _isBuilderDeptor = False
                _isPhysicalDeptor = False
                Return
            End If

            _isBuilderDeptor = DeptorBO.IsBuilder(row)
            _isPhysicalDeptor = DeptorBO.IsPhysical(row)
        End Sub
#Region ""
        ''' <summary>
        ''' Returns the Tag of the activity item for the current debtor and procedure. When no item
        ''' matches, it falls back to the fixed expression " a_done=0 ".
        ''' </summary>
        Public ReadOnly Property Filter() As String
            Get
                If Me.CurrentActivityItem Is Nothing Then
                    Return " a_done=0 "
                End If
                Return Me.CurrentActivityItem.Tag
            End Get
        End Property

        Public ReadOnly Property CurrentActivityItem() As HardwareIdentifier
            Get
                Dim item As HardwareIdentifier
                ' Linear scan that returns the first item whose SecondGuid is the current debtor
                ' and whose ThirdGuid is the current procedure. If several items match, the later
                ' ones are never reached. If none match, the result is Nothing.
                For Each item In ActivityItems
                    With item
                        ' And is not short-circuited here, so both comparisons run for every item.
                        If (.Identifiers.SecondGuid = Me.DebtorID And .Identifiers.ThirdGuid = Me.ProcedureID) Then
                            Return item
                        End If
                    End With
                Next
                Return Nothing
            End Get
        End Property
#End Region

        Public ReadOnly Property IsSingle() As Boolean
            Get
                ' And binds tighter than Or. The result is true when a current row exists and
                ' nothing is selected, or when exactly one row is selected. For example, no
                ' current row with one selected row gives true; a current row with two selected
                ' rows gives false.
                Return Me.CurrentRow IsNot Nothing And Me.SelectedRows.Count = 0 Or Me.SelectedRows.Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Compares the shared integer AccessLevel, not CurrentUser, against the Superuser level.
        ''' It can therefore disagree with IsSuperuser if the two sources are not kept in step.
        ''' </summary>
        Public Shared ReadOnly Property IsAdmin() As Boolean
            Get
                Return AccessLevel = UserAccessLevel.Superuser
            End Get
        End Property

        Public ReadOnly Property IsHasSelection() As Boolean
            Get
                ' Goes through SelectedRows, so it needs content whose state is a GridViewState.
                Return SelectedRows.Count > 0
            End Get
        End Property

        Public ReadOnly Property IsProcedureSelected() As Boolean
            Get
                ' Requires both ids. Compare IsProcedureSelect below: with an empty debtor and a
                ' set procedure, this returns false and IsProcedureSelect returns true.
                Return Me.DebtorID <> Guid.Empty And Me.ProcedureID <> Guid.Empty
            End Get
        End Property
        Public ReadOnly Property IsProcedureSelect() As Boolean
            Get
                ' Checks only the procedure id and ignores the debtor.
                Return Me.ProcedureID <> Guid.Empty
            End Get
        End Property
        ''' <summary>
        ''' Queries the manager-procedure rows on every read. It returns False only when the first
        ''' row's appointFoundation flag is set, and True in every other case, including when no row
        ''' exists at all.
        ''' </summary>
        Public ReadOnly Property IsAppointfoundation() As Boolean
            Get
                Dim manprocDS As ManagerProcedureDS
                manprocDS = ManagerProcedureBO.GetById(CurrentManagerId, ProcedureID, DebtorID)
                If manprocDS.ManagerProcedure.Count > 0 Then
                    If manprocDS.ManagerProcedure(0).appointFoundation = True Then
                        Return False
                    End If
                End If
                Return True
            End Get
        End Property
        Public ReadOnly Property CurrentRow() As DataRow
            Get
                ' Casts the content view's state to GridViewState. This throws
                ' InvalidCastException for non-grid content and NullReferenceException when
                ' ContentView is Nothing.
                Return DirectCast(Me.ContentView.State, GridViewState).CurrentRow
            End Get
        End Property

        Public ReadOnly Property SelectedRows() As IList
            Get
                ' Same cast and preconditions as CurrentRow. IsSingle and IsHasSelection inherit
                ' them.
                Return DirectCast(Me.ContentView.State, GridViewState).SelectedRows
            End Get
        End Property

        ''' <summary>
        ''' Public flag that forces the next ManagerDeptors read to fetch again. The getter clears
        ''' it as part of that fetch.
        ''' </summary>
        Public ManagerDeptorsStale As Boolean = False
        Dim _deptorsDS As DeptorDS
        Public ReadOnly Property ManagerDeptors() As DeptorDS
            Get
                ' Or is not short-circuited, so both conditions are evaluated. When the backing
                ' field is Nothing or the stale flag is set, the flag is cleared and the freshly
                ' fetched set is returned directly.
                If _deptorsDS Is Nothing Or ManagerDeptorsStale = True Then
                    ManagerDeptorsStale = False
                    ' Fetches the current manager's debtors. Whether closed procedures are
                    ' included follows the AManagerProcedureShowClosed setting.
                    Return DeptorBO.GetByManagerId(CurrentManagerId, Settings.Instance.AManagerProcedureShowClosed)
                End If
                Return _deptorsDS
            End Get
        End Property

        ''' <summary>
        ''' Looks up the current debtor in ManagerDeptors and returns its name, or String.Empty when
        ''' the id is empty or not found.
        ''' </summary>
        Public ReadOnly Property DebtorName() As String
            Get
                Dim deptorDR As DeptorDS.DeptorRow = Me.ManagerDeptors.Deptor.FindBydeptor_id(Me.DebtorID)

                If Not deptorDR Is Nothing Then
                    Return deptorDR.name
                End If

                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Short display name for the current debtor, built from the same lookup as DebtorName.
        ''' </summary>
        Public ReadOnly Property DebtorShortName() As String
            Get
                Dim deptorDR As DeptorDS.DeptorRow = Me.ManagerDeptors.Deptor.FindBydeptor_id(Me.DebtorID)

                If Not deptorDR Is Nothing Then
                    ' Only rows whose category equals this exact literal get the initials form.
                    ' Every other category returns the full name.
                    If deptorDR.category = "Физическое лицо" Then
                        ' Without a middle name the result is "Last F."; with one it is "Last
                        ' F.M.". For example, last name "X", first name " anna " and middle name
                        ' "b" give "X A.B.", because each name is trimmed and upper-cased before
                        ' its first character is taken.
                        If deptorDR.Ismiddle_nameNull Then
                            ' Chars(0) throws IndexOutOfRangeException when the first name is
                            ' empty or only spaces after trimming, and the middle-name branch
                            ' below has the same requirement.
                            Return String.Format("{0} {1}.", deptorDR.last_name, deptorDR.first_name.Trim.ToUpper().Chars(0))
                        Else
                            Return String.Format("{0} {1}.{2}.", deptorDR.last_name, deptorDR.first_name.Trim.ToUpper().Chars(0), deptorDR.middle_name.Trim.ToUpper().Chars(0))
                        End If
                    Else
                        Return deptorDR.name
                    End If
                End If

                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property IsProcedureDependent() As Boolean
            Get
                ' Only the section named "ContactSection" is independent of the procedure. Every
                ' other name, including the default "ActionSection", returns True.
                Select Case Me.CurrentSection
                    Case "ContactSection"
                        Return False
                    Case Else
                        Return True
                End Select
            End Get
        End Property
        Public ReadOnly Property IsCanEditDelActionTpl() As Boolean
            Get
                If Not Me.CurrentRow Is Nothing Then
                    ' CType requires the current row to be an ActionRow and throws
                    ' InvalidCastException for any other row type. A missing row returns False.
                    If CType(Me.CurrentRow, ActionDS.ActionRow).custom = True Then Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property IsCanDelProcTpl() As Boolean
            Get
                If Not Me.CurrentRow Is Nothing Then
                    ' Same pattern as IsCanEditDelActionTpl, but the current row must be a
                    ' ProcedureRow.
                    If CType(Me.CurrentRow, ProcedureDS.ProcedureRow).custom = True Then Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property IsDebtorProcedureSelected() As Boolean
            Get
                ' Same test as IsProcedureSelected: both ids must be non-empty.
                Return Me.DebtorID <> Guid.Empty And Me.ProcedureID <> Guid.Empty
            End Get
        End Property

        ''' <summary>
        ''' Starts as True and changes only when a caller assigns the property.
        ''' </summary>
        Dim _isFirstLoadingSection As Boolean = True
        Public Property IsFirstLoading() As Boolean
            Get
                Return _isFirstLoadingSection
            End Get
            Set(ByVal Value As Boolean)
                _isFirstLoadingSection = Value
            End Set
        End Property

        ''' <summary>
        ''' The section-entered flags below all start False and are plain storage; this class never
        ''' changes them itself.
        ''' </summary>
        Dim _isActionSectionEnter As Boolean
        Public Property IsActionSectionEnter() As Boolean
            Get
                Return _isActionSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isActionSectionEnter = Value
            End Set
        End Property

        Dim _isContactSectionEnter As Boolean
        Public Property IsContactSectionEnter() As Boolean
            Get
                Return _isContactSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isContactSectionEnter = Value
            End Set
        End Property

        Dim _isMailSectionEnter As Boolean
        Public Property IsMailSectionEnter() As Boolean
            Get
                Return _isMailSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isMailSectionEnter = Value
            End Set
        End Property

        Dim _isRegistrySectionEnter As Boolean
        Public Property IsRegistrySectionEnter() As Boolean
            Get
                Return _isRegistrySectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isRegistrySectionEnter = Value
            End Set
        End Property

        Dim _isRegistryCurSectionEnter As Boolean
        Public Property IsRegistryCurSectionEnter() As Boolean
            Get
                Return _isRegistryCurSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isRegistryCurSectionEnter = Value
            End Set
        End Property

        Dim _isRegistryBuildingsSectionEnter As Boolean
        Public Property IsRegistryBuildingsSectionEnter() As Boolean
            Get
                Return _isRegistryBuildingsSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isRegistryBuildingsSectionEnter = Value
            End Set
        End Property

        Dim _isMassaSectionEnter As Boolean
        Public Property IsMassaSectionEnter() As Boolean
            Get
                Return _isMassaSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isMassaSectionEnter = Value
            End Set
        End Property

        Dim _isAccountingSectionEnter As Boolean
        Public Property IsAccountingSectionEnter() As Boolean
            Get
                Return _isAccountingSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isAccountingSectionEnter = Value
            End Set
        End Property

        Dim _isCashOperationsSectionEnter As Boolean
        Public Property IsCashOperationsSectionEnter() As Boolean
            Get
                Return _isCashOperationsSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isCashOperationsSectionEnter = Value
            End Set
        End Property

        Dim _isAnalyticsSectionEnter As Boolean
        Public Property IsAnalyticsSectionEnter() As Boolean
            Get
                Return _isAnalyticsSectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isAnalyticsSectionEnter = Value
            End Set
        End Property

        Public Shared ReadOnly Property IsShowBudget() As Boolean
            Get
                ' True for every access level except RegistratorManagerProcedures, whatever the
                ' enterprise mode. It is the negation of the IsGuest comparison.
                Return Not CurrentUser.AccessLevel = UserAccessLevel.RegistratorManagerProcedures
            End Get
        End Property

        Dim _isAccessMasterDB As Boolean
        Public Property IsAccessMasterDB() As Boolean
            Get
                Return _isAccessMasterDB
            End Get
            Set(ByVal Value As Boolean)
                _isAccessMasterDB = Value
            End Set
        End Property

        Dim _isAssemblySectionEnter As Boolean
        Public Property IsAssemblySectionEnter() As Boolean
            Get
                Return _isAssemblySectionEnter
            End Get
            Set(ByVal Value As Boolean)
                _isAssemblySectionEnter = Value
            End Set
        End Property

        ''' <summary>
        ''' Public flags with fixed starting values; this class only initializes them and never
        ''' reads or writes them afterwards.
        ''' </summary>
        Public IsInitialized As Boolean = True
        Public ManagerDataIncomplete As Boolean = False
        Public MasterDbAccessChanged As Boolean = False

#Region "Edition"


        Public Shared ReadOnly Property ProductEdition() As String
            Get
                ' Returns the same constant edition name on every call.
                Return "Pro"
            End Get
        End Property


        ''' <summary>
        ''' Builds a new list on every call. Each entry pairs an application version and its release
        ''' date with a database schema version and the script name for that schema step.
        ''' CalculateLegalVersion scans the list in its written order, which is not strictly sorted
        ''' by date, and some application versions appear twice with different schema versions.
        ''' Reordering, inserting or removing entries therefore changes its results.
        ''' </summary>
        Public Shared Function GetVersionReleases() As List(Of VersionRelease)
            Return New List(Of VersionRelease) From {
                New VersionRelease(New AMAVersion("2.0.0.0"), New Date(2009, 3, 31), New AMAVersion("1.72.0"), "1.71--1.72.sql"),
                New VersionRelease(New AMAVersion("2.0.1.0"), New Date(2009, 4, 13), New AMAVersion("1.99.0"), "1.72--1.99.sql"),
                New VersionRelease(New AMAVersion("2.0.2.0"), New Date(2009, 5, 5), New AMAVersion("1.100.0"), "1.99--1.100.sql"),
                New VersionRelease(New AMAVersion("2.0.3.0"), New Date(2009, 5, 21), New AMAVersion("2.00.0"), "1.100--2.00.sql"),
                New VersionRelease(New AMAVersion("2.0.4.0"), New Date(2009, 7, 17), New AMAVersion("2.01.0"), "2.00--2.01.sql"),
                New VersionRelease(New AMAVersion("2.0.5.0"), New Date(2009, 10, 1), New AMAVersion("2.02.0"), "2.01--2.02.sql"),
                New VersionRelease(New AMAVersion("2.1.0.0"), New Date(2010, 2, 7), New AMAVersion("2.03.0"), "2.02--2.03.sql"),
                New VersionRelease(New AMAVersion("2.1.1.0"), New Date(2010, 6, 7), New AMAVersion("2.04.0"), "2.03--2.04.sql"),
                New VersionRelease(New AMAVersion("2.1.2.0"), New Date(2010, 8, 3), New AMAVersion("2.05.0"), "2.04--2.05.sql"),
                New VersionRelease(New AMAVersion("2.2.0.0"), New Date(2010, 10, 11), New AMAVersion("2.06.0"), "2.05--2.06.sql"),
                New VersionRelease(New AMAVersion("2.2.1.0"), New Date(2010, 12, 13), New AMAVersion("2.07.0"), "2.06--2.07.sql"),
                New VersionRelease(New AMAVersion("2.2.2.0"), New Date(2011, 3, 10), New AMAVersion("2.08.0"), "2.07--2.08.sql"),
                New VersionRelease(New AMAVersion("2.2.11.0"), New Date(2011, 3, 11), New AMAVersion("2.09.0"), "2.08--2.09.sql"),
                New VersionRelease(New AMAVersion("2.2.12.0"), New Date(2011, 3, 17), New AMAVersion("2.10.0"), "2.09--2.10.sql"),
                New VersionRelease(New AMAVersion("2.2.13.0"), New Date(2011, 3, 24), New AMAVersion("2.11.0"), "2.10--2.11.sql"),
                New VersionRelease(New AMAVersion("2.2.14.0"), New Date(2011, 3, 31), New AMAVersion("2.12.0"), "2.11--2.12.sql"),
                New VersionRelease(New AMAVersion("2.2.15.0"), New Date(2011, 4, 7), New AMAVersion("2.13.0"), "2.12--2.13.sql"),
                New VersionRelease(New AMAVersion("2.2.16.0"), New Date(2011, 4, 14), New AMAVersion("2.14.0"), "2.13--2.14.sql"),
                New VersionRelease(New AMAVersion("2.2.17.0"), New Date(2011, 4, 21), New AMAVersion("2.15.0"), "2.14--2.15.sql"),
                New VersionRelease(New AMAVersion("2.2.18.0"), New Date(2011, 4, 28), New AMAVersion("2.15.0"), "2.14--2.15.sql"),
                New VersionRelease(New AMAVersion("2.3.0.0"), New Date(2011, 5, 5), New AMAVersion("2.15.0"), "2.14--2.15.sql"),
                New VersionRelease(New AMAVersion("2.3.0.1"), New Date(2011, 5, 12), New AMAVersion("2.15.0"), "2.14--2.15.sql"),
                New VersionRelease(New AMAVersion("2.3.11.0"), New Date(2011, 5, 19), New AMAVersion("2.16.0"), "2.15--2.16.sql"),
                New VersionRelease(New AMAVersion("2.3.12.0"), New Date(2011, 5, 26), New AMAVersion("2.17.0"), "2.16--2.17.sql"),
                New VersionRelease(New AMAVersion("2.4.0.0"), New Date(2011, 6, 2), New AMAVersion("2.18.0"), "2.17--2.18.sql"),
                New VersionRelease(New AMAVersion("2.4.0.1"), New Date(2011, 6, 9), New AMAVersion("2.18.0"), "2.17--2.18.sql"),
                New VersionRelease(New AMAVersion("2.4.0.11"), New Date(2011, 9, 15), New AMAVersion("2.19.0"), "2.18--2.19.sql"),
                New VersionRelease(New AMAVersion("2.4.0.12"), New Date(2011, 9, 22), New AMAVersion("2.20.0"), "2.19--2.20.sql"),
                New VersionRelease(New AMAVersion("2.4.1.0"), New Date(2011, 9, 29), New AMAVersion("2.21.0"), "2.20--2.21.sql"),
                New VersionRelease(New AMAVersion("2.4.11.0"), New Date(2011, 11, 14), New AMAVersion("2.22.0"), "2.21--2.22.sql"),
                New VersionRelease(New AMAVersion("2.4.12.0"), New Date(2011, 12, 8), New AMAVersion("2.23.0"), "2.22--2.23.sql"),
                New VersionRelease(New AMAVersion("2.4.13.0"), New Date(2011, 12, 15), New AMAVersion("2.24.0"), "2.23--2.24.sql"),
                New VersionRelease(New AMAVersion("2.4.14.0"), New Date(2011, 12, 22), New AMAVersion("2.25.0"), "2.24--2.25.sql"),
                New VersionRelease(New AMAVersion("2.4.15.0"), New Date(2011, 12, 22), New AMAVersion("2.26.0"), "2.25--2.26.sql"),
                New VersionRelease(New AMAVersion("2.5.0.0"), New Date(2012, 1, 12), New AMAVersion("2.26.0"), "2.25--2.26.sql"),
                New VersionRelease(New AMAVersion("2.5.0.1"), New Date(2012, 2, 13), New AMAVersion("2.26.0"), "2.25--2.26.sql"),
                New VersionRelease(New AMAVersion("2.5.0.2"), New Date(2012, 4, 6), New AMAVersion("2.26.0"), "2.25--2.26.sql"),
                New VersionRelease(New AMAVersion("2.5.11.0"), New Date(2012, 4, 9), New AMAVersion("2.27.0"), "2.26--2.27.sql"),
                New VersionRelease(New AMAVersion("2.5.12.0"), New Date(2012, 4, 19), New AMAVersion("2.28.0"), "2.27--2.28.sql"),
                New VersionRelease(New AMAVersion("2.5.13.0"), New Date(2012, 4, 26), New AMAVersion("2.29.0"), "2.28--2.29.sql"),
                New VersionRelease(New AMAVersion("2.5.14.0"), New Date(2012, 5, 3), New AMAVersion("2.29.0"), "2.28--2.29.sql"),
                New VersionRelease(New AMAVersion("2.5.15.0"), New Date(2012, 5, 10), New AMAVersion("2.30.0"), "2.29--2.30.sql"),
                New VersionRelease(New AMAVersion("2.5.16.0"), New Date(2012, 5, 17), New AMAVersion("2.31.0"), "2.30--2.31.sql"),
                New VersionRelease(New AMAVersion("2.6.0.0"), New Date(2012, 5, 24), New AMAVersion("2.31.0"), "2.30--2.31.sql"),
                New VersionRelease(New AMAVersion("2.6.0.1"), New Date(2012, 5, 31), New AMAVersion("2.31.0"), "2.30--2.31.sql"),
                New VersionRelease(New AMAVersion("2.6.11.0"), New Date(2012, 9, 20), New AMAVersion("2.32.0"), "2.31--2.32.sql"),
                New VersionRelease(New AMAVersion("2.6.12.0"), New Date(2012, 9, 27), New AMAVersion("2.32.0"), "2.31--2.32.sql"),
                New VersionRelease(New AMAVersion("2.6.13.0"), New Date(2012, 10, 4), New AMAVersion("2.33.0"), "2.32--2.33.sql"),
                New VersionRelease(New AMAVersion("2.6.14.0"), New Date(2012, 10, 11), New AMAVersion("2.33.0"), "2.32--2.33.sql"),
                New VersionRelease(New AMAVersion("2.6.15.0"), New Date(2012, 10, 18), New AMAVersion("2.34.0"), "2.33--2.34.sql"),
                New VersionRelease(New AMAVersion("2.6.16.0"), New Date(2012, 10, 25), New AMAVersion("2.35.0"), "2.34--2.35.sql"),
                New VersionRelease(New AMAVersion("2.6.17.0"), New Date(2012, 11, 1), New AMAVersion("2.36.0"), "2.35--2.36.sql"),
                New VersionRelease(New AMAVersion("2.6.18.0"), New Date(2012, 11, 8), New AMAVersion("2.37.0"), "2.36--2.37.sql"),
                New VersionRelease(New AMAVersion("2.6.19.0"), New Date(2012, 11, 15), New AMAVersion("2.38.0"), "2.37--2.38.sql"),
                New VersionRelease(New AMAVersion("2.6.20.0"), New Date(2012, 11, 22), New AMAVersion("2.39.0"), "2.38--2.39.sql"),
                New VersionRelease(New AMAVersion("2.7.0.0"), New Date(2012, 11, 30), New AMAVersion("2.39.0"), "2.38--2.39.sql"),
                New VersionRelease(New AMAVersion("2.7.0.1"), New Date(2012, 11, 30), New AMAVersion("2.39.0"), "2.38--2.39.sql"),
                New VersionRelease(New AMAVersion("2.7.0.2"), New Date(2012, 11, 30), New AMAVersion("2.39.0"), "2.38--2.39.sql"),
                New VersionRelease(New AMAVersion("2.7.0.3"), New Date(2012, 11, 30), New AMAVersion("2.39.0"), "2.38--2.39.sql"),
                New VersionRelease(New AMAVersion("2.7.0.11"), New Date(2013, 3, 21), New AMAVersion("2.40.0"), "2.39--2.40.sql"),
                New VersionRelease(New AMAVersion("2.7.0.12"), New Date(2013, 4, 4), New AMAVersion("2.41.0"), "2.40--2.41.sql"),
                New VersionRelease(New AMAVersion("2.7.0.13"), New Date(2013, 4, 18), New AMAVersion("2.42.0"), "2.41--2.42.sql"),
                New VersionRelease(New AMAVersion("2.7.1.0"), New Date(2013, 4, 24), New AMAVersion("2.42.0"), "2.41--2.42.sql"),
                New VersionRelease(New AMAVersion("2.7.11.0"), New Date(2013, 4, 24), New AMAVersion("2.43.0"), "2.42--2.43.sql"),
                New VersionRelease(New AMAVersion("2.7.12.0"), New Date(2013, 5, 30), New AMAVersion("2.44.0"), "2.43--2.44.sql"),
                New VersionRelease(New AMAVersion("2.8.0.0"), New Date(2013, 6, 4), New AMAVersion("2.44.0"), "2.43--2.44.sql"),
                New VersionRelease(New AMAVersion("2.8.0.1"), New Date(2013, 6, 4), New AMAVersion("2.44.0"), "2.43--2.44.sql"),
                New VersionRelease(New AMAVersion("2.8.0.2"), New Date(2013, 6, 4), New AMAVersion("2.44.0"), "2.43--2.44.sql"),
                New VersionRelease(New AMAVersion("2.8.0.3"), New Date(2013, 6, 4), New AMAVersion("2.44.0"), "2.43--2.44.sql"),
                New VersionRelease(New AMAVersion("2.8.0.4"), New Date(2013, 8, 1), New AMAVersion("2.44.1"), "2.44--2.44.1.sql"),
                New VersionRelease(New AMAVersion("2.8.1.0"), New Date(2013, 10, 15), New AMAVersion("2.44.2"), "2.44.1--2.44.2.sql"),
                New VersionRelease(New AMAVersion("2.8.0.11"), New Date(2013, 7, 25), New AMAVersion("2.45.0"), "2.44.2--2.45.sql"),
                New VersionRelease(New AMAVersion("2.8.12.0"), New Date(2013, 9, 23), New AMAVersion("2.46.0"), "2.45--2.46.sql"),
                New VersionRelease(New AMAVersion("2.8.13.0"), New Date(2013, 10, 1), New AMAVersion("2.47.0"), "2.46--2.47.sql"),
                New VersionRelease(New AMAVersion("2.8.14.0"), New Date(2013, 10, 18), New AMAVersion("2.48.0"), "2.47--2.48.sql"),
                New VersionRelease(New AMAVersion("2.8.15.0"), New Date(2013, 10, 28), New AMAVersion("2.49.0"), "2.48--2.49.sql"),
                New VersionRelease(New AMAVersion("3.0.0.0"), New Date(2013, 11, 5), New AMAVersion("2.49.0"), "2.48--2.49.sql"),
                New VersionRelease(New AMAVersion("3.0.0.1"), New Date(2013, 11, 5), New AMAVersion("2.49.1"), "2.49--2.49.1.sql"),
                New VersionRelease(New AMAVersion("3.0.1.0"), New Date(2013, 11, 18), New AMAVersion("2.50.0"), "2.49.1--2.50.sql"),
                New VersionRelease(New AMAVersion("3.0.1.1"), New Date(2013, 11, 18), New AMAVersion("2.50.0"), "2.49.1--2.50.sql"),
                New VersionRelease(New AMAVersion("3.0.2.0"), New Date(2013, 12, 9), New AMAVersion("2.50.0"), "2.49.1--2.50.sql"),
                New VersionRelease(New AMAVersion("3.0.3.0"), New Date(2013, 12, 23), New AMAVersion("2.51.0"), "2.50--2.51.sql"),
                New VersionRelease(New AMAVersion("3.0.4.0"), New Date(2014, 1, 16), New AMAVersion("2.51.0"), "2.50--2.51.sql"),
                New VersionRelease(New AMAVersion("3.0.5.0"), New Date(2014, 1, 31), New AMAVersion("2.51.0"), "2.50--2.51.sql"),
                New VersionRelease(New AMAVersion("3.0.6.0"), New Date(2014, 2, 20), New AMAVersion("2.51.0"), "2.50--2.51.sql"),
                New VersionRelease(New AMAVersion("3.0.11.0"), New Date(2013, 12, 9), New AMAVersion("2.60.0"), "2.51--2.60.sql"),
                New VersionRelease(New AMAVersion("3.0.12.0"), New Date(2014, 2, 6), New AMAVersion("2.60.0"), "2.51--2.60.sql"),
                New VersionRelease(New AMAVersion("3.0.13.0"), New Date(2014, 3, 7), New AMAVersion("2.61.0"), "2.60--2.61.sql"),
                New VersionRelease(New AMAVersion("3.1.0.0"), New Date(2014, 3, 31), New AMAVersion("2.61.0"), "2.60--2.61.sql"),
                New VersionRelease(New AMAVersion("3.1.11.0"), New Date(2014, 5, 31), New AMAVersion("2.62.0"), "2.61--2.62.sql"),
                New VersionRelease(New AMAVersion("3.1.12.0"), New Date(2014, 6, 5), New AMAVersion("2.62.1"), "2.62--2.62.1.sql"),
                New VersionRelease(New AMAVersion("3.1.13.0"), New Date(2014, 6, 26), New AMAVersion("2.62.2"), "2.62.1--2.62.2.sql"),
                New VersionRelease(New AMAVersion("3.2.0.0"), New Date(2014, 7, 22), New AMAVersion("2.62.2"), "2.62.1--2.62.2.sql"),
                New VersionRelease(New AMAVersion("3.2.0.0"), New Date(2014, 7, 31), New AMAVersion("2.63"), "2.62.2--2.63.sql"),
                New VersionRelease(New AMAVersion("3.3.0.1"), New Date(2014, 10, 21), New AMAVersion("2.63"), "2.62.2--2.63.sql"),
                New VersionRelease(New AMAVersion("3.3.0.2"), New Date(2014, 10, 21), New AMAVersion("2.63"), "2.62.2--2.63.sql"),
                New VersionRelease(New AMAVersion("3.4.0.0"), New Date(2014, 12, 11), New AMAVersion("2.64"), "2.63--2.64.sql"),
                New VersionRelease(New AMAVersion("3.4.0.1"), New Date(2014, 12, 25), New AMAVersion("2.65.0"), "2.64--2.65.sql"),
                New VersionRelease(New AMAVersion("3.5.0.0"), New Date(2015, 3, 12), New AMAVersion("2.66.0"), "2.65--2.66.sql"),
                New VersionRelease(New AMAVersion("3.5.0.1"), New Date(2015, 3, 27), New AMAVersion("2.67.0"), "2.66--2.67.sql"),
                New VersionRelease(New AMAVersion("3.6.0.0"), New Date(2015, 6, 4), New AMAVersion("2.68.0"), "2.67--2.68.sql"),
                New VersionRelease(New AMAVersion("3.7.0.0"), New Date(2015, 10, 2), New AMAVersion("2.69.0"), "2.68--2.69.sql"),
                New VersionRelease(New AMAVersion("3.7.0.2"), New Date(2015, 10, 10), New AMAVersion("2.70.0"), "2.69--2.70.sql"),
                New VersionRelease(New AMAVersion("3.8.0.0"), New Date(2015, 12, 14), New AMAVersion("2.71.0"), "2.70--2.71.sql"),
                New VersionRelease(New AMAVersion("3.8.0.1"), New Date(2015, 12, 28), New AMAVersion("2.72.0"), "2.71--2.72.sql"),
                New VersionRelease(New AMAVersion("3.9.0.0"), New Date(2016, 6, 1), New AMAVersion("2.73.1"), "2.72--2.73.1.sql"),
                New VersionRelease(New AMAVersion("3.9.0.0"), New Date(2016, 6, 1), New AMAVersion("2.73.2"), "2.73.1--2.73.2.sql"),
                New VersionRelease(New AMAVersion("3.9.0.1"), New Date(2016, 6, 17), New AMAVersion("2.74"), "2.73.2--2.74.sql"),
                New VersionRelease(New AMAVersion("3.9.0.2"), New Date(2016, 7, 5), New AMAVersion("2.74.1"), "2.74--2.74.1.sql"),
                New VersionRelease(New AMAVersion("3.9.0.3"), New Date(2016, 8, 4), New AMAVersion("2.74.2"), "2.74.1--2.74.2.sql"),
                New VersionRelease(New AMAVersion("3.9.1.0"), New Date(2016, 7, 5), New AMAVersion("2.75"), "2.74.2--2.75.sql"),
                New VersionRelease(New AMAVersion("3.9.1.0"), New Date(2016, 7, 5), New AMAVersion("2.75.1"), "2.75--2.75.1.sql"),
                New VersionRelease(New AMAVersion("3.9.1.1"), New Date(2016, 7, 5), New AMAVersion("2.75.1"), "2.75--2.75.1.sql"),
                New VersionRelease(New AMAVersion("3.9.1.2"), New Date(2016, 7, 5), New AMAVersion("2.75.1"), "2.75--2.75.1.sql"),
                New VersionRelease(New AMAVersion("3.9.1.3"), New Date(2016, 7, 5), New AMAVersion("2.75.1"), "2.75--2.75.1.sql"),
                New VersionRelease(New AMAVersion("3.9.2.0"), New Date(2016, 12, 19), New AMAVersion("2.76"), "2.75.1--2.76.sql"),
                New VersionRelease(New AMAVersion("3.9.2.1"), New Date(2016, 12, 19), New AMAVersion("2.76.1"), "2.76--2.76.1.sql"),
                New VersionRelease(New AMAVersion("3.9.2.2"), New Date(2017, 3, 22), New AMAVersion("2.76.1"), "2.76--2.76.1.sql"),
                New VersionRelease(New AMAVersion("3.9.3.0"), New Date(2017, 3, 29), New AMAVersion("2.76.2"), "2.76.1--2.76.2.sql"),
                New VersionRelease(New AMAVersion("3.9.3.0"), New Date(2017, 3, 29), New AMAVersion("2.76.3"), "2.76.2--2.76.3.sql"),
                New VersionRelease(New AMAVersion("3.9.3.1"), New Date(2017, 4, 21), New AMAVersion("2.77"), "2.76.3--2.77.sql"),
                New VersionRelease(New AMAVersion("3.9.4.0"), New Date(2017, 6, 29), New AMAVersion("3.94"), "2.77--3.94.sql"),
                New VersionRelease(New AMAVersion("3.9.4.1"), New Date(2017, 7, 17), New AMAVersion("3.94.1"), "3.94--3.94.1.sql"),
                New VersionRelease(New AMAVersion("3.9.4.2"), New Date(2017, 7, 21), New AMAVersion("3.94.1"), "3.94--3.94.1.sql"),
                New VersionRelease(New AMAVersion("3.9.5.0"), New Date(2017, 9, 19), New AMAVersion("3.95"), "3.94.1--3.95.sql"),
                New VersionRelease(New AMAVersion("3.9.5.0"), New Date(2017, 9, 19), New AMAVersion("3.95.0"), "3.95--3.95.0.sql"),
                New VersionRelease(New AMAVersion("3.9.5.1"), New Date(2017, 10, 2), New AMAVersion("3.95.1"), "3.95.0--3.95.1.sql"),
                New VersionRelease(New AMAVersion("3.9.6.0"), New Date(2017, 12, 18), New AMAVersion("3.96"), "3.95.1--3.96.sql"),
                New VersionRelease(New AMAVersion("3.9.6.1"), New Date(2017, 12, 20), New AMAVersion("3.96.1"), "3.96--3.96.1.sql"),
                New VersionRelease(New AMAVersion("3.9.6.2"), New Date(2017, 12, 29), New AMAVersion("3.96.2"), "3.96.1--3.96.2.sql"),
                New VersionRelease(New AMAVersion("3.9.6.3"), New Date(2018, 2, 13), New AMAVersion("3.96.3"), "3.96.2--3.96.3.sql"),
                New VersionRelease(New AMAVersion("3.9.7.0"), New Date(2018, 2, 13), New AMAVersion("3.97.0"), "3.96.3--3.97.0.sql"),
                New VersionRelease(New AMAVersion("3.9.7.1"), New Date(2018, 2, 13), New AMAVersion("3.97.1"), "3.97.0--3.97.1.sql"),
                New VersionRelease(New AMAVersion("3.9.7.2"), New Date(2018, 4, 17), New AMAVersion("3.97.2"), "3.97.1--3.97.2.sql"),
                New VersionRelease(New AMAVersion("3.9.8.0"), New Date(2018, 6, 25), New AMAVersion("3.98.0"), "3.97.2--3.98.0.sql"),
                New VersionRelease(New AMAVersion("3.9.8.1"), New Date(2018, 6, 27), New AMAVersion("3.98.1"), "3.98.0--3.98.1.sql"),
                New VersionRelease(New AMAVersion("3.9.8.2"), New Date(2018, 6, 27), New AMAVersion("3.98.2"), "3.98.1--3.98.2.sql"),
                New VersionRelease(New AMAVersion("3.9.9.0"), New Date(2018, 9, 18), New AMAVersion("3.99.0"), "3.98.2--3.99.0.sql"),
                New VersionRelease(New AMAVersion("3.9.9.0"), New Date(2018, 9, 18), New AMAVersion("3.99.1"), "3.99.0--3.99.1.sql"),
                New VersionRelease(New AMAVersion("3.9.9.1"), New Date(2018, 9, 18), New AMAVersion("3.99.2"), "3.99.1--3.99.2.sql"),
                New VersionRelease(New AMAVersion("3.9.9.2"), New Date(2018, 10, 10), New AMAVersion("3.99.3"), "3.99.2--3.99.3.sql"),
                New VersionRelease(New AMAVersion("3.9.9.3"), New Date(2018, 10, 26), New AMAVersion("3.99.4"), "3.99.3--3.99.4.sql"),
                New VersionRelease(New AMAVersion("3.10.0.0"), New Date(2018, 12, 18), New AMAVersion("3.100"), "3.99.4--3.100.sql"),
                New VersionRelease(New AMAVersion("3.10.0.1"), New Date(2018, 12, 28), New AMAVersion("3.100.1"), "3.100--3.100.1.sql"),
                New VersionRelease(New AMAVersion("3.10.0.2"), New Date(2019, 2, 22), New AMAVersion("3.100.2"), "3.100.1--3.100.2.sql"),
                New VersionRelease(New AMAVersion("3.11.0.0"), New Date(2019, 3, 19), New AMAVersion("3.110"), "3.100.2--3.110.sql"),
                New VersionRelease(New AMAVersion("3.11.0.1"), New Date(2019, 3, 21), New AMAVersion("3.110.1"), "3.110--3.110.1.sql"),
                New VersionRelease(New AMAVersion("3.11.0.2"), New Date(2019, 4, 22), New AMAVersion("3.110.2"), "3.110.1--3.110.2.sql"),
                New VersionRelease(New AMAVersion("3.12.0.0"), New Date(2019, 6, 17), New AMAVersion("3.120"), "3.110.2--3.120.sql"),
                New VersionRelease(New AMAVersion("3.12.0.1"), New Date(2019, 7, 8), New AMAVersion("3.120.1"), "3.120--3.120.1.sql"),
                New VersionRelease(New AMAVersion("3.13.0.0"), New Date(2019, 9, 17), New AMAVersion("3.130"), "3.120.1--3.130.sql"),
                New VersionRelease(New AMAVersion("3.13.0.1"), New Date(2019, 9, 20), New AMAVersion("3.130.1"), "3.130--3.130.1.sql"),
                New VersionRelease(New AMAVersion("3.13.0.2"), New Date(2019, 10, 11), New AMAVersion("3.130.2"), "3.130.1--3.130.2.sql"),
                New VersionRelease(New AMAVersion("3.13.0.3"), New Date(2019, 10, 25), New AMAVersion("3.130.3"), "3.130.2--3.130.3.sql"),
                New VersionRelease(New AMAVersion("3.14.0.0"), New Date(2019, 12, 17), New AMAVersion("3.140"), "3.130.3--3.140.sql"),
                New VersionRelease(New AMAVersion("3.14.0.0"), New Date(2019, 12, 17), New AMAVersion("3.140.0"), "3.140--3.140.0.sql"),
                New VersionRelease(New AMAVersion("3.14.0.1"), New Date(2020, 1, 15), New AMAVersion("3.140.1"), "3.140.0--3.140.1.sql"),
                New VersionRelease(New AMAVersion("3.15.0.0"), New Date(2020, 3, 17), New AMAVersion("3.150"), "3.140.1--3.150.sql"),
                New VersionRelease(New AMAVersion("3.15.0.0"), New Date(2020, 3, 17), New AMAVersion("3.150.0"), "3.150--3.150.0.sql"),
                New VersionRelease(New AMAVersion("3.15.0.1"), New Date(2020, 4, 17), New AMAVersion("3.150.1"), "3.150.0--3.150.1.sql"),
                New VersionRelease(New AMAVersion("3.16.0.0"), New Date(2020, 6, 16), New AMAVersion("3.160"), "3.150.1--3.160.sql"),
                New VersionRelease(New AMAVersion("3.16.0.0"), New Date(2020, 6, 16), New AMAVersion("3.160.0"), "3.160--3.160.0.sql"),
                New VersionRelease(New AMAVersion("3.17.0.0"), New Date(2020, 9, 15), New AMAVersion("3.170"), "3.160.0--3.170.sql"),
                New VersionRelease(New AMAVersion("3.17.0.1"), New Date(2020, 9, 17), New AMAVersion("3.170.1"), "3.170--3.170.1.sql"),
                New VersionRelease(New AMAVersion("3.17.0.2"), New Date(2020, 9, 28), New AMAVersion("3.170.2"), "3.170.1--3.170.2.sql"),
                New VersionRelease(New AMAVersion("3.18.0.0"), New Date(2020, 12, 15), New AMAVersion("3.180"), "3.170.2--3.180.sql"),
                New VersionRelease(New AMAVersion("3.18.0.1"), New Date(2020, 12, 24), New AMAVersion("3.180.1"), "3.180--3.180.1.sql"),
                New VersionRelease(New AMAVersion("3.19.0.0"), New Date(2021, 3, 16), New AMAVersion("3.190"), "3.180.1--3.190.sql"),
                New VersionRelease(New AMAVersion("3.19.0.1"), New Date(2021, 3, 26), New AMAVersion("3.190.1"), "3.190--3.190.1.sql"),
                New VersionRelease(New AMAVersion("3.20.0.0"), New Date(2021, 6, 16), New AMAVersion("3.200"), "3.190.1--3.200.sql"),
                New VersionRelease(New AMAVersion("3.20.0.1"), New Date(2021, 6, 29), New AMAVersion("3.200.1"), "3.200--3.200.1.sql"),
                New VersionRelease(New AMAVersion("3.21.0.0"), New Date(2021, 9, 14), New AMAVersion("3.210"), "3.200.1--3.210.sql"),
                New VersionRelease(New AMAVersion("3.21.0.0"), New Date(2021, 9, 14), New AMAVersion("3.210.0"), "3.210--3.210.0.sql"),
                New VersionRelease(New AMAVersion("3.21.0.1"), New Date(2021, 9, 14), New AMAVersion("3.210.0"), "3.210--3.210.0.sql"),
                New VersionRelease(New AMAVersion("3.21.0.2"), New Date(2021, 9, 20), New AMAVersion("3.210.0"), "3.210--3.210.0.sql"),
                New VersionRelease(New AMAVersion("3.21.0.3"), New Date(2021, 9, 27), New AMAVersion("3.210.3"), "3.210.0--3.210.3.sql"),
                New VersionRelease(New AMAVersion("3.21.0.4"), New Date(2021, 11, 15), New AMAVersion("3.210.4"), "3.210.3--3.210.4.sql"),
                New VersionRelease(New AMAVersion("3.22.0.0"), New Date(2021, 12, 15), New AMAVersion("3.220"), "3.210.4--3.220.sql"),
                New VersionRelease(New AMAVersion("3.22.0.1"), New Date(2021, 12, 23), New AMAVersion("3.220.1"), "3.220--3.220.1.sql"),
                New VersionRelease(New AMAVersion("3.22.0.2"), New Date(2022, 1, 25), New AMAVersion("3.220.2"), "3.220.1--3.220.2.sql"),
                New VersionRelease(New AMAVersion("3.23.0.0"), New Date(2022, 3, 16), New AMAVersion("3.230"), "3.220.2--3.230.sql"),
                New VersionRelease(New AMAVersion("3.23.0.1"), New Date(2022, 3, 28), New AMAVersion("3.230.1"), "3.230--3.230.1.sql"),
                New VersionRelease(New AMAVersion("3.24.0.0"), New Date(2022, 6, 15), New AMAVersion("3.240"), "3.230.1--3.240.sql"),
                New VersionRelease(New AMAVersion("3.25.0.0"), New Date(2022, 9, 13), New AMAVersion("3.250"), "3.240--3.250.sql"),
                New VersionRelease(New AMAVersion("3.25.0.1"), New Date(2022, 9, 21), New AMAVersion("3.250.1"), "3.250--3.250.1.sql"),
                New VersionRelease(New AMAVersion("3.26.0.0"), New Date(2022, 12, 13), New AMAVersion("3.260"), "3.250.1--3.260.sql"),
                New VersionRelease(New AMAVersion("3.26.0.1"), New Date(2022, 12, 29), New AMAVersion("3.260.1"), "3.260--3.260.1.sql"),
                New VersionRelease(New AMAVersion("3.27.0.0"), New Date(2023, 3, 14), New AMAVersion("3.270"), "3.260.1--3.270.sql"),
                New VersionRelease(New AMAVersion("3.27.0.1"), New Date(2023, 3, 22), New AMAVersion("3.270.1"), "3.270--3.270.1.sql"),
                New VersionRelease(New AMAVersion("3.27.0.2"), New Date(2023, 4, 21), New AMAVersion("3.270.2"), "3.270.1--3.270.2.sql"),
                New VersionRelease(New AMAVersion("3.28.0.0"), New Date(2023, 6, 14), New AMAVersion("3.280"), "3.270.2--3.280.sql"),
                New VersionRelease(New AMAVersion("3.28.0.1"), New Date(2023, 7, 13), New AMAVersion("3.280.1"), "3.280--3.280.1.sql"),
                New VersionRelease(New AMAVersion("3.29.0.0"), New Date(2023, 9, 12), New AMAVersion("3.290"), "3.280.1--3.290.sql"),
                New VersionRelease(New AMAVersion("3.29.0.1"), New Date(2023, 9, 18), New AMAVersion("3.290.1"), "3.290--3.290.1.sql"),
                New VersionRelease(New AMAVersion("3.30.0.0"), New Date(2023, 12, 13), New AMAVersion("3.300"), "3.290.1--3.300.sql"),
                New VersionRelease(New AMAVersion("3.30.0.1"), New Date(2023, 12, 19), New AMAVersion("3.300.1"), "3.300--3.300.1.sql"),
                New VersionRelease(New AMAVersion("4.1.0"), New Date(2024, 3, 19), New AMAVersion("4.1.0"), "3.300.1--4.1.0.sql"),
                New VersionRelease(New AMAVersion("4.1.0.1"), New Date(2024, 3, 26), New AMAVersion("4.100.1"), "4.100--4.100.1.sql"),
                New VersionRelease(New AMAVersion("4.1.0.2"), New Date(2024, 4, 1), New AMAVersion("4.100.2"), "4.100.1--4.100.2.sql"),
                New VersionRelease(New AMAVersion("4.1.0.3"), New Date(2024, 4, 3), New AMAVersion("4.100.3"), "4.100.2--4.100.3.sql"),
                New VersionRelease(New AMAVersion("4.1.0.4"), New Date(2024, 5, 13), New AMAVersion("4.100.4"), "4.100.3--4.100.4.sql"),
                New VersionRelease(New AMAVersion("4.2.0.0"), New Date(2024, 6, 18), New AMAVersion("4.200"), "4.100.4--4.200.sql"),
                New VersionRelease(New AMAVersion("4.2.0.1"), New Date(2024, 6, 25), New AMAVersion("4.200.1"), "4.200--4.200.1.sql"),
                New VersionRelease(New AMAVersion("4.2.0.2"), New Date(2024, 6, 26), New AMAVersion("4.200.2"), "4.200.1--4.200.2.sql"),
                New VersionRelease(New AMAVersion("4.3.0.0"), New Date(2024, 9, 10), New AMAVersion("4.300"), "4.200.2--4.300.sql"),
                New VersionRelease(New AMAVersion("4.3.0.1"), New Date(2024, 9, 24), New AMAVersion("4.300.1"), "4.300--4.300.1.sql"),
                New VersionRelease(New AMAVersion("4.4.0.0"), New Date(2024, 12, 10), New AMAVersion("4.400"), "4.300.1--4.400.sql"),
                New VersionRelease(New AMAVersion("4.4.0.1"), New Date(2024, 12, 18), New AMAVersion("4.400.1"), "4.400--4.400.1.sql"),
                New VersionRelease(New AMAVersion("5.0.0.0"), New Date(2025, 1, 21), New AMAVersion("5.000"), "4.400.1--5.000.sql"),
                New VersionRelease(New AMAVersion("5.1.0.0"), New Date(2025, 4, 8), New AMAVersion("5.100"), "5.000--5.100.sql"),
                New VersionRelease(New AMAVersion("5.1.0.1"), New Date(2025, 4, 21), New AMAVersion("5.100.1"), "5.100--5.100.1.sql"),
                New VersionRelease(New AMAVersion("5.1.0.2"), New Date(2025, 4, 25), New AMAVersion("5.100.2"), "5.100.1--5.100.2.sql"),
                New VersionRelease(New AMAVersion("5.2.0.0"), New Date(2025, 7, 8), New AMAVersion("5.200"), "5.100.2--5.200.sql"),
                New VersionRelease(New AMAVersion("5.2.0.1"), New Date(2025, 7, 10), New AMAVersion("5.200.1"), "5.200--5.200.1.sql"),
                New VersionRelease(New AMAVersion("5.2.0.2"), New Date(2025, 8, 26), New AMAVersion("5.200.2"), "5.200.1--5.200.2.sql"),
                New VersionRelease(New AMAVersion("5.3.0.0"), New Date(2025, 10, 7), New AMAVersion("5.300"), "5.200.2--5.300.sql"),
                New VersionRelease(New AMAVersion("6.1.0.0"), New Date(2026, 1, 20), New AMAVersion("6.100"), "5.300--6.100.sql"),
                New VersionRelease(New AMAVersion("6.1.0.1"), New Date(2026, 1, 29), New AMAVersion("6.100.1"), "6.100--6.100.1.sql"),
                New VersionRelease(New AMAVersion("6.1.0.2"), New Date(2026, 2, 10), New AMAVersion("6.100.2"), "6.100.1--6.100.2.sql"),
                New VersionRelease(New AMAVersion("6.2.0.0"), New Date(2026, 4, 14), New AMAVersion("6.200"), "6.100.2--6.200.sql"),
                New VersionRelease(New AMAVersion("6.2.0.1"), New Date(2026, 5, 13), New AMAVersion("6.200.1"), "6.200--6.200.1.sql")
            }
        End Function

        Public Shared ReadOnly Property IsLegalUpdate() As Boolean
            Get
                ' Comparison of the running application's version with LegalVersion. It requires
                ' InitializeLicense to have run first, because LegalVersion stays Nothing until
                ' then.
                Return APPVersion.Version <= LegalVersion.Version
            End Get
        End Property

        ''' <summary>
        ''' Cached database status, filled only by LoadStatusDB.
        ''' </summary>
        Private Shared _eEfrsbStatusDB As StatusDB

        ''' <summary>
        ''' Reloads the status by default on every read. Passing False returns the cached value,
        ''' which keeps its default until LoadStatusDB has run at least once.
        ''' </summary>
        Public Shared ReadOnly Property GetStatusDB(Optional ByVal eEfrsbSetting As Boolean = True) As StatusDB
            Get
                If eEfrsbSetting = True Then
                    LoadStatusDB()
                End If
                Return _eEfrsbStatusDB
            End Get
        End Property

        Public Shared ReadOnly Property ConnectedDBVersion() As AMAVersion
            Get
                ' Reads the "VERSION" value from the connected database's system table on every
                ' access.
                Dim version As String = BO.SystemBO.GetSystemTableValue("VERSION", Nothing)
                Return New AMAVersion(version)
            End Get
        End Property

        Public Shared ReadOnly Property DBMasterVersion() As AMAVersion
            Get
                ' Asks DBCommon for the master database version on every access and parses it.
                Dim version As String = DBCommon.GetDBMasterVersion()
                Return New AMAVersion(version)
            End Get
        End Property

        Public Shared ReadOnly Property DBVersionApp() As AMAVersion
            Get
                ' Fixed schema version of this build. It equals the DBVersion of the last entry in
                ' GetVersionReleases, and CalculateLegalVersion compares connected versions
                ' against it.
                Return New AMAVersion("6.200.1")
            End Get
        End Property

        Public Shared ReadOnly Property APPVersion() As AMAVersion
            Get
                ' Parsed from the PRODUCT_VERSION setting on every read.
                Return New AMAVersion(Settings.Instance.PRODUCT_VERSION)
            End Get
        End Property

        ''' <summary>
        ''' The order of these calls matters. CalculateLegalVersion reads MaxSupportDate and
        ''' MaxTrialDate, so both must be computed first, and SetStatusRegistred reads MaxTrialDate.
        ''' </summary>
        Public Shared Sub InitializeLicense()
            Dim licences As ArrayList = LicenseManager2.ListManagers(True)

            CalculateMaxSupportDate(licences)
            CalculateMaxTrialDate(licences)
            CalculateLegalVersion()
            SetStatusRegistred(licences)
        End Sub

        ''' <summary>
        ''' Queries the database status and caches it for GetStatusDB.
        ''' </summary>
        Public Shared Sub LoadStatusDB()
            _eEfrsbStatusDB = DB.GetStatusDB()
        End Sub

        ''' <summary>
        ''' Nothing until CalculateLegalVersion runs.
        ''' </summary>
        Private Shared fLegalVersion As AMAVersion

        Public Shared ReadOnly Property LegalVersion() As AMAVersion
            Get
                Return fLegalVersion
            End Get
        End Property

        Private Shared Sub CalculateLegalVersion()
            Dim connectedVersion As AMAVersion = Nothing

            Dim dbAppVersion As AMAVersion = WorkspaceState.DBVersionApp
            ' The connected database version is read only when the status is Ok. Otherwise
            ' connectedVersion stays Nothing unless the release scan below sets it.
            If GetStatusDB(True) = StatusDB.Ok Then
                connectedVersion = ConnectedDBVersion
            End If

            ' Baseline result, kept when no licence date is set.
            Dim legalApp As New AMAVersion("2.1.1.0")
            ' IIf returns Object, which is converted back to Date here. The value is the later of
            ' the support and trial dates; for example, if support ends 10 days after the trial
            ' does, the support date is used.
            Dim maxLegalDate As Date = IIf(WorkspaceState.MaxSupportDate > WorkspaceState.MaxTrialDate, WorkspaceState.MaxSupportDate, WorkspaceState.MaxTrialDate)

            ' When neither date has been set, both equal LicenseInfo.UnsetDate and the release
            ' scan is skipped, leaving the baseline.
            If Not maxLegalDate.Year = LicenseInfo.UnsetDate.Year Then
                For Each versionReference In GetVersionReleases()
                    ' The whole list is scanned without stopping, so the last entry in list order
                    ' whose date is not after maxLegalDate wins. That entry also replaces
                    ' connectedVersion with its schema version, overriding any value read from the
                    ' database.
                    If versionReference.DateRelease <= maxLegalDate Then
                        legalApp = versionReference.APPVersion
                        connectedVersion = versionReference.DBVersion
                    End If
                Next
            End If

            ' Realigns only when the schema has the same major and minor numbers as DBVersionApp
            ' but a different build number.
            If Not connectedVersion Is Nothing AndAlso
                connectedVersion.Version.Major = dbAppVersion.Version.Major AndAlso
                connectedVersion.Version.Minor = dbAppVersion.Version.Minor AndAlso
                Not connectedVersion.Version.Build = dbAppVersion.Version.Build Then

                For Each versionReference In GetVersionReleases()
                    If versionReference.DBVersion.Version = dbAppVersion.Version Then
                        legalApp = versionReference.APPVersion
                        Exit For
                    End If
                Next
            End If

            fLegalVersion = legalApp
        End Sub


        Private Shared fMaxTrialDate As Date
        ''' <summary>
        ''' The latest trial end date across all licences, or LicenseInfo.UnsetDate when there are
        ''' no trial licences.
        ''' </summary>
        Public Shared ReadOnly Property MaxTrialDate() As Date
            Get
                Return fMaxTrialDate
            End Get
        End Property

        Private Shared Sub CalculateMaxTrialDate(ByVal licences As ArrayList)
            Dim maxTrialDate As Date = LicenseInfo.UnsetDate

            For Each licence As LicenseInfo In licences
                ' A trial runs 45 days from its key date, and the latest end is kept. For example,
                ' trials keyed 10 days apart give an end 45 days after the later key.
                If licence.IsTrial AndAlso Date.Compare(maxTrialDate, licence.KeyDate.AddDays(45)) < 0 Then
                    maxTrialDate = licence.KeyDate.AddDays(45)
                End If
            Next

            fMaxTrialDate = maxTrialDate
        End Sub

        Private Shared fMaxSupportDate As Date
        ''' <summary>
        ''' The latest support date across the non-trial licences, or LicenseInfo.UnsetDate when
        ''' there are none.
        ''' </summary>
        Public Shared ReadOnly Property MaxSupportDate() As Date
            Get
                Return fMaxSupportDate
            End Get
        End Property

        Private Shared Sub CalculateMaxSupportDate(ByVal licences As ArrayList)
            Dim maxSupportDate As Date = LicenseInfo.UnsetDate

            For Each licence As LicenseInfo In licences
                ' Trial licences are ignored here, so their dates never extend support.
                If Not licence.IsTrial AndAlso Date.Compare(maxSupportDate, licence.SupportDate) < 0 Then
                    maxSupportDate = licence.SupportDate
                End If
            Next

            fMaxSupportDate = maxSupportDate
            ' Support counts as active while its end is now or later, so a support date equal to
            ' the current moment still counts as active.
            LookupSettings.SupportIsActive = Date.Compare(maxSupportDate, Date.Now) >= 0
        End Sub

        Private Shared fStatusRegistred As StatusRegistred
        Public Shared ReadOnly Property GetStatusRegistred() As StatusRegistred
            Get
                Return fStatusRegistred
            End Get
        End Property

        ''' <summary>
        ''' Classifies the licence set into a single registration status and stores it for
        ''' GetStatusRegistred.
        ''' </summary>
        Private Shared Sub SetStatusRegistred(ByVal licences As ArrayList)
            If LicenseManager2.ActivateAnyManager() = False And LicenseManager2.HasValidLicense() = False Then
                fStatusRegistred = StatusRegistred.NotRegistred

            End If


            ' These counters start at zero. Each licence adds to at most one of the first three,
            ' plus the registered counter when it is registered.
            Dim trialLicenseCount As Integer
            Dim vailableSupportLicenseCount As Integer
            Dim currountYearSupportLicenseCount As Integer
            Dim registeredLicenseCount As Integer

            For Each licence As LicenseInfo In licences

                ' A trial licence is counted only as trial. A non-trial licence with support still
                ' running counts as supported. An expired one counts in the third bucket only if
                ' its support date's year is later than the unset year, meaning a real date was
                ' set.
                If licence.IsTrial Then
                    trialLicenseCount += 1
                ElseIf Not licence.IsSupportExpired Then
                    vailableSupportLicenseCount += 1
                ElseIf licence.SupportDate.Year > LicenseInfo.UnsetDate.Year Then
                    currountYearSupportLicenseCount += 1
                End If

                If licence.IsRegistered Then
                    registeredLicenseCount += 1
                End If
            Next

            ' The checks run in priority order, and the first match decides. An empty list, or one
            ' with no registered licence, gives NotRegistred.
            If registeredLicenseCount = 0 Then
                fStatusRegistred = StatusRegistred.NotRegistred
            ElseIf trialLicenseCount = licences.Count Then
                fStatusRegistred = StatusRegistred.PureTrial

                ' The comparison is strict, so a trial whose end equals the current moment is
                ' already treated as expired.
                If Date.Compare(MaxTrialDate, Date.Now) > 0 Then
                    fStatusRegistred = StatusRegistred.PureTrial
                Else
                    fStatusRegistred = StatusRegistred.PureTrialExpired
                End If
            ElseIf vailableSupportLicenseCount > 0 Then
                fStatusRegistred = StatusRegistred.IsSupported
            ElseIf currountYearSupportLicenseCount = 0 Then
                'Массовая регистрация "нет книг с поддержкой" AMA-3599
                fStatusRegistred = StatusRegistred.NotSupported
            Else
                ' Remaining case: at least one licence has a real support date that has passed,
                ' and none has support still running.
                fStatusRegistred = StatusRegistred.IsSupportedExpired
            End If
        End Sub

#End Region

    End Class
End Namespace
