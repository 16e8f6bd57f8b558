' Connects the living-wage module to the host application. It opens the debtor editor, looks up
' living-wage figures for an address through LivingWageInfo, and opens data-mart and regulation
' pages in the shell. The department and debtor ids are fixed at construction, either passed in or
' read once from the controller's workspace state. GetLivingWageDeptor, GetInfantSum and
' CalculateLivingWage each build a new LivingWageInfo from the current license and workspace state
' and store it in lwi before querying it. CalculateLivingWage then adds infant sums weighted by
' the dependent counts that CountDependents reads from the debtor's JSON.
Namespace CreditorClaims
    Public Class LivingWageBridge
        Implements GARTARO.Data.CS.LivingWage.Model.ILivingWageBridge


#Region " Поля "

        Dim Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LivingWageBridge))
        ''' <summary>
        ''' Reassigned by every lookup method, so each call replaces the instance left by the
        ''' previous one.
        ''' </summary>
        Dim lwi As OBVEVO.CaseBook.LivingWage.LivingWageInfo = Nothing

        Private ReadOnly DepartmentId As Guid
        Private ReadOnly DeptorId As Guid

#End Region

#Region " Свойства "
        ''' <summary>
        ''' Reads the workspace state from the singleton controller, which must be a MainController
        ''' or the cast fails.
        ''' </summary>
        Protected ReadOnly Property AMAState() As WorkspaceState
            Get
                Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

#End Region

#Region "Конструкторы"

        ''' <summary>
        ''' Copies the ids from the current workspace state once; later changes to that state do not
        ''' reach this instance.
        ''' </summary>
        Public Sub New()
            DepartmentId = AMAState.ManProcId
            DeptorId = AMAState.DebtorID
        End Sub

        Public Sub New(ByVal procId As Guid, ByVal DebtorId As Guid)
            DepartmentId = procId
            Me.DeptorId = DebtorId

        End Sub

