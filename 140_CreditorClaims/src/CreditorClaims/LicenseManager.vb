' Obtains and applies the program's license. It builds an SLFunctions client from the edition,
' product version, a contract number and system info, asks the license server for a license,
' decrypts the returned envelope and stores the result through ApplyLicense in LicenseManager2's
' shared state. When the server is not used or the request fails, it falls back to the temporary
' license file. Managers come from local LicenseInfo entries and from the server list cached in
' _managersFromServer, and are merged with database procedures before being sent. Most server
' calls follow one pattern: request, parse a license_envelope JSON, decrypt it with
' DecryptLicenseGARTARO, then parse the inner JSON.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace CreditorClaims
Partial Public Class LicenseManager

    ''' <summary>
    ''' Shared log4net logger used by every member, including the background threads started here.
    ''' </summary>
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseManager))

    ''' <summary>
    ''' Событие, которое будет генерироваться после получения лицензии
    ''' </summary>
    Public Shared Event FinishedReceivingLicense As LicenseReceivedHandler

    ''' <summary>
    ''' True until MergeManagerProcedures has run once; after that it is False and later merges
    ''' return m_Managers unchanged. UpdateManagerLicenses also accepts a True value as permission
    ''' to run when no license is applied.
    ''' </summary>
    Private Shared Allowance As Boolean = True
    ''' <summary>
    ''' Result of the first MergeManagerProcedures run, returned on every later call. GetSLFunctions
    ''' adds to this same list, so an added manager stays in it.
    ''' </summary>
    Private Shared m_Managers As List(Of managers) = New List(Of managers)
    ''' <summary>
    ''' Lazy cache behind ManagersFromServer. Nothing or an empty list means the next read loads it
    ''' again.
    ''' </summary>
    Private Shared _managersFromServer As List(Of managers) = Nothing

    ''' <summary>
    ''' Устанавливает объект лицензии
    ''' </summary>
    ''' <param name="license"></param>
    Public Shared Sub ApplyLicense(license As license_unpacked, contractNumber As String)
        ' Every path that obtains a license ends here: server refresh, GetLicense, file fallback,
        ' confirmation and workplace transfer. Readers such as HasSubscriptionEndDate,
        ' IsTrialManager and CreateLicenseItem test IsLicensed before they use CurrentLicense.
        LicenseManager2.IsLicensed = True
        LicenseManager2.CurrentLicense = license
        LicenseManager2.DefaultContractNumber = contractNumber
    End Sub

    ''' <summary>
    ''' Собирает информацию о задействованных в организации управляющих
    ''' </summary>
    ''' <returns>Названия управляющих</returns>
    Private Shared Function GetCurrentManagers() As List(Of managers)
        ' Local managers come first. ListManagers(False) is iterated as LicenseInfo, and only
        ' unexpired entries are converted into managers with source_manager 0.
        Dim currentManagers As New List(Of managers), list As ArrayList = LicenseManager2.ListManagers(False)
        If list.Count > 0 Then
            For Each manager As LicenseInfo In list
                ' The name is "Last First Middle" with the outer spaces trimmed. For example,
                ' "Last", "First" and an empty middle name give "Last First " before the trim and
                ' "Last First" after it.
                If Not manager.IsExpired Then currentManagers.Add(New managers(manager.ElrolorNumber, (manager.LastName + " " + manager.FirstName + " " + manager.MiddleName).Trim, Nothing, CType(0, source_manager)))
            Next
        End If
        ' Reading this property can call the license server through GetManagersFromServer, which
        ' rethrows its errors, so this method can throw.
        Dim serverManagers As List(Of managers) = ManagersFromServer
        If serverManagers.Count > 0 Then
            For Each manager In serverManagers
                ' Duplicates are detected by trimmed name only. A server manager with the same
                ' name as a local one is dropped even if its efrsb_id differs, so the local entry
                ' wins.
                If Not ManagerInList(currentManagers, manager) Then currentManagers.Add(manager)
            Next
        End If

        Return currentManagers
    End Function

    ''' <summary>
    ''' Проверяет наличие управляющего в списке указанных на сервере лицензий списке
    ''' </summary>
    ''' <param name="managerList">Список управляющих местного офиса</param>
    ''' <param name="manager">Проверяемый управляющий</param>
    Private Shared Function ManagerInList(managerList As List(Of managers), manager As managers) As Boolean
        ' This is a linear search on trimmed names. An empty list returns False without looping.
        If managerList.Count > 0 Then
            For Each item In managerList
                If item.Name.Trim = manager.Name.Trim Then Return True
            Next
        Else
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Выделяет номер версии из строки
    ''' </summary>
    ''' <param name="text">Строка с версией</param>
    ''' <returns>Номер версии</returns>
    Public Shared Function ExtractVersion(text As String) As String
        Dim regex As New Regex("(\d{1}\.\d{1}\.\d{1}\.\d{1})|(\d{1}\.\d{2}\.\d{1}\.\d{1})")
        Return regex.Match(text).Value
    End Function

    ''' <summary>
    ''' Builds the server client that every request method here uses. Pass withProcedures False when
    ''' the request needs no manager/procedure payload. GetManagersFromServer must use False,
    ''' because the True path reaches GetCurrentManagers and then ManagersFromServer, which would
    ''' call back into this method.
    ''' </summary>
    Private Shared Function GetSLFunctions(Optional manager As managers = Nothing, Optional withProcedures As Boolean = True) As SLFunctions
        Dim ManagerLicense As String = GetAnyLicense()

        Dim ProductVersion As String = ExtractVersion(AppInfo.ProductVersionFull)
        Dim Edition As String = WorkspaceState.ProductEdition
        Dim SLF As New SLFunctions(Edition, ProductVersion, ManagerLicense)

        ' CreateSystemInfo(3) is evaluated for every client, and only its string form is handed to
        ' SetParams.
        Dim pp As SystemInfo = LicenseManager2.CreateSystemInfo(3)
        If withProcedures Then
            ' MergeManagerProcedures receives the combined local and server managers. After its
            ' first run it ignores this argument and returns the cached m_Managers.
            Dim l_managers = MergeManagerProcedures(GetCurrentManagers())

            ' The requested manager is appended after the merge, so it is sent even when it has no
            ' database record. Because the list is m_Managers itself, the addition persists.
            If Not IsNothing(manager) Then
                l_managers.Add(manager)
            End If
            SLF.SetProcedures(l_managers)
        End If

        ' The flag passed to SetParams is True only when the configured connection type is exactly
        ' "PG".
        Dim UseLicenseFromFile As Boolean = Settings.Instance.DBConnectionType = "PG"
        SLF.SetParams(pp.ToString(), UseLicenseFromFile)

        Return SLF
    End Function

    ''' <summary>
    ''' Возвращает номер договора любого управляющего
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function GetAnyLicense() As String
        ' Returns the first non-empty ContractNumber among the stored profiles. For example,
        ' profiles holding "" and "123" give "123".
        Dim ManagerLicense As String = Nothing
        Try
            Dim fi As New LicenseStorage
            Dim lm As ProfileSettingsList = fi.Managers
            If lm.Count <> 0 Then
                For i = 0 To lm.Count - 1
                    If Not String.IsNullOrEmpty(lm(i).ContractNumber) Then
                        ManagerLicense = lm(i).ContractNumber
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' If reading the profiles fails, the contract stored by LicenseStorage is used
            ' instead.
            ManagerLicense = LicenseStorage.LoadContract()
        End Try
        ' A missing contract and the value "0" are both treated as "no contract" and replaced from
        ' LicenseStorage.
        If ManagerLicense Is Nothing Or ManagerLicense = "0" Then
            ManagerLicense = LicenseStorage.LoadContract()
        End If
        Return ManagerLicense
    End Function

    Public Shared Sub EnsureDatabaseId()
        ' Runs only when IDDATABASE still equals this fixed built-in value. The new id uses the
        ' same uppercase braced GUID format ("B"), so later calls no longer match and the id is
        ' generated only once per database.
        If BO.SystemBO.GetSystemTableValue("IDDATABASE", Nothing) = "{55010B7E-41F7-4C74-9335-F151098A4708}" Then
            Dim idbase As String = Guid.NewGuid.ToString("B").ToUpper
            BO.SystemBO.SetSystemTableValue("IDDATABASE", idbase)

            ' The new id is reported on a separate thread so the caller is not held up by the
            ' network call. The client is built without procedures.
            Dim t As New Thread(Sub()
                                    GetSLFunctions(Nothing, False).SaveDatabaseId(idbase)
                                End Sub)
            t.Start()
        End If
    End Sub

    ''' <summary>
    ''' Обрабатывает ошибку с сервера лицензий
    ''' </summary>
    ''' <param name="error_type">Идентификатор ошибки</param>
    Private Shared Sub ProcessError(error_type As String)
        ' Maps the server's error code to an ErrorTypes value. Only the two types handled below
        ' have an effect, and codes that cannot be mapped are just logged.
        Try
            Dim ETypes = ErrorTypes.GetErrorTypeByCode(error_type)
            If ETypes = CType(5, ErrorTypes.Types) Then
                Dim f As New SupportExpiredDialog
                f.ShowDialog()
                ' The process ends after the modal dialog closes, so GetLicense never returns in
                ' this case. The same happens in the next branch.
                System.Environment.Exit(0)
            End If
            If ETypes = CType(16, ErrorTypes.Types) Then
                Dim f As New SubscriptionExpiredForm
                f.ShowDialog()
                System.Environment.Exit(0)
            End If
        Catch ex As Exception
            log.ErrorFormat("Неизвестная ошибка от сервера лицензий {0} : {1}", error_type, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Обновление лицензии с сервера лицензий
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function RefreshLicense() As license_response
        ' A stripped-down version of GetLicense. It has no file fallback, no error dialogs, no
        ' license file write and no exception handling, so any failure propagates to the caller.
        Dim LicenseResponse = New license_response
        Dim SLF = GetSLFunctions(Nothing, True)

        ' A status of 0 triggers InitializeLicense first, so an initialized status name
        ' (conType.ToString) is what gets sent.
        If WorkspaceState.GetStatusRegistred = CType(0, WorkContext.StatusRegistred) Then
            WorkspaceState.InitializeLicense()
        End If
        Dim conType As WorkContext.StatusRegistred = WorkspaceState.GetStatusRegistred
        Dim obj = JsonFunctions.ReadFromString(Of license_response)(SLF.GetLicense(conType.ToString, "", "", ""))

        LicenseResponse.contract_number = obj.contract_number

        ' Here an empty error string counts as success. This method assumes license_envelope is
        ' present whenever there is no error.
        If String.IsNullOrEmpty(obj.error) Then

            Dim license = JsonFunctions.ReadFromString(Of license_unpacked)(SLFunctions.DecryptLicenseGARTARO(obj.license_envelope.license, obj.license_envelope.license_signature))

            LicenseResponse.license_unpacked = license

            ApplyLicense(license, obj.contract_number)


        Else

            ' The server's message is kept in LicenseManager2.Remark for display and is also
            ' returned to the caller.
            LicenseManager2.Remark = obj.error
            LicenseResponse.error = obj.error
        End If

        Return LicenseResponse
    End Function


    ''' <summary>
    ''' Получение лицензии для указанного управляющего
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetLicense(Optional manager As managers = Nothing, Optional efrsbSetting As String = "", Optional groupTitle As String = "", Optional Sum As String = "") As license_response
        ' Main license entry point. It returns either a server response or, through the file path,
        ' the temporary license. It can return Nothing when the file path is taken and no file
        ' exists.
        Dim LicenseResponse = New license_response
        Try
            ' The file is used when Settings.VerifyingAccessLink("") is False or the client
            ' parameters ask for file mode. `Or` evaluates both operands.
            If Not Settings.VerifyingAccessLink("") Or SLFunctions.licenseParams.useLicenseFromFile Then
                log.Debug("Получение информации о лицензии из файла временной лицензии..")
                Return GetLicenseFromFile(Sum)
            End If

            ' Passing manager makes sure that manager and its procedures are in the payload sent
            ' with the request.
            Dim SLF = GetSLFunctions(manager, True)


            If WorkspaceState.GetStatusRegistred = CType(0, WorkContext.StatusRegistred) Then
                WorkspaceState.InitializeLicense()
            End If
            Dim conType As WorkContext.StatusRegistred = WorkspaceState.GetStatusRegistred

            log.Debug("Загрузка информации о лицензии..")
            Dim licenseData = SLF.GetLicense(conType.ToString, efrsbSetting, groupTitle, Sum)
            log.Debug("Загрузка информации о лицензии успешно завершилась.")

            Dim obj = JsonFunctions.ReadFromString(Of license_response)(licenseData)

            LicenseResponse.contract_number = obj.contract_number

            ' A non-null error takes priority over any envelope in the same response.
            If obj.error IsNot Nothing Then
                LicenseManager2.Remark = obj.error
                LicenseResponse.error = obj.error

                ' The temporary license file is cleared, so a later fallback to the file cannot
                ' reuse a license the server has just refused.
                LicenseFileManager.ClearLicenseFile()

                log.InfoFormat("Сообщение с сервера лицензий: {0}", obj.error)
                ' This may show a dialog and end the process, depending on error_type.
                ProcessError(obj.error_type)

            ElseIf obj.license_envelope IsNot Nothing Then
                log.Debug("Расшифровка информации о лицензии..")
                Dim license_decrypt As String = SLFunctions.DecryptLicenseGARTARO(obj.license_envelope.license, obj.license_envelope.license_signature)
                log.Debug("Расшифровка информации о лицензии успешно завершилась.")

                Dim license = JsonFunctions.ReadFromString(Of license_unpacked)(license_decrypt)

                LicenseResponse.license_unpacked = license
                ' When the license carries an rsit_login different from the stored one, both the
                ' login and the contract setting are set to rsit_login, and the password to
                ' rsit_password. OpenDordadorSite and GetDordadorBuyUrl later read these values.
                If (Not license.rsit_login Is Nothing) And (Settings.Instance.ADordadorLogin <> license.rsit_login) Then
                    Settings.Instance.ADordadorLogin = license.rsit_login
                    Settings.Instance.ADordadorContract = license.rsit_login
                    Settings.Instance.ADordadorPassword = license.rsit_password
                End If

                log.Debug("Запись информации о лицензии в файл временной лицензии..")
                ' Order: save the contract, apply the license, write the envelope to the temporary
                ' file, then run InitializeLicense again with the new license in place.
                LicenseStorage.SaveContract(obj.contract_number)
                ApplyLicense(license, obj.contract_number)
                LicenseFileManager.WriteLicenseFile(obj.license_envelope)
                log.Debug("Запись информации о лицензии в файл временной лицензии успешно завершена.")
                WorkspaceState.InitializeLicense()

                ' The server's active_manager_count is checked against Sum in the same way as in
                ' the file path.
                LicenseManager3.CheckActiveManagerCount(license.active_manager_count, Sum, Nothing)
            End If

            ' Reached after either branch, and also when the response has neither an error nor an
            ' envelope. ManagersFromServer may contact the server here.
            If (ManagerExistsOnServer()) Then
                EnsureDatabaseId()
            End If
            ' Raised on every path that does not throw, including error responses where
            ' ProcessError did not end the process.
            RaiseEvent FinishedReceivingLicense()
            ' Analytics attributes are sent only when GetStatusDB(True) is 4 or 2. They include
            ' the contract number and the stored IDDATABASE.
            If WorkspaceState.GetStatusDB(True) = CType(4, DB.StatusDB) OrElse WorkspaceState.GetStatusDB(True) = CType(2, DB.StatusDB) Then
                Analytics.GoogleAnalytics.Instance().SetAttributes(WorkspaceState.APPVersion.Version.ToString(), obj.contract_number, BO.SystemBO.GetSystemTableValue("IDDATABASE", Nothing))
            End If
        Catch ex As Exception
            ' Any exception above lands here, including one from ManagersFromServer or an event
            ' handler. IsRegistered is set to True, which also makes GetManagersFromServer read
            ' from the file afterwards.
            log.ErrorFormat("Ошибка обработки лицензии, используем временную")
            log.Error(ex.StackTrace)
            LicenseManager2.IsRegistered = True

            log.Debug("Получение информации о лицензии из файла временной лицензии..")
            Return GetLicenseFromFile(Sum)
        End Try

        Return LicenseResponse
    End Function

    ''' <summary>
    ''' Проверяет, указана ли в лицензии дата окончания подписки
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function HasSubscriptionEndDate() As Boolean
        ' AndAlso ensures CurrentLicense is not touched when no license is applied.
        If LicenseManager2.IsLicensed AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.subscription_date_end) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Проверяет, истек ли срок подписки
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsSubscriptionExpired() As Boolean
        If Not HasSubscriptionEndDate() Then
            Return False
        End If
        ' Only the date parts are compared, so the end date itself already counts as expired. An
        ' end date of today returns True. Date.Parse uses the current culture.
        If Date.Parse(LicenseManager2.CurrentLicense.subscription_date_end).Date <= Date.Now.Date Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Получение лицензии из информации о временной лицензии
    ''' </summary>
    ''' <param name="Sum"></param>
    ''' <returns></returns>
    Private Shared Function GetLicenseFromFile(Sum As String) As license_response
        ' Returns Nothing when there is no temporary license file, and GetLicense passes that
        ' Nothing on.
        Dim localLicense = LicenseFileManager.ReadLicenseFile()

        If localLicense Is Nothing Then
            Return Nothing
        End If

        ' If usage_date fails IsDateNotInFuture, the user is warned, the failure is logged and the
        ' process ends.
        If Not LicenseFileManager.IsDateNotInFuture(localLicense.usage_date) Then
            Dim errorMessage As String = "Дата запуска программы не совпадает с требуемой"
            Alert.Warning(Nothing, errorMessage)
            log.Error(errorMessage)
            System.Environment.Exit(0)
            Return Nothing
        Else

            ' The contract number comes from LicenseStorage, not from the file.
            ApplyLicense(localLicense.license_unpacked, LicenseStorage.LoadContract())

            ' IsTrialChecked records that the license was taken from the file.
            LicenseManager2.IsTrialChecked = True

            Dim response = New license_response With {
                .license_unpacked = localLicense.license_unpacked
            }
            ' The file's active_manager_count goes through the same check as a server license.
            Dim NumberManager As Integer = response.license_unpacked.active_manager_count
            LicenseManager3.CheckActiveManagerCount(NumberManager, Sum, Nothing)

            Return response
        End If
    End Function

    ''' <summary>
    ''' Проверка наличия в базе управляющих, указанных на сервере лицензий
    ''' </summary>
    Public Shared Function ManagerExistsOnServer() As Boolean
        ' Returns True when any database manager's full name matches a trimmed server manager
        ' name. A failed or empty database read gives an empty ManagerDS and so False. Errors from
        ' ManagersFromServer are not caught here.
        Dim mds As ManagerDS = Nothing
        Try
            mds = BO.ManagerBO.GetAll(Nothing)
            If mds Is Nothing Then
                mds = New ManagerDS
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            mds = New ManagerDS
        End Try

        Dim ListManager As List(Of managers) = ManagersFromServer
        If mds.Manager.Count > 0 Then
            For Each man In mds.Manager
                For Each item In ListManager
                    ' Each part is trimmed and the joined name is trimmed again. For example, " A
                    ' ", "B" and "" give "A B " and then "A B".
                    If item.Name.Trim = (man.lastname.Trim & " " & man.firstname.Trim & " " & man.middlename.Trim).Trim Then
                        Return True
                    End If
                Next
            Next
        End If

        Return False
    End Function


    ''' <summary>
    ''' Looks up the manager-procedure id in the license's bad_procedures. With no license or no
    ''' list, every procedure is OK.
    ''' </summary>
    Public Shared Function GetProcedureState(ManProcId As Guid) As ItemState
        Dim l_bps As bad_procedures = Nothing

        If Not LicenseManager2.CurrentLicense Is Nothing Then
            l_bps = LicenseManager2.CurrentLicense.bad_procedures
        Else
            Return ItemState.OKState
        End If

        If l_bps Is Nothing Then Return ItemState.OKState

        For Each p As bad_procedure In l_bps
            ' Guid.ToString produces the lowercase hyphenated form, so the server's ProcedureGuid
            ' must use that exact form to match.
            If (p.ProcedureGuid = ManProcId.ToString) Then
                If p.Status = "ReadOnly" Then
                    Return ItemState.ReadOnlyState
                End If

                If p.Status = "WarningOnly" Then
                    Return ItemState.WarningState
                End If
                ' The first entry with a matching GUID decides the result. A status other than
                ' "ReadOnly" or "WarningOnly" yields OKState.
                Exit For
            End If
        Next p

        Return ItemState.OKState
    End Function

    ''' <summary>
    ''' Метод получения кода подтверждение для регистрации управляющего
    ''' </summary>
    ''' <param name="email"></param>
    ''' <returns></returns>
    Public Shared Function SendConfirmationCode(email As String) As String
        ' The default arguments include procedures, so the first call may run the database merge.
        ' The response is decrypted, parsed as boolean_answer, and its answer field is returned.
        Dim SLF = GetSLFunctions()

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
        SLF.SendConfirmCode(email)
            )
        Dim result_text = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim obj = JsonFunctions.ReadFromString(Of boolean_answer)(result_text)

        Return obj.answer
    End Function

    ''' <summary>
    ''' Метод получения кода подтверждение для регистрации управляющего
    ''' </summary>
    ''' <param name="phone"></param>
    ''' <returns></returns>
    Public Shared Function SendConfirmationSms(phone As String) As String
        ' Same request/decrypt/parse pattern as SendConfirmationCode, sent over SMS and without
        ' procedures.
        Dim SLF = GetSLFunctions(withProcedures:=False)

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
        SLF.SendConfirmCodeSms(phone)
            )
        Dim result_text = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim obj = JsonFunctions.ReadFromString(Of boolean_answer)(result_text)

        Return obj.answer
    End Function
    ''' <summary>
    ''' Trial variant of the SMS code request, also without procedures.
    ''' </summary>
    Public Shared Function SendTrialConfirmationSms(phone As String) As String
        Dim SLF = GetSLFunctions(withProcedures:=False)

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
        SLF.SendConfirmCodeSmsTrial(phone)
            )
        Dim result_text = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim obj = JsonFunctions.ReadFromString(Of boolean_answer)(result_text)

        Return obj.answer
    End Function

    ''' <summary>
    ''' Checks a trial SMS code against the verificationId from the earlier send. Uses the full
    ''' client with procedures.
    ''' </summary>
    Public Shared Function VerifyTrialConfirmationCode(code As String, verificationId As String) As String
        Dim SLF = GetSLFunctions()

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
        SLF.VerifyConfirmCodeSmsTrial(code, verificationId)
            )
        Dim result_text = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim obj = JsonFunctions.ReadFromString(Of boolean_answer)(result_text)

        Return obj.answer
    End Function
    ''' <summary>
    ''' Asks the server about this workplace's trial, using a client without procedures, and returns
    ''' the decrypted answer.
    ''' </summary>
    Public Shared Function CheckWorkplaceTrial2() As String
        Dim SLF = GetSLFunctions(withProcedures:=False)

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
        SLF.CheckWorkplaceTrial()
            )
        Dim result_text = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim obj = JsonFunctions.ReadFromString(Of boolean_answer)(result_text)

        Return obj.answer
    End Function

    ''' <summary>
    ''' Метод проверки кода подтверждения при регистрации управляющего
    ''' </summary>
    ''' <param name="Code"></param>
    ''' <param name="channel"></param>
    ''' <returns></returns>
    Public Shared Function VerifyConfirmation(Code As String, verificationId As String, channel As String) As Boolean
        ' The channel must be "email" or "phone". Any other value sends no request and parses an
        ' empty string.
        Dim SLF = GetSLFunctions()

        Dim result_text As String = String.Empty

        If channel = "email" Then
            result_text = SLF.VerifyConfirmCode(Code, verificationId)
        ElseIf channel = "phone" Then
            result_text = SLF.VerifyConfirmCodeSms(Code, verificationId)
        End If

        Dim result As license_response = JsonFunctions.ReadFromString(Of license_response)(result_text)

        ' The contract number is saved even when the response also reports an error.
        If result.contract_number IsNot Nothing Then
            LicenseStorage.SaveContract(result.contract_number)
        End If
        ' Success needs both an envelope and no error. The license is then applied with the
        ' contract reloaded from storage and written to the temporary file, as in GetLicense.
        If result.license_envelope IsNot Nothing And result.error Is Nothing Then

            Dim license_decrypt As String = SLFunctions.DecryptLicenseGARTARO(result.license_envelope.license, result.license_envelope.license_signature)

            LicenseStorage.SaveContract(result.contract_number)
            ApplyLicense(JsonFunctions.ReadFromString(Of license_unpacked)(license_decrypt), LicenseStorage.LoadContract())
            LicenseFileManager.WriteLicenseFile(result.license_envelope)
            Return True
        Else
            LicenseManager2.Remark = result.error
            Return False
        End If
    End Function

    Public Shared ReadOnly Property ManagersFromServer As List(Of managers)
        Get
            ' An empty list counts as "not loaded", so while the server reports no managers every
            ' read goes back to GetManagersFromServer.
            If _managersFromServer Is Nothing OrElse _managersFromServer.Count = 0 Then
                _managersFromServer = GetManagersFromServer()
            End If
            Return _managersFromServer
        End Get
    End Property

    Public Shared Sub AddServerManager(manager As managers)
        ' Works on the field directly, not through the property, so it never triggers loading.
        If Not _managersFromServer.Contains(manager) Then _managersFromServer.Add(manager)
    End Sub

    Private Shared Function GetManagersFromServer() As List(Of managers)
        Dim ManagersFromServer As New List(Of managers)


        ' In file mode, when the access link check fails, or after IsRegistered was set, managers
        ' are read from the temporary file. If the file has no manager list, the code falls
        ' through to the server request below.
        If Not Settings.VerifyingAccessLink("") Or SLFunctions.licenseParams.useLicenseFromFile Or LicenseManager2.IsRegistered Then
            Try
                Dim file = LicenseFileManager.ReadLicenseFile()

                If file IsNot Nothing AndAlso file.managers IsNot Nothing Then
                    Return file.managers
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка получения списка управляющих из временной лицензии: {0}", ex.Message)
                Throw ex
            End Try
        End If

        Try
            ' Built without procedures to avoid recursion through GetCurrentManagers back into
            ' this method.
            Dim response = JsonFunctions.ReadFromString(Of license_response)(GetSLFunctions(withProcedures:=False).GetLicenseManager())
            If response IsNot Nothing And response.license_envelope IsNot Nothing Then
                ManagersFromServer = JsonFunctions.ReadFromString(Of List(Of managers))(SLFunctions.DecryptLicenseGARTARO(response.license_envelope.license, response.license_envelope.license_signature))
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка получения списка управляющих с сервера лицензий: {0}", ex.Message)
            ' A server failure sets IsRegistered, so the next load takes the file branch above.
            ' The error is still rethrown to the caller.
            LicenseManager2.IsRegistered = True
            Throw ex
        End Try

        ' Returns an empty list when the response carries no envelope.
        Return ManagersFromServer
    End Function

    ''' <summary>
    ''' Дополняет управляющих списком их процедур из базы данных
    ''' </summary>
    ''' <param name="managerList">Список управляющих</param>
    ''' <returns></returns>
    Public Shared Function MergeManagerProcedures(managerList As List(Of managers)) As List(Of managers)
        Dim dordadorListManager = New List(Of managers)()

        ' Only the first call does any work. Later calls return the cached m_Managers whatever
        ' managerList holds.
        If Allowance Then
            ' If DB.OpenDatabaseConnectionBySettingsConfig(False) returns False, m_Managers
            ' becomes an empty list and Allowance still turns False, so the merge is not retried.
            If DB.OpenDatabaseConnectionBySettingsConfig(False) Then

                Dim properties As New ArrayList()
                Dim mds = BO.ManagerBO.GetAll(Nothing)

                ' Outside the Enterprise edition, only database managers whose joined, trimmed
                ' name equals a requested manager's Name are kept, with at most one per requested
                ' manager. The Enterprise branch takes every database manager and ignores
                ' managerList.
                If Not WorkspaceState.ProductEdition = "Enterprise" Then
                    For Each manager In managerList
                        For i = 0 To mds.Manager.Count - 1
                            If manager.Name = (mds.Manager(i).lastname & " " & mds.Manager(i).firstname & " " & mds.Manager(i).middlename).Trim Then
                                Dim manager_guid As String, manager_efrsb As String, manager_fio As String
                                manager_guid = mds.Manager(i).manager_id.ToString
                                manager_efrsb = mds.Manager(i).elrolor_regnum
                                manager_fio = mds.Manager(i).lastname & " " & mds.Manager(i).firstname & " " & mds.Manager(i).middlename

                                Dim mID As Guid = New Guid(manager_guid)

                                Dim dictionaryManager = New Dictionary(Of String, String) From {
                                        {"manager_guid", manager_guid},
                                        {"manager_efrsb", manager_efrsb},
                                        {"manager_fio", manager_fio}
                                    }

                                properties.Add(dictionaryManager)
                                Exit For
                            End If
                        Next i

                    Next

                Else
                    For i = 0 To mds.Manager.Count - 1

                        Dim manager_guid As String, manager_efrsb As String, manager_fio As String
                        manager_guid = mds.Manager(i).manager_id.ToString
                        manager_efrsb = mds.Manager(i).elrolor_regnum
                        manager_fio = mds.Manager(i).lastname & " " & mds.Manager(i).firstname & " " & mds.Manager(i).middlename

                        Dim mID As Guid = New Guid(manager_guid)

                        Dim dictionaryManager = New Dictionary(Of String, String) From {
                            {"manager_guid", manager_guid},
                            {"manager_efrsb", manager_efrsb},
                            {"manager_fio", manager_fio}
                        }

                        properties.Add(dictionaryManager)
                    Next i
                End If

                ' Procedure rows are indexed by procedure_id for the lookups below. ToDictionary
                ' throws if two rows share an id.
                Dim dps As ProcedureDS.ProcedureDataTable = BO.ProcedureBO.GetAll().Procedure
                Dim procedureRows As Dictionary(Of Guid, ProcedureDS.ProcedureRow) = dps.ToDictionary(Function(row) row.procedure_id, Function(row) row)

                ' Each collected manager becomes a new managers entry. Its Name is the untrimmed
                ' "last first middle" string and its efrsb_id is the database registration number.
                For i = 0 To properties.Count - 1
                    Dim manager_dublicate As List(Of procedure) = Nothing

                    Dim manager = New managers()
                    Dim manager_item = DirectCast(properties(i), Dictionary(Of String, String))
                    Dim manager_efrsb As String = manager_item("manager_efrsb")
                    Dim manager_fio As String = manager_item("manager_fio")
                    manager.efrsb_id = manager_efrsb
                    manager.Name = manager_fio

                    ' Only the view's rows for this manager become procedures. verdict_id becomes
                    ' the procedure number and manproc_id becomes procedure_guid.
                    Dim dmps As viewManagerProcedureForLicenseDS = BO.ManagerProcedureBO.GetManagerProcedureForLicense(New Guid(manager_item("manager_guid")))

                    manager_dublicate = New List(Of procedure)()

                    For Each dmp As viewManagerProcedureForLicenseDS.viewManagerProcedureForLicenseRow In dmps.viewManagerProcedureForLicense
                        Dim number As String = dmp.verdict_id
                        Dim dp As ProcedureDS.ProcedureRow = Nothing
                        ' Rows whose procedure_id has no procedure record are skipped.
                        procedureRows.TryGetValue(dmp.procedure_id, dp)
                        If dp IsNot Nothing Then
                            Dim type As String = dp.shortname
                            Dim procedure_guid As String = dmp.manproc_id.ToString()

                            Dim procedurePDJ = New procedure()
                            procedurePDJ.type = type
                            procedurePDJ.number = number
                            procedurePDJ.deptor_name = dmp.fullname
                            procedurePDJ.deptor_inn = dmp.inn
                            procedurePDJ.deptor_ogrn = dmp.ogrn
                            procedurePDJ.deptor_snils = dmp.snils
                            procedurePDJ.procedure_guid = procedure_guid

                            manager_dublicate.Add(procedurePDJ)
                        End If
                    Next

                    manager.proceduresList = manager_dublicate
                    dordadorListManager.Add(manager)
                Next


            End If
            ' Assigned even when the connection failed, so m_Managers is never left from an
            ' earlier state once this runs.
            m_Managers = dordadorListManager
            Allowance = False
        End If

        Return m_Managers
    End Function

    Public Shared Function UpdateManagerLicenses(managerList As ArrayList, Optional removeExisting As Boolean = True) As ArrayList
        ' Runs when a license is applied, or when MergeManagerProcedures has not yet run.
        ' Otherwise the list is returned unchanged.
        If LicenseManager2.IsLicensed Or Allowance Then
            Try
                Dim serverManagers = ManagersFromServer

                If Not serverManagers Is Nothing Then
                    If Not WorkspaceState.ProductEdition = "Enterprise" Then
                        For i = 0 To serverManagers.Count - 1
                            Dim manager = serverManagers(i)
                            ' Double spaces are collapsed once, and the change also lands in the
                            ' cached server manager. For example, a run of three spaces becomes
                            ' two.
                            manager.Name = manager.Name.Replace("  ", " ")
                            ' The name is read as last, first, middle. CreateLicenseItem takes
                            ' (last, middle, first), hence the argument order 0, 2, 1 below. For
                            ' example, "A B C" gives last A, first B, middle C.
                            Dim nameItems() As String = manager.Name.Split(" "c)

                            ' Removes at most one existing entry for this manager. If it has an
                            ' ElrolorNumber, both the name and the number must match; otherwise
                            ' the name alone decides. The loop must exit right after Remove,
                            ' because continuing a For Each over a modified ArrayList throws.
                            If removeExisting Then
                                For Each item As LicenseInfo In managerList
                                    If item.ElrolorNumber IsNot Nothing Then

                                        If item.DisplayName.Trim = manager.Name.Trim And item.ElrolorNumber.Trim = manager.efrsb_id.Trim Then
                                            managerList.Remove(item)
                                            Exit For

                                        End If
                                    Else
                                        If item.DisplayName.Trim = manager.Name.Trim Then
                                            managerList.Remove(item)
                                            Exit For
                                        End If

                                    End If


                                Next
                            End If

                            Dim mgr As LicenseInfo = Nothing

                            ' Names with fewer than three parts are logged and skipped. Parts
                            ' after the third are ignored.
                            If nameItems.Count > 2 Then
                                mgr = CreateLicenseItem(nameItems(0), nameItems(2), nameItems(1), manager.efrsb_id)
                            Else
                                log.InfoFormat("Проблема при получения лицензии для управляющего {0}", manager.Name)
                            End If

                            If mgr IsNot Nothing Then
                                managerList.Add(mgr)
                            End If
                        Next
                    Else
                        ' In the Enterprise edition, the first entry is replaced by a single item
                        ' with blank names.
                        If managerList.Count <> 0 Then
                            managerList.RemoveAt(0)
                        End If
                        Dim mgr As LicenseInfo = CreateLicenseItem("", "", "", "")

                        managerList.Add(mgr)
                    End If
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка обновления списка управляющих : {0}", ex.Message)
            End Try
        End If

        Return managerList
    End Function

    ''' <summary>
    ''' Проверяет, настроено ли подключение к базе данных
    ''' </summary>
    ''' <returns>True - есть подключение, False - нет подключения</returns>
    Public Shared Function IsDatabaseUserValid() As Boolean
        ' Returns False when the connection is not open, or when the only user is "superuser".
        If DB.g_Connection.State <> ConnectionState.Open Then Return False
        Dim uds = BO.UserBO.GetAll(Nothing)
        If uds.User.Count = 1 And uds.User(0).login = "superuser" Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Shared Function CreateLicenseItem(lastName As String, middleName As String, firstName As String, efrsbId As String) As LicenseInfo
        If LicenseManager2.IsLicensed Then
            Dim LicenseBegin As Date
            Dim LicenseEnd As Date

            ' An empty trial_date_start also compares equal to Nothing here, so it takes the
            ' non-trial branch. In the trial branch LicenseEnd keeps Date's default value, and
            ' otherwise it is parsed from tech_support.
            If Not LicenseManager2.CurrentLicense.trial_date_start = Nothing Then
                LicenseBegin = Date.Parse(LicenseManager2.CurrentLicense.trial_date_start)
            Else
                LicenseBegin = New Date(2099, 10, 1)
                LicenseEnd = Date.Parse(LicenseManager2.CurrentLicense.tech_support)
            End If

            Dim terminalCount As Integer = 0
            Try
                ' If terminal_count cannot be read, the error is logged and the count stays 0.
                terminalCount = LicenseManager2.CurrentLicense.terminal_count
            Catch ex As Exception
                log.ErrorFormat("Ошибка при получении ограничения для терминального сервера")
            End Try

            Dim man As LicenseInfo

            ' A positive terminal count selects the LicenseInfo overload that takes it. Otherwise
            ' the overload without it is used.
            If terminalCount > 0 Then
                man = New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, LicenseBegin, True, LicenseManager2.CurrentLicense.debtors_count, LicenseEnd, terminalCount, efrsbId, LicenseManager2.DefaultContractNumber)
            Else
                man = New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, LicenseBegin, True, LicenseManager2.CurrentLicense.debtors_count, LicenseEnd, efrsbId, LicenseManager2.DefaultContractNumber)
            End If

            Return man
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function IsLicenseDateValid() As Boolean
        ' With no license applied there is nothing to validate, so the date counts as valid.
        If Not LicenseManager2.IsLicensed Then Return True

        If Settings.VerifyingAccessLink("") Then
            Dim dateToday = SLFunctions.GetCurrentDate()
            ' The server date is compared with the local clock. TimeSpan.Days truncates toward
            ' zero, so a 10-hour difference gives 0 and passes, while 25 hours gives 1 and fails.
            If (dateToday - Date.Now).Days <> 0 Then
                Return False
            End If
        Else
            ' Without the access link, the temporary file's usage_date decides.
            Dim localLicense = LicenseFileManager.ReadLicenseFile()
            Dim r = LicenseFileManager.IsDateNotInFuture(localLicense.usage_date)
            Return r
        End If

        Return True
    End Function

    Public Shared Function IsManagerLicensed(lastName As String, middleName As String, firstName As String) As Boolean
        If Not LicenseManager2.IsLicensed Then Return False

        ' Same source choice as GetLicense: the license file in file mode or when the link check
        ' fails, otherwise the cached server list.
        If Not Settings.VerifyingAccessLink("") Or SLFunctions.licenseParams.useLicenseFromFile Then
            Return LicenseFileManager.ContainsManager(lastName.Trim & " " & firstName.Trim & " " & middleName.Trim)
        Else

            Try
                Dim managerName = lastName.Trim & " " & firstName.Trim & " " & middleName.Trim
                Dim serverManagers = ManagersFromServer

                For Each manager In serverManagers
                    If manager.Name.Trim = managerName Then
                        Return True
                    End If
                Next
            Catch ex As Exception
                ' Any failure while loading or scanning the server list means "not licensed".
                Return False
            End Try


        End If

        Return False
    End Function

    ''' <summary>
    ''' Получение данных пробного управляющего
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetTrialManagerData() As String
        ' Uses a parameterless SLFunctions, not GetSLFunctions, so no edition, version, contract
        ' or parameters are set on it.
        Dim SLF = New SLFunctions
        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(SLF.GetDataOfTrialManager())
        Dim result_text = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        ' Brackets and double quotes are stripped from the decrypted text. For example, ["x y"]
        ' becomes x y.
        result_text = result_text.Replace("[", "").Replace("]", "").Replace("""", "")
        Return result_text
    End Function

    Public Shared Function GetTrialManagerName() As String
        Dim result_text = GetTrialManagerData()

        Dim FIO As String = String.Empty
        Dim items() As String = result_text.Split(" "c)
        ' Only text with exactly four space-separated parts yields a name, made from the first
        ' three. Any other count returns an empty string.
        If items.Count = 4 Then
            FIO = items(0) & " " & items(1) & " " & items(2)
        End If

        Return FIO
    End Function

    ''' <summary>
    ''' Открытие страницы покупки
    ''' </summary>
    Public Shared Sub OpenDordadorSite()
        Try
            ' Builds a single-quoted JSON-like string from the stored login and password, then
            ' Base64-encodes its UTF-8 bytes into the login query parameter. GetDordadorBuyUrl
            ' builds the same value.
            Dim loginpassword = "{'contract_number': '" + Settings.Instance.ADordadorLogin + "','password': '" + Settings.Instance.ADordadorPassword + "'}"
            Dim encodepass = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(loginpassword))

            ' Process.Start hands the address to the system's default handler. Failures are logged
            ' rather than shown.
            Process.Start("https://shop.example/buy/product/ama/new/?login=" + encodepass)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при открытии shop.example: {0}", ex.Message)
        End Try
    End Sub

    Public Shared Function GetDordadorBuyUrl() As String
        Dim loginpassword = "{'contract_number': '" + Settings.Instance.ADordadorLogin + "','password': '" + Settings.Instance.ADordadorPassword + "'}"
        Dim encodepass = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(loginpassword))
        ' The configured base link loses any trailing slash before the fixed path is appended, so
        ' exactly one slash joins them.
        Dim link As String = String.Format("{0}/buy/product/ama/new/?login={1}", Settings.Instance.DordadorLink.TrimEnd("/"c), encodepass)
        Return link
    End Function

    ''' <summary>
    ''' Перенос рабочего места
    ''' </summary>
    Public Shared Sub MoveWorkplace()
        ' Workplace transfer is allowed only when debtors_count is 0 and technical support is
        ' active. A license must already be applied.
        If LicenseManager2.CurrentLicense.debtors_count <> 0 Then
            Alert.Warning(Form.ActiveForm, "Перенос рабочего места недоступен для вашей комплектации.")
            Return
        End If

        If WorkspaceState.GetStatusRegistred = WorkContext.StatusRegistred.IsSupported Then
            Dim form As New ManagerSearchForm2(ManagerSearchForm2.StartMode.BlockingWorkplace, False)
            form.ShowDialog()
        Else
            Alert.Warning(Form.ActiveForm, "Перенос рабочего места недоступен, так как услуга Технической поддержки по вашему договору не активна.")
        End If
    End Sub

    ''' <summary>
    ''' Отправка кода блокировки для переноса рабочего места
    ''' </summary>
    ''' <param name="secret_key"></param>
    ''' <returns></returns>
    Public Shared Function SendBlockingCode2(secret_key As String, Sum As String) As String
        ' When the envelope carries an error, it is logged and the string "False" is returned
        ' instead of an answer.
        Dim SLF = GetSLFunctions()

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
            SLF.SendBlockingCode(secret_key, Sum)
        )

        If license_envelope_data.error IsNot Nothing Then
            log.Error(license_envelope_data.error)
            Return "False"
        End If

        Dim result_text As String = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim obj = JsonFunctions.ReadFromString(Of boolean_answer)(result_text)

        Return obj.answer
    End Function

    ''' <summary>
    ''' Проверка кода блокировки при переносе места
    ''' </summary>
    ''' <param name="Code"></param>
    ''' <param name="secret_key"></param>
    ''' <returns></returns>
    Public Shared Function VerifyBlockingCode2(Code As String, secret_key As String, verificationId As String) As String
        ' Returns the raw decrypted JSON, or an empty string on a server error. When
        ' blocking_result is True, the local license storage files are deleted, because this
        ' workplace is being released.
        Dim SLF = GetSLFunctions()

        Dim license_envelope_data = JsonFunctions.ReadFromString(Of license_envelope)(
            SLF.VerifyBlockingCode(Code, secret_key, verificationId)
        )

        If license_envelope_data.error IsNot Nothing Then
            log.Error(license_envelope_data.error)
            Return String.Empty
        End If

        Dim result_text As String = SLFunctions.DecryptLicenseGARTARO(license_envelope_data.license, license_envelope_data.license_signature)
        Dim b_w = JsonFunctions.ReadFromString(Of blocking_workplace)(result_text)

        If b_w.blocking_result Then
            LicenseStorage.DeleteStorageFiles()
        End If


        Return result_text
    End Function

    ''' <summary>
    ''' Перенос рабочего места
    ''' </summary>
    ''' <param name="verificationId"></param>
    ''' <returns></returns>
    Public Shared Function TransferWorkplace2(verificationId As String) As Boolean
        ' Same result handling as VerifyConfirmation: save the contract, then on success apply the
        ' license, write the temporary file and return True.
        Dim SLF = GetSLFunctions()
        Dim response As license_response = JsonFunctions.ReadFromString(Of license_response)(
            SLF.TransferWorkplace(verificationId)
        )

        If response.contract_number IsNot Nothing Then
            LicenseStorage.SaveContract(response.contract_number)
        End If
        If response.license_envelope IsNot Nothing And response.error Is Nothing Then

            Dim license_decrypt As String = SLFunctions.DecryptLicenseGARTARO(response.license_envelope.license, response.license_envelope.license_signature)

            LicenseStorage.SaveContract(response.contract_number)
            ApplyLicense(JsonFunctions.ReadFromString(Of license_unpacked)(license_decrypt), LicenseStorage.LoadContract())
            LicenseFileManager.WriteLicenseFile(response.license_envelope)
            Return True
        Else
            LicenseManager2.Remark = response.error
            Return False
        End If
    End Function

    Public Shared Sub SendDiagnosticInfo2(Sum As String)
        Try
            ' Sends ADBPath and Sum. Failures are only logged.
            GetSLFunctions(withProcedures:=False).SendDiagnosticInfo(Settings.Instance.ADBPath, Sum)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке диагностики: {0}", ex.Message)
        End Try
    End Sub

    Public Shared Sub StartSendingLicenseStatus()
        Dim th As New Thread(AddressOf SendLicenseStatus)
        ' The named thread makes the status report identifiable while it runs in the background.
        th.Name = "SendShortlivedLicenseStatus"
        th.Start()
    End Sub

    ''' <summary>
    ''' Reports the state of the stored license file to the server.
    ''' </summary>
    Public Shared Sub SendLicenseStatus()
        Dim lsi As New shortlived_license_info
        Try
            ' Throws when no license is applied. The Catch below turns that into an error status
            ' that is still sent.
            lsi.license_id = LicenseManager2.CurrentLicense.license_id

            Dim fc As String = LicenseStorage.LoadLicense()
            Dim fi As New IO.FileInfo(LicenseStorage.StorageFileNameLicense)

            If String.IsNullOrEmpty(fc) Then
                lsi.error_message = "File empty"
                lsi.status = False
            Else
                Dim lf = JsonFunctions.ReadFromString(Of license_file)(fc)
                lsi.date_record = lf.date_recording.ToString
                lsi.status = True
            End If
            lsi.date_last_modified = fi.LastWriteTime.ToString
            lsi.has_write_permission = SharpUtils.FileHelper.FilePermissions.HasWritePermission(LicenseStorage.StorageFileNameLicense)
            lsi.has_read_permission = SharpUtils.FileHelper.FilePermissions.HasReadPermission(LicenseStorage.StorageFileNameLicense)
            lsi.has_readonly_attribute = fi.IsReadOnly

            ' The checks run in order and each one overwrites error_message, so the last failing
            ' check wins. For example, a file that is unwritable and read-only reports "Has
            ' ReadOnly attribute".
            If Not lsi.has_write_permission Then
                lsi.error_message = "Dosn't has write permission"
                lsi.status = False
            End If
            If Not lsi.has_read_permission Then
                lsi.error_message = "Dosn't has read permission"
                lsi.status = False
            End If
            If lsi.has_readonly_attribute Then
                lsi.error_message = "Has ReadOnly attribute"
                lsi.status = False
            End If
        Catch ex As Exception
            lsi.error_message = ex.Message
            lsi.status = False
        Finally
            ' Finally guarantees the report is sent on every path, including after an exception.
            lsi.SaveToServer()
        End Try

    End Sub


    Public Shared Sub RestoreTrialDatabase(pl As Label)
        ' Downloads the trial database before the label changes. The label is only updated, never
        ' read.
        Dim trialData As String = GetSLFunctions(withProcedures:=False).GetTrialDatabase()

        pl.Text = "Сохранение базы данных"
        Dim statement_data As license_envelope = JsonFunctions.ReadFromString(Of license_envelope)(trialData)
        ' The download is written to a temporary file next to ADBPath, and the Finally below
        ' deletes it.
        Dim file_path As String = IO.Path.Combine(IO.Path.GetDirectoryName(Settings.Instance.ADBPath), "ama_test_procedure.mdb")

        If statement_data.error Is Nothing Then
            Try
                ' DB.CloseDatabaseConnection is called before any file is written or replaced.
                DB.CloseDatabaseConnection()
                Dim statement_data_file As test_procedure_response = JsonFunctions.ReadFromString(Of test_procedure_response)(SLFunctions.DecryptLicenseGARTARO(statement_data.license, statement_data.license_signature))
                IO.File.WriteAllBytes(file_path, Convert.FromBase64String(statement_data_file.file_content_base64))
                ' The MD5 of the bytes written to disk must equal the server's md5. On a mismatch
                ' the error is logged and the current database file is left as is.
                If Util.MD5SUM(IO.File.ReadAllBytes(file_path)) = statement_data_file.md5 Then
                    ' The old database is backed up first. SaveOldDB throws on failure, which
                    ' skips the overwrite.
                    SaveOldDB()
                    IO.File.Copy(file_path, Settings.Instance.ADBPath, True)
                    DB.CheckDatabase()
                Else
                    log.Error("Не совпали контрольные суммы базы данных")
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошиибка при получении триальной базы {0}", ex.Message)
            Finally
                IO.File.Delete(file_path)
            End Try
        Else
            log.ErrorFormat("Ошибка при получении файла БД. {0}", statement_data.error)
        End If
    End Sub

    ''' <summary>
    ''' Сохраняем старую базу
    ''' </summary>
    ''' <exception cref="Exception"></exception>
    Private Shared Sub SaveOldDB()
        ' The backup goes into a "Резервные копии" folder beside AConnectedDBPath. It copies
        ' AConnectedDBPath, not ADBPath.
        Dim j_path As String = IO.Path.Combine(IO.Path.GetDirectoryName(Settings.Instance.AConnectedDBPath), "Резервные копии")
        Dim file_path As String = Settings.Instance.AConnectedDBPath
        Dim fileName As String = String.Empty

        Try
            Dim dt As Date = Date.Now
            ' The name follows ama_YYYY-MM-DD_hh-mm-ss.mdb with zero-padded parts, so backups sort
            ' by time.
            Dim fn As String = String.Format("ama_{0}-{1}-{2}_{3}-{4}-{5}.mdb", dt.Year, dt.Month.ToString().PadLeft(2, "0"c), dt.Day.ToString().PadLeft(2, "0"c), dt.Hour.ToString().PadLeft(2, "0"c), dt.Minute.ToString().PadLeft(2, "0"c), dt.Second.ToString().PadLeft(2, "0"c))
            If Not IO.Directory.Exists(j_path) Then
                IO.Directory.CreateDirectory(j_path)
            End If
            fileName = IO.Path.Combine(j_path, fn)
            ' File.Copy without overwrite throws if a backup with the same second-level name
            ' already exists. The Catch wraps it with the target path.
            IO.File.Copy(file_path, fileName)
        Catch ex As Exception
            Throw New Exception(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'", fileName), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Проверка, выдана ли лицензия пробному управляющему
    ''' </summary>
    Public Shared Function IsTrialManager() As Boolean
        If Not LicenseManager2.IsLicensed Then Return False
        Return LicenseManager2.CurrentLicense.trial_manager
    End Function

    ''' <summary>
    ''' Проверка наличия даты начала пробного периода
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function HasTrialStartDate() As Boolean
        If Not LicenseManager2.IsLicensed Then Return False
        ' Only Nothing means "no start date". An empty string counts as present, unlike the
        ' comparison in CreateLicenseItem.
        Return Not LicenseManager2.CurrentLicense.trial_date_start Is Nothing
    End Function

    Public Shared Sub SaveProcedureToServer(ManagerId As Guid, ManProcId As Guid)

        Try
            ' Reads the first rows of the manager, manager-procedure, procedure and debtor data on
            ' the calling thread. A missing row throws and is logged below.
            Dim md As ManagerDS = BO.ManagerBO.GetById(ManagerId)
            Dim pmd As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(ManProcId)
            Dim prd As ProcedureDS = BO.ProcedureBO.GetById(pmd.ManagerProcedure(0).procedure_id, Nothing)
            Dim dd As DeptorDS = BO.DeptorBO.GetById(pmd.ManagerProcedure(0).deptor_id)

            ' Only building and sending stored_procedure runs on the background thread, using the
            ' data sets read above. Its errors are logged inside the thread.
            Dim thread As New Thread(Sub()
                                         Try
                                             Dim storedProcedure As New stored_procedure()
                                             With storedProcedure
                                                 .procedure = New procedure()
                                                 .license_id = LicenseManager2.CurrentLicense.license_id

                                                 .manager_name = $"{md.Manager(0).lastname} {md.Manager(0).firstname} {md.Manager(0).middlename}"
                                                 .manager_efrsb = md.Manager(0).elrolor_regnum

                                                 .procedure.type = prd.Procedure(0).shortname
                                                 .procedure.number = pmd.ManagerProcedure(0).verdict_id
                                                 .procedure.deptor_name = dd.Deptor(0).fullname
                                                 .procedure.deptor_inn = dd.Deptor(0).inn
                                                 .procedure.deptor_ogrn = dd.Deptor(0).ogrn
                                                 .procedure.deptor_snils = dd.Deptor(0).snils
                                                 .procedure.procedure_guid = pmd.ManagerProcedure(0).manproc_id.ToString()

                                                 .SaveToServer()
                                             End With
                                         Catch ex As Exception
                                             log.ErrorFormat("Ошибка при сохранении процедуры на сервере: {0}", ex.Message)
                                         End Try
                                     End Sub)
            thread.Start()


        Catch ex As Exception
            log.ErrorFormat("Ошибка при сохранении процедуры на сервере: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless handler type for FinishedReceivingLicense, which GetLicense raises.
    ''' </summary>
    Public Delegate Sub LicenseReceivedHandler()
End Class
End Namespace
