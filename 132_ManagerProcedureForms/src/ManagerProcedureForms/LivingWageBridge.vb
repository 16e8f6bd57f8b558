' Supplies living-wage data to the debtor views: it opens the debtor editor, asks LivingWageInfo
' for regional figures, and sums a debtor's living wage from those figures and the debtor's
' dependents. Each lookup builds a fresh LivingWageInfo from the current license, manager, edition
' and support or trial dates, and keeps it in _livingWageInfo until the next lookup replaces it.
' The procedure and debtor ids are fixed at construction, taken either from the workspace state or
' from the caller. Links to the datamart site carry an auth argument built from the license,
' contract number and, outside the Pro Plus edition, the manager's details.
Imports System.Web.Script.Serialization
Imports log4net
Imports OBVEVO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataExchange.LivingWage
Imports OBVEVO.Domain.DebtorFamily
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.LivingWage.Model
Imports gartaro.datamart.Client

Namespace ManagerProcedureForms
    ''' <summary> Реализация работы с должником из списка требований для представления </summary>
    Public Class LivingWageBridge
        Implements ILivingWageBridge

        Private _logger As ILog = LogManager.GetLogger(GetType(LivingWageBridge))

        Private _livingWageInfo As LivingWageInfo = Nothing
        ''' <summary>
        ''' Fixed at construction. OpenDeptorProps uses these ids rather than re-reading the
        ''' workspace, so a later switch of procedure or debtor is not seen.
        ''' </summary>
        Private ReadOnly _manProcId As Guid

        Private ReadOnly _debtorID As Guid

        ''' <summary>
        ''' Copies both ids from the workspace state as it is at the moment of construction.
        ''' </summary>
        Public Sub New()
            _manProcId = AMAState.ManProcId
            _debtorID = AMAState.DebtorID
        End Sub

        Public Sub New(ByVal manProcId As Guid, ByVal debtorID As Guid)
            Me._manProcId = manProcId
            Me._debtorID = debtorID
        End Sub

        Protected ReadOnly Property AMAState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