#End Region

        ''' <summary>
        ''' Recomputed on every read from the host's contract number.
        ''' </summary>
        Public ReadOnly Property IsUseNewUpdateMethod As Boolean Implements GARTARO.Data.CS.LivingWage.Model.ILivingWageBridge.IsUseNewUpdateMethod
            Get

                Return OBVEVO.Data.BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber)

            End Get
        End Property

        ''' <summary>
        ''' With a non-empty debtorId the editor opens that debtor; otherwise it opens with only the
        ''' department id. After OK the debtor is reloaded from the database by the DeptorId fixed
        ''' at construction, and its first row is returned. Cancel or an empty result gives Nothing,
        ''' and the Using block disposes the form on every return.
        ''' </summary>
        Public Function OpenDeptorProps(form As Form, Optional debtorId As String = "") As OBVEVO.Data.DeptorDS.DeptorRow Implements GARTARO.Data.CS.LivingWage.Model.ILivingWageBridge.OpenDeptorProps

            Dim frmEditDebConProps As DebtorForm

            If Not String.IsNullOrEmpty(debtorId) Then
                frmEditDebConProps = New DebtorForm(DepartmentId, debtorId)
            Else
                frmEditDebConProps = New DebtorForm(DepartmentId)
            End If

            Using frmEditDebConProps

                If frmEditDebConProps.ShowDialog(form) = DialogResult.OK Then

                    Dim dss = OBVEVO.Data.BO.DeptorBO.GetById(DeptorId)

                    If dss.Deptor.Any Then
                        Return dss.Deptor.FirstOrDefault
                    Else
                        Return Nothing
                    End If
                End If

                Return Nothing

            End Using

        End Function

        Public Function GetLivingWageDeptor(ByVal addressText As String) As String Implements GARTARO.Data.CS.LivingWage.Model.ILivingWageBridge.GetLivingWageDeptor


            ' json stays empty when no figures are found for the address or when any step throws;
            ' the error is logged and not rethrown.
            Dim json As String = String.Empty
            Try

                Dim License_id As String = ""

                If Not LicenseManager2.CurrentLicense Is Nothing Then
                    License_id = LicenseManager2.CurrentLicense.license_id
                End If

                ' Fresh data is requested while either the support end date or the trial end date
                ' has not yet passed.
                Dim need_actual_data As Boolean = WorkspaceState.MaxSupportDate >= Date.Now Or WorkspaceState.MaxTrialDate >= Date.Now
                lwi = New OBVEVO.CaseBook.LivingWage.LivingWageInfo(WorkspaceState.CurrentManagerId, License_id, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, need_actual_data)

                Dim residence = lwi.GetLivingWageInfo(addressText, WorkspaceState.CurrentManagerId)

                If Not residence Is Nothing Then
                    json = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(residence)
                End If

            Catch ex As Exception
                Log.Error(ex.Message, ex)
            End Try

            Return json
        End Function

        ''' <summary>
        ''' Runs the same lookup as GetLivingWageDeptor but returns only infant_sum as text. The
        ''' result is empty when nothing is found or on error.
        ''' </summary>
        Public Function GetInfantSum(ByVal addressText As String) As String

            Dim InfantSumm = String.Empty

            Try

                Dim License_id = ""

                If Not LicenseManager2.CurrentLicense Is Nothing Then
                    License_id = LicenseManager2.CurrentLicense.license_id
                End If

                Dim need_actual_data As Boolean = WorkspaceState.MaxSupportDate >= Date.Now Or WorkspaceState.MaxTrialDate >= Date.Now
                lwi = New OBVEVO.CaseBook.LivingWage.LivingWageInfo(WorkspaceState.CurrentManagerId, License_id, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, need_actual_data)

                Dim residence = lwi.GetLivingWageInfo(addressText, WorkspaceState.CurrentManagerId)

                If Not residence Is Nothing Then
                    InfantSumm = residence.infant_sum
                End If

            Catch ex As Exception
                Log.Error(ex.Message, ex)
            End Try

            Return InfantSumm
        End Function

        Public Sub OpenEditRegionInDataMart(ByVal region_id As String) Implements GARTARO.Data.CS.LivingWage.Model.ILivingWageBridge.OpenEditRegionInDataMart

            ' If PrepareLicense throws, for example with no current license or no manager row, the
            ' error is logged and the bare ui.php address without query arguments is still opened.
            Dim url As String = $"{OBVEVO.Common.Settings.Instance.DataMartLink}/ui.php"

            Try

                Dim license As String = PrepareLicense()

                ' Only region_id is escaped; the auth value is appended exactly as PrepareLicense
                ' returns it.
                url = url & "?auth=" & license & "&section=sl&region=" & System.Uri.EscapeUriString(region_id)

            Catch ex As Exception
                Log.Error("can not prepare datamart url", ex)
            End Try

            ExecuteUrlShell(url)
        End Sub

        ''' <summary>
        ''' Builds the auth argument from the license id and the default contract number. Outside
        ''' the Enterprise edition it also attaches the current manager's name parts, elrolor_regnum
        ''' and inn from the first manager row. In the Enterprise edition Nothing is passed for the
        ''' manager.
        ''' </summary>
        Private Function PrepareLicense() As String

            Dim license_key As String = LicenseManager2.CurrentLicense.license_id
            Dim product_edition As String = LicenseManager2.DefaultContractNumber

            Dim manager_var As gartaro.datamart.Client.Manager_for_auth = Nothing

            If WorkspaceState.ProductEdition <> "Enterprise" Then
                Dim managerDS = OBVEVO.Data.BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId)

                Dim manager = managerDS.Manager.Item(0)

                manager_var = New gartaro.datamart.Client.Manager_for_auth()
                manager_var.name = manager.firstname
                manager_var.surname = manager.lastname
                manager_var.patronymic = manager.middlename
                manager_var.efrsb_number = manager.elrolor_regnum
                manager_var.inn = manager.inn
            End If

            Return gartaro.datamart.Client.PrepareUrlArgument_auth(license_key, product_edition, manager_var, Nothing)
        End Function

        Public Sub OpenReglamentURL(ByVal url As String) Implements GARTARO.Data.CS.LivingWage.Model.ILivingWageBridge.OpenReglamentURL
            ExecuteUrlShell(url)
        End Sub

        ''' <summary>
        ''' If ShellExecute throws, the failure is logged at debug level and the url is handed to
        ''' iexplore.exe instead; an exception from that fallback is not caught here.
        ''' </summary>
        Private Sub ExecuteUrlShell(ByVal url As String)

            Try
                OBVEVO.Common.WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                Log.Debug(String.Format("can not ShellExecute url ""{0}""", url), ex)
                System.Diagnostics.Process.Start("iexplore.exe", url)
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' When use_fact_region_for_living_wage is set, region2 is used, otherwise region1; a null
        ''' field leaves the text empty. If RegionInListRegion rejects that text, the full address
        ''' of the same kind is fetched from DeptorBO instead.
        ''' </summary>
        Public Function CalculateLivingWage(ByVal DSDeptor As OBVEVO.Data.DeptorDS.DeptorRow) As String

            Dim total = 0.0
            Dim Dependentnum = 0
            Dim Dependentdisabilitiesnum = 0

            Dim addressText = String.Empty

            If DSDeptor.use_fact_region_for_living_wage Then
                If Not DSDeptor.Isregion2Null Then
                    addressText = DSDeptor.region2
                End If
            Else
                If Not DSDeptor.Isregion1Null Then
                    addressText = DSDeptor.region1
                End If
            End If

            If Not OBVEVO.Data.RegionAddressHelper.RegionInListRegion(addressText) Then
                If DSDeptor.use_fact_region_for_living_wage Then
                    addressText = OBVEVO.Data.BO.DeptorBO.GetDeptorAddress(DSDeptor.deptor_id, Nothing, True)
                Else
                    addressText = OBVEVO.Data.BO.DeptorBO.GetDeptorAddress(DSDeptor.deptor_id, Nothing, False)
                End If
            End If

            Dim need_actual_data As Boolean = WorkspaceState.MaxSupportDate >= Date.Now Or WorkspaceState.MaxTrialDate >= Date.Now

            Dim License_id As String = ""

            If Not LicenseManager2.CurrentLicense Is Nothing Then
                License_id = LicenseManager2.CurrentLicense.license_id
            End If

            lwi = New OBVEVO.CaseBook.LivingWage.LivingWageInfo(WorkspaceState.CurrentManagerId, License_id, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, need_actual_data)

            Dim livingWageModel = lwi.GetLivingWageInfo(addressText, WorkspaceState.CurrentManagerId)

            ' When no figures are found the total stays 0, and the method returns 0 in the "n"
            ' format.
            If Not livingWageModel Is Nothing Then

                ' Exactly one base sum is added: the employable sum for an employable debtor,
                ' otherwise the pensioner sum. A missing sum adds nothing.
                If DSDeptor.is_employable Then
                    If Not livingWageModel.employable_sum Is Nothing Then
                        ' The sums arrive as text with a dot. They are parsed with the invariant
                        ' culture, so the result does not depend on the current culture's
                        ' decimal separator.
                        total = total + Double.Parse(livingWageModel.employable_sum, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                Else
                    If Not livingWageModel.pensioner_sum Is Nothing Then
                        total = total + Double.Parse(livingWageModel.pensioner_sum, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If

                ' Dependents are counted only when the debtor row has json, and they add to the
                ' total only when infant_sum is present.
                If Not DSDeptor.IsjsonNull Then

                    CountDependents(DSDeptor.json, Dependentnum, Dependentdisabilitiesnum)

                    If Not livingWageModel.infant_sum Is Nothing Then

                        Dim AmountINfant As Double = Double.Parse(livingWageModel.infant_sum, System.Globalization.CultureInfo.InvariantCulture)

                        ' Each dependent of the first type adds the full infant sum and each of
                        ' the second type adds half of it. For example, employable_sum "12000.5",
                        ' infant_sum "10000", two full and one half dependent give 12000.5 + 2 *
                        ' 10000 + 1 * 10000 / 2 = 37000.5.
                        total = total + (Dependentnum * AmountINfant + Dependentdisabilitiesnum * AmountINfant / 2)
                    End If

                End If

            End If

            ' The "n" format uses the current culture, so 37000.5 becomes "37,000.50" under en-US;
            ' the separators change with the culture.
            Return total.ToString("n")
        End Function

        ''' <summary>
        ''' Both counts are reset to 0 first. So an empty json, a failed deserialization or a debtor
        ''' with an empty dependent list yields 0 and 0 through the ByRef arguments.
        ''' </summary>
        Public Sub CountDependents(ByVal json As String, ByRef infantCount As Integer, ByRef disabledInfantCount As Integer)
            infantCount = 0
            disabledInfantCount = 0

            If Not String.IsNullOrEmpty(json) Then
                Dim debtor As OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad = Nothing
                Try
                    debtor = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad)(json)
                Catch ex As Exception
                    Log.Error("Произошла ошибка при десериализации данных должника, для подсчёта количества иждивенцев.", ex)
                End Try

                ' Dependent types are compared as enum names in text form; a dependent whose
                ' LivingWageType matches neither name is not counted.
                Dim IsInfant = OBVEVO.Domain.Debtor.Dependent.LivingWageTypes.полный.ToString()
                Dim IsDisabledInfant = OBVEVO.Domain.Debtor.Dependent.LivingWageTypes.половина.ToString()

                If debtor IsNot Nothing Then
                    For Each _Dependents In debtor.dependents
                        If _Dependents.LivingWageType = IsInfant Then
                            infantCount = infantCount + 1
                        ElseIf _Dependents.LivingWageType = IsDisabledInfant Then
                            disabledInfantCount = disabledInfantCount + 1
                        End If
                    Next
                End If
            End If
        End Sub

    End Class
End Namespace