#Region " ILivingWageBridge "

        ''' <summary>
        ''' Re-evaluated from the host's contract number on every read; nothing is cached.
        ''' </summary>
        Public ReadOnly Property IsUseNewUpdateMethod As Boolean Implements ILivingWageBridge.IsUseNewUpdateMethod
            Get
                Return BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber)
            End Get
        End Property


        Public Function OpenDeptorProps(owner As Form, Optional debtorFio As String = "") As DeptorDS.DeptorRow Implements ILivingWageBridge.OpenDeptorProps
            'Открытие формы с данными о должнике
            Dim frm As DebtorForm
            ' A non-empty name selects the form constructor that also takes it; otherwise the form
            ' gets the procedure id alone.
            If Not String.IsNullOrEmpty(debtorFio) Then
                frm = New DebtorForm(_manProcId, debtorFio)
            Else
                frm = New DebtorForm(_manProcId)
            End If

            Using frm
                If frm.ShowDialog(owner) = DialogResult.OK Then
                    ' After OK, the debtor is re-read from the database by the id given at
                    ' construction, so the row reflects what the form saved. Cancel, or no row
                    ' found, gives Nothing.
                    Dim debtorDS = BO.DeptorBO.GetById(_debtorID)
                    If debtorDS.Deptor.Any Then
                        Return debtorDS.Deptor(0)
                    End If
                End If
            End Using
            Return Nothing
        End Function

        Public Function GetLivingWageDeptor(addressText As String) As String Implements ILivingWageBridge.GetLivingWageDeptor
            Dim result = String.Empty
            Try
                Dim reglamentID = ""
                If LicenseManager2.CurrentLicense IsNot Nothing Then
                    reglamentID = LicenseManager2.CurrentLicense.license_id
                End If
                ' Access holds while either the support date or the trial date is not yet past. Or
                ' evaluates both comparisons.
                Dim hasReglamentAccess As Boolean = WorkspaceState.MaxSupportDate >= DateTime.Now Or WorkspaceState.MaxTrialDate >= DateTime.Now
                _livingWageInfo = New LivingWageInfo(WorkspaceState.CurrentManagerId, reglamentID, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, hasReglamentAccess)
                ' A Nothing response leaves the result empty. Otherwise the whole response object
                ' is serialized to JSON with JavaScriptSerializer.
                Dim livingWageModel As SubLevelResponce = _livingWageInfo.GetLivingWageInfo(addressText, WorkspaceState.CurrentManagerId)
                If livingWageModel IsNot Nothing Then
                    result = (New JavaScriptSerializer).Serialize(livingWageModel)
                End If
            Catch ex As Exception
                ' Any exception raised while building the request or calling the service is
                ' logged, and the caller gets an empty string instead.
                _logger.Error(ex.Message, ex)
            End Try
            Return result
        End Function

        Public Function GetInfantSum(bankCardNums As String) As String
            Dim result = String.Empty
            Try
                Dim reglamentID = ""
                If LicenseManager2.CurrentLicense IsNot Nothing Then
                    reglamentID = LicenseManager2.CurrentLicense.license_id
                End If
                Dim hasReglamentAccess As Boolean = WorkspaceState.MaxSupportDate >= DateTime.Now Or WorkspaceState.MaxTrialDate >= DateTime.Now
                _livingWageInfo = New LivingWageInfo(WorkspaceState.CurrentManagerId, reglamentID, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, hasReglamentAccess)
                ' The request is built the same way as in GetLivingWageDeptor, but only the
                ' infant_sum field is returned. Errors or a Nothing response give an empty string.
                Dim livingWageModel As SubLevelResponce = _livingWageInfo.GetLivingWageInfo(bankCardNums, WorkspaceState.CurrentManagerId)
                If livingWageModel IsNot Nothing Then
                    result = livingWageModel.infant_sum
                End If
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
            End Try
            Return result
        End Function

        Public Sub OpenEditRegionInDataMart(regionName As String) Implements ILivingWageBridge.OpenEditRegionInDataMart
            ' The base link is always opened. The auth and region query is added only if
            ' PrepareAuthUrl succeeds, so on failure the bare ui.php page is shown.
            Dim siteURL As String = $"{Common.Settings.Instance.DataMartLink}/ui.php"
            Try
                Dim preparedUrl As String = PrepareAuthUrl()
                ' EscapeUriString percent-encodes spaces and non-ASCII letters in the region name;
                ' reserved characters such as & are left unchanged.
                siteURL += $"?auth={preparedUrl}&section=sl&region={Uri.EscapeUriString(regionName)}"
            Catch ex As Exception
                _logger.Error("can not prepare datamart url", ex)
            End Try
            OpenUrlInBrowser(siteURL)
        End Sub

        Private Function PrepareAuthUrl() As String
            ' Throws when no license is loaded; OpenEditRegionInDataMart catches this and opens
            ' the link without auth.
            Dim reglamentIdnew As String = LicenseManager2.CurrentLicense.license_id

            Dim mail As String = LicenseManager2.DefaultContractNumber
            Dim manager_data As Manager_for_auth = Nothing

            ' Manager details are added only outside the Pro Plus edition. In Pro Plus,
            ' manager_data stays Nothing and the auth carries only the license id and contract
            ' number.
            If Not Common.Common.g_IsProPlus Then

                ' Takes the first manager row for the current manager id; an empty result throws
                ' here.
                Dim manager = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)

                manager_data = New Manager_for_auth
                manager_data.name = manager.firstname
                manager_data.surname = manager.lastname
                manager_data.patronymic = manager.middlename
                manager_data.efrsb_number = manager.elrolor_regnum
                manager_data.inn = manager.inn
            End If

            Dim preparedUrl As String = PrepareUrlArgument_auth(reglamentIdnew, mail, manager_data, Nothing)
            Return preparedUrl
        End Function

        Public Sub OpenReglamentURL(url As String) Implements ILivingWageBridge.OpenReglamentURL
            OpenUrlInBrowser(url)
        End Sub

        Private Sub OpenUrlInBrowser(url As String)

            Try
                ' ShellExecute opens the URL with the system's default handler. On any failure,
                ' Internet Explorer is started directly, and an exception from that second attempt
                ' reaches the caller.
                Common.WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _logger.Debug($"can not ShellExecute url ""{url}""", ex)
                Process.Start("iexplore.exe", url)

            End Try

        End Sub

        Public Function CalculateLivingWage(deptor As DeptorDS.DeptorRow) As String
            Dim wageResult As Double = 0
            Dim regionName As String = String.Empty
            ' The flag picks region2, otherwise region1. A null column leaves the name empty.
            If deptor.use_fact_region_for_living_wage Then
                If Not deptor.Isregion2Null Then
                    regionName = deptor.region2
                End If
            Else
                If Not deptor.Isregion1Null Then
                    regionName = deptor.region1
                End If
            End If
            ' A name not found in the known region list is replaced by the debtor's address from
            ' DeptorBO, with the same flag choosing which address.
            If Not RegionAddressHelper.RegionInListRegion(regionName) Then
                If deptor.use_fact_region_for_living_wage Then
                    regionName = BO.DeptorBO.GetDeptorAddress(deptor.deptor_id, Nothing, True)
                Else
                    regionName = BO.DeptorBO.GetDeptorAddress(deptor.deptor_id, Nothing, False)
                End If
            End If

            Dim hasReglamentAccess As Boolean = WorkspaceState.MaxSupportDate >= DateTime.Now Or WorkspaceState.MaxTrialDate >= DateTime.Now

            Dim reglamentID = ""
            If LicenseManager2.CurrentLicense IsNot Nothing Then
                reglamentID = LicenseManager2.CurrentLicense.license_id
            End If
            _livingWageInfo = New LivingWageInfo(WorkspaceState.CurrentManagerId, reglamentID, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, hasReglamentAccess)
            Dim livingWageModel = _livingWageInfo.GetLivingWageInfo(regionName, WorkspaceState.CurrentManagerId)
            If livingWageModel IsNot Nothing Then
                ' Employable debtors get employable_sum and all others get pensioner_sum; a
                ' missing figure adds nothing.
                If deptor.is_employable Then
                    If livingWageModel.employable_sum IsNot Nothing Then
                        ' The service sends a dot decimal, parsed with the invariant culture so the
                        ' result does not depend on the current culture's decimal separator.
                        wageResult += Double.Parse(livingWageModel.employable_sum, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    'если деньги пенсионера
                    If livingWageModel.pensioner_sum IsNot Nothing Then
                        wageResult += Double.Parse(livingWageModel.pensioner_sum, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                ' Dependents are counted only when the debtor row has a json value; otherwise only
                ' the debtor's own figure is returned.
                If Not deptor.IsjsonNull Then
                    Dim childrenDependentCount = 0
                    Dim adultDependentCount = 0
                    Dim debtorDependents = New GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(DB.g_Connection).GetDependentsByDebtorId(deptor.deptor_id, Nothing)
                    CountDependents(debtorDependents, childrenDependentCount, adultDependentCount)
                    'Проверка на размер ПМ для ребенка
                    If livingWageModel.infant_sum IsNot Nothing Then
                        ' Division binds tighter than addition, so only the Half term is halved.
                        ' Example: employable_sum "15000.50", infant_sum "12000", two Full and one
                        ' Half dependents give 15000.5 + 2*12000 + 1*12000/2 = 45000.5.
                        wageResult += childrenDependentCount * Double.Parse(livingWageModel.infant_sum, System.Globalization.CultureInfo.InvariantCulture) + adultDependentCount * Double.Parse(livingWageModel.infant_sum, System.Globalization.CultureInfo.InvariantCulture) / 2
                    End If
                End If
            End If
            ' The "n" format uses the current culture's group and decimal separators with two
            ' decimals, e.g. 45,000.50 under en-US. An unparsable figure throws out of this
            ' method, since no Try surrounds the parsing.
            Return (wageResult.ToString("n"))
        End Function

        ''' <summary>
        ''' Resets both counters first, then counts only members passing IsDependentType: Full ones
        ''' as children, Half ones as adults, any other type ignored. Null or empty input leaves
        ''' both at zero.
        ''' </summary>
        Public Sub CountDependents(debtorDependents As IEnumerable(Of DebtorFamilyModel), ByRef childrenDependentCount As Integer, ByRef adultDependentCount As Integer)
            childrenDependentCount = 0
            adultDependentCount = 0
            If debtorDependents IsNot Nothing AndAlso debtorDependents.Any() Then
                For Each debtorDependent In debtorDependents.Where(Function(m) m.IsDependentType())
                    If debtorDependent.LivingWageType = LivingWageTypes.Full Then
                        childrenDependentCount += 1
                    ElseIf debtorDependent.LivingWageType = LivingWageTypes.Half Then
                        adultDependentCount += 1
                    End If
                Next
            End If
        End Sub

#End Region

    End Class
End Namespace
