' Talks to the license server and keeps the program's license state: it fetches, decrypts and
' applies the license, falls back to the locally stored temporary license when the server cannot
' be used, and enforces edition-specific limits on managers and concurrent users, closing the
' program when they are exceeded. Every server call goes through CreateLicenseFunctions, which
' packs the contract number, product version, edition and a system-info snapshot, and when asked
' adds each licensed manager with procedures built from the local database. Shared state lives in
' LicenseManager2 (current license, flags, remark) and in this class's cached manager lists, which
' are filled once and reused by later checks. LoadLicense is the main entry point, and a failure
' there sets IsRegistered so that later manager lookups read the license file instead of the
' server. Several calls run on background threads and report only through the log.
Imports System.IO
Imports System.Text

Imports GARTARO.ServerLicense.Models

Imports OBVEVO.Data
Imports OBVEVO.Data.ProcedureDS
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.SharpUtils

Imports log4net

Namespace ManagerProcedureForms
Partial Public Class LicenseManager3

    Const managerEndPeriod As Integer = 300
    Private Shared Logger As ILog = LogManager.GetLogger(GetType(LicenseManager3))
    ''' <summary>
    ''' True until BuildManagerProcedures has run once; after that the cached licensedManagers list
    ''' is returned without touching the database again, even if that first run could not open a
    ''' connection and stored an empty list.
    ''' </summary>
    Private Shared managersNotLoaded As Boolean = True
    ''' <summary>
    ''' Result of BuildManagerProcedures. It is returned by reference, so callers that add to the
    ''' returned list, as CreateLicenseFunctions does, change this cache too.
    ''' </summary>
    Private Shared licensedManagers As New List(Of GARTARO.ServerLicense.Models.managers)
    ''' <summary>
    ''' Lazy cache behind ManagersFromServer. Nothing or an empty list means the next read fetches
    ''' again, so an empty answer is requested anew on every access.
    ''' </summary>
    Private Shared cachedServerManagers As List(Of GARTARO.ServerLicense.Models.managers) = Nothing

    ''' <summary>
    ''' Applies a license to the shared state in LicenseManager2. Callers pass either a freshly
    ''' decrypted server license or the one from the temporary license file. Setting IsLicensed here
    ''' is what HasSubscriptionDate, CreateManagerLicense and the other checks rely on before they
    ''' read CurrentLicense.
    ''' </summary>
    Public Shared Sub SetLicenseData(ByVal license As GARTARO.ServerLicense.Models.license_unpacked, ByVal contractNumber As String)
        LicenseManager2.IsLicensed = True
        LicenseManager2.CurrentLicense = license
        LicenseManager2.DefaultContractNumber = contractNumber
    End Sub

    ''' <summary>
    ''' Merges two sources into one list. First come the non-expired local license entries from
    ''' LicenseManager2.ListManagers, named "last first middle". Then each server manager is added
    ''' only if its trimmed name is not already present. Local entries carry no procedures here;
    ''' BuildManagerProcedures adds them later.
    ''' </summary>
    Private Shared Function BuildManagerList() As List(Of GARTARO.ServerLicense.Models.managers)
        Dim result As New List(Of GARTARO.ServerLicense.Models.managers)
        Dim localManagers As ArrayList = LicenseManager2.ListManagers(False)
        If localManagers.Count > 0 Then
            For Each info As LicenseInfo In localManagers
                If info.IsExpired = False Then
                    ' The name is trimmed only at its ends, so an empty middle name leaves "Last
                    ' First" without a trailing space, which keeps it comparable with server
                    ' names.
                    result.Add(New GARTARO.ServerLicense.Models.managers(info.ElrolorNumber, (info.LastName & " " & info.FirstName & " " & info.MiddleName).Trim, Nothing, Nothing))
                End If
            Next
        End If
        Dim serverManagers As List(Of GARTARO.ServerLicense.Models.managers) = ManagersFromServer
        If serverManagers.Count > 0 Then
            ' existing is the same list object as result, so server managers added in this loop
            ' are also checked against, and a name repeated in the server list is added only once.
            Dim existing As List(Of GARTARO.ServerLicense.Models.managers) = result
            For Each serverManager As GARTARO.ServerLicense.Models.managers In serverManagers
                If Not ContainsManagerName(existing, serverManager) Then
                    result.Add(serverManager)
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Compares names after trimming both sides. An empty list, or one without an equal name, gives
    ''' False. Example: "A B C " matches "A B C".
    ''' </summary>
    Private Shared Function ContainsManagerName(ByVal managerList As List(Of GARTARO.ServerLicense.Models.managers), ByVal manager As GARTARO.ServerLicense.Models.managers) As Boolean
        If managerList.Count > 0 Then
            For Each s As GARTARO.ServerLicense.Models.managers In managerList
                If s.Name.Trim = manager.Name.Trim Then
                    Return True
                End If
            Next
        Else
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Central factory for every server call here. The SLFunctions object gets the edition, product
    ''' version and contract number, then a serialized system-info snapshot and a PostgreSQL flag
    ''' through SetParams. With withProcedures True it also attaches the manager list with
    ''' procedures, which reads the local database on the first call; callers that need no
    ''' procedures pass False to skip that.
    ''' </summary>
    Private Shared Function CreateLicenseFunctions(Optional ByVal manager As GARTARO.ServerLicense.Models.managers = Nothing, Optional ByVal withProcedures As Boolean = True) As GARTARO.ServerLicense.SLFunctions
        Dim contractNumber As String = GetContractNumber()
        Dim version As String = Application.ProductVersion
        Dim edition As String = WorkspaceState.ProductEdition
        Dim functions As New GARTARO.ServerLicense.SLFunctions(edition, version, contractNumber)
        Dim snapshot As CreditorClaims.SystemInfo = LicenseManager2.CreateSystemInfo(3)
        If withProcedures Then
            ' BuildManagerProcedures returns its shared cache, so adding manager here also leaves
            ' that manager in the cache for later calls.
            Dim managerList As List(Of GARTARO.ServerLicense.Models.managers) = BuildManagerProcedures(BuildManagerList())
            If manager IsNot Nothing Then
                managerList.Add(manager)
            End If
            functions.SetProcedures(managerList)
        End If
        ' The flag is True only when the connection type setting is exactly "PG".
        Dim isPostgres As Boolean = Settings.Instance.DBConnectionType = "PG"
        functions.SetParams(snapshot.ToString(), isPostgres)
        Return functions
    End Function

    ''' <summary>
    ''' Takes the first non-empty contract number among the stored manager records. It falls back to
    ''' LicenseStore.LoadContract when reading the store throws, when no record has a contract
    ''' number, or when the value found is "0".
    ''' </summary>
    Private Shared Function GetContractNumber() As String
        Dim contractNumber As String = Nothing
        Try
            Dim store As New LicenseStore
            Dim records As ManagerRecordCollection = store.Managers
            If records.Count <> 0 Then
                For i As Integer = 0 To records.Count - 1
                    If Not String.IsNullOrEmpty(records(i).ContractNumber) Then
                        contractNumber = records(i).ContractNumber
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            contractNumber = LicenseStore.LoadContract()
        End Try
        ' Also reached after the Catch branch, so a fallback that returned Nothing or "0" leads to
        ' a second LoadContract call.
        If contractNumber Is Nothing Or contractNumber = "0" Then
            contractNumber = LicenseStore.LoadContract()
        End If
        Return contractNumber
    End Function

    ''' <summary>
    ''' When the database still carries the fixed placeholder identifier, gives it a fresh GUID in
    ''' braced, upper-case text. The local system table is written first. The server is then told on
    ''' a background thread, using a functions object built without procedures, so startup does not
    ''' wait for the upload.
    ''' </summary>
    Public Shared Sub EnsureDatabaseId()
        If SystemBO.GetSystemTableValue("IDDATABASE", Nothing) = "{55010B7E-41F7-4C74-9335-F151098A4708}" Then
            Dim databaseId As String = Guid.NewGuid().ToString("B").ToUpper
            SystemBO.SetSystemTableValue("IDDATABASE", databaseId)
            Dim thread As New System.Threading.Thread(Sub() CreateLicenseFunctions(Nothing, False).SaveDatabaseId(databaseId))
            thread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Raised by LoadLicense once the server answer has been processed, whether it carried a
    ''' license or an error. It is not raised when LoadLicense returns early with the temporary
    ''' license.
    ''' </summary>
    Public Shared Event FinishedReceivingLicense As FinishedReceivingLicenseHandler

    ''' <summary>
    ''' Maps the server's error code to an error type. Only the two blocking types show a modal
    ''' dialog and then end the process with exit code 0. Any other type does nothing, and a failure
    ''' while mapping the code or showing the dialog is only logged.
    ''' </summary>
    Private Shared Sub HandleLicenseError(ByVal errorCode As String)
        Try
            Select Case GARTARO.ServerLicense.ErrorTypes.GetErrorTypeByCode(errorCode)
                Case GARTARO.ServerLicense.ErrorTypes.Types.ERROR_VALIDATE_TECHSUPPORT
                    Dim supportDialog As New SupportExpiredDialog
                    supportDialog.ShowDialog()
                    Environment.Exit(0)
                Case GARTARO.ServerLicense.ErrorTypes.Types.SUBSCRIPTION_EXPIRED
                    Dim errorDialog As New SubscriptionExpiredForm
                    errorDialog.ShowDialog()
                    Environment.Exit(0)
            End Select
        Catch ex As Exception
            Logger.ErrorFormat("Неизвестная ошибка от сервера лицензий {0} : {1}", errorCode, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for the license with an empty login, code and manager name. If the
    ''' registration status is still NotRegistred it is initialized first, then sent as text. On
    ''' success the license is decrypted and applied through SetLicenseData; on error the message
    ''' goes to LicenseManager2.Remark and into the returned response. Unlike LoadLicense, it saves
    ''' nothing to the license file, runs no limit checks and catches no exceptions.
    ''' </summary>
    Public Shared Function FetchLicenseFromServer() As GARTARO.ServerLicense.Models.license_response
        Dim response As New GARTARO.ServerLicense.Models.license_response
        Dim functions As GARTARO.ServerLicense.SLFunctions = CreateLicenseFunctions(Nothing, True)
        If WorkspaceState.GetStatusRegistred = OBVEVO.WorkContext.StatusRegistred.NotRegistred Then
            WorkspaceState.InitializeLicense()
        End If
        Dim status As OBVEVO.WorkContext.StatusRegistred = WorkspaceState.GetStatusRegistred
        Dim serverResponse As GARTARO.ServerLicense.Models.license_response = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_response)(functions.GetLicense(status.ToString(), "", "", ""))
        response.contract_number = serverResponse.contract_number
        If String.IsNullOrEmpty(serverResponse.error) Then
            Dim license As GARTARO.ServerLicense.Models.license_unpacked = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_unpacked)(GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(serverResponse.license_envelope.license, serverResponse.license_envelope.license_signature))
            response.license_unpacked = license
            SetLicenseData(license, serverResponse.contract_number)
        Else
            LicenseManager2.Remark = serverResponse.error
            response.error = serverResponse.error
        End If
        Return response
    End Function

    ''' <summary>
    ''' Main license load. When the access link check fails, or the library is set to use the file,
    ''' it reads the temporary license instead. Otherwise it requests the license with the given
    ''' login, code and manager name. It then either handles the server error, or decrypts, stores
    ''' and applies the license and runs the manager-limit checks, which can end the process. Any
    ''' exception switches to the temporary license and sets IsRegistered, so LoadManagersFromServer
    ''' reads the file from then on.
    ''' </summary>
    Public Shared Function LoadLicense(Optional ByVal manager As GARTARO.ServerLicense.Models.managers = Nothing, Optional ByVal login As String = "", Optional ByVal code As String = "", Optional ByVal managerName As String = "") As GARTARO.ServerLicense.Models.license_response
        Dim result As New GARTARO.ServerLicense.Models.license_response
        Try
            If Not Settings.VerifyingAccessLink("") Or GARTARO.ServerLicense.SLFunctions.licenseParams.useLicenseFromFile Then
                Logger.Debug("Получение информации о лицензии из файла временной лицензии..")
                Return LoadTemporaryLicense(managerName)
            End If
            ' Built before the registration status is initialized. When manager is given, that
            ' manager is sent to the server together with the locally built list.
            Dim functions As GARTARO.ServerLicense.SLFunctions = CreateLicenseFunctions(manager, True)
            If WorkspaceState.GetStatusRegistred = OBVEVO.WorkContext.StatusRegistred.NotRegistred Then
                WorkspaceState.InitializeLicense()
            End If
            Dim status As OBVEVO.WorkContext.StatusRegistred = WorkspaceState.GetStatusRegistred
            Logger.Debug("Загрузка информации о лицензии..")
            Dim str As String = functions.GetLicense(status.ToString(), login, code, managerName)
            Logger.Debug("Загрузка информации о лицензии успешно завершилась.")
            Dim response As GARTARO.ServerLicense.Models.license_response = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_response)(str)
            result.contract_number = response.contract_number

            ' Only logged: a ProPlus, non-Enterprise database with a local manager missing from
            ' the server list still goes on here; the hard stop comes from the counts checked
            ' below.
            If Common.g_IsProPlus AndAlso Not Common.g_IsEnterprise AndAlso Not AreAllManagersLicensed() Then
                Logger.Error("В выбранной базе данных LORDATEC присутствуют арбитражные управляющие НЕ добавленные в договор сервера лицензий!!!")
            End If

            ' An error answer clears the stored license file through
            ' LicenseManager.ClearLicenseFile before HandleLicenseError runs, and that call may
            ' end the process for the two blocking error types. In this branch the returned
            ' response has no license_unpacked.
            If response.error IsNot Nothing Then
                LicenseManager2.Remark = response.error
                result.error = response.error
                LicenseManager.ClearLicenseFile()
                Logger.InfoFormat("Сообщение с сервера лицензий: {0}", response.error)
                HandleLicenseError(response.error_type)
            ElseIf response.license_envelope IsNot Nothing Then
                Logger.Debug("Расшифровка информации о лицензии..")
                Dim documentContent As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(response.license_envelope.license, response.license_envelope.license_signature)
                Logger.Debug("Расшифровка информации о лицензии успешно завершилась.")
                Dim license As GARTARO.ServerLicense.Models.license_unpacked = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_unpacked)(documentContent)
                result.license_unpacked = license
                ' Stored credentials change only when the license carries a login that differs
                ' from the saved one; a license without a login leaves them untouched.
                If (license.rsit_login IsNot Nothing And Settings.Instance.ADordadorLogin <> license.rsit_login) Then
                    Settings.Instance.ADordadorLogin = license.rsit_login
                    Settings.Instance.ADordadorContract = license.rsit_login
                    Settings.Instance.ADordadorPassword = license.rsit_password
                End If

                ' The order matters. The contract number is stored before SetLicenseData, and the
                ' envelope is saved to the license file so that LoadTemporaryLicense can use it on
                ' a later start without the server.
                Logger.Debug("Запись информации о лицензии в файл временной лицензии..")
                LicenseStore.SaveContract(response.contract_number)
                SetLicenseData(license, response.contract_number)
                LicenseManager.SaveLicense(response.license_envelope)
                Logger.Debug("Запись информации о лицензии в файл временной лицензии успешно завершена.")

                ' Runs again after SetLicenseData so that the registration status reflects the
                ' newly applied license.
                WorkspaceState.InitializeLicense()

                ' Runs for every edition. It exits when CurrentLicense is missing and, in
                ' Enterprise, when more users are working at once than the license allows.
                CheckActiveManagerCount(license.active_manager_count, managerName, Nothing)
                'Проверка на количество активных АУ
                If Common.g_IsProPlus AndAlso Not Common.g_IsEnterprise Then
                    ' Example: active_manager_count 4 with manager_count 3 shows the limit warning
                    ' and exits, while 3 with 3 goes on.
                    If license.active_manager_count > license.manager_count Then
                        ShowManagerLimitWarning("")
                        Logger.ErrorFormat("По договору достигнуто максимальное количество арбитражных управляющих - активных АУ: {0}, макс. кол-во АУ: {1}", license.active_manager_count, license.manager_count)
                        Environment.Exit(0)
                    End If
                End If
            End If
            ' The database identifier is only replaced when the local managers pass the edition's
            ' license check, and that check may fetch the server manager list.
            If IsManagerLicenseValid() = True Then
                EnsureDatabaseId()
            End If
            RaiseEvent FinishedReceivingLicense()
            ' GetStatusDB is called up to twice. Analytics attributes are set only when the
            ' database is usable or needs an update, using the contract number from the server
            ' answer and the current database identifier.
            If WorkspaceState.GetStatusDB(True) = DB.StatusDB.UpdateNeeded OrElse WorkspaceState.GetStatusDB(True) = DB.StatusDB.Ok Then
                OBVEVO.Analytics.GoogleAnalytics.Instance().SetAttributes(WorkspaceState.APPVersion.Version.ToString, response.contract_number, SystemBO.GetSystemTableValue("IDDATABASE", Nothing))
            End If
        Catch ex As Exception
            ' Any failure above lands here, including a malformed answer or a failed decryption.
            ' Exceptions raised by LoadTemporaryLicense itself are not caught.
            Logger.ErrorFormat("Ошибка обработки лицензии, используем временную")
            Logger.Error(ex.StackTrace)
            LicenseManager2.IsRegistered = True
            Logger.Debug("Получение информации о лицензии из файла временной лицензии..")
            Return LoadTemporaryLicense(managerName)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds the warning text and shows it over the first open form, or with no owner when no form
    ''' is open. When the message contains the no-free-seats marker and "код ошибки:", the text
    ''' after that marker is shown as the error code. The support email and phone numbers come from
    ''' settings.
    ''' </summary>
    Friend Shared Sub ShowManagerLimitWarning(Optional ByVal message As String = "")
        Dim text As New System.Text.StringBuilder
        text.AppendLine("При попытке авторизоваться произошла ошибка. Причина:").AppendLine()
        text.AppendLine(" - по договору достигнуто максимальное количество арбитражных управляющих.").AppendLine()
        If Not String.IsNullOrEmpty(message) Then
            If (message.Contains("Нет свободных мест для АУ")) Then
                Dim codeIndex As Integer = message.IndexOf("код ошибки:")
                If (codeIndex <> -1) Then
                    ' Example: the message "... код ошибки: 42" gives the substring "код ошибки:
                    ' 42", and removing "код ошибки: " leaves "42".
                    Dim errorCode As String = message.Substring(codeIndex).Replace("код ошибки: ", "")
                    text.AppendFormat("Код ошибки: {0}.", errorCode).AppendLine().AppendLine()
                End If
            End If
        End If
        text.AppendLine("Обратитесь в техническую поддержку: ")
        text.AppendFormat("Email: {0}", Settings.Instance.SupportEmail).AppendLine()
        text.AppendFormat("Телефоны: {0}", String.Join(", ", Settings.Instance.SupportPhoneNumbers)).AppendLine()
        text.AppendLine("Режим работы: пн.-пт. 07.00-19.00(мск)")
        text.Append(vbTab & "             сб.-вс. 10.00-14.00(мск)")
        Dim owner As Form = Nothing
        If Application.OpenForms.Count > 0 Then
            owner = Application.OpenForms(0)
        End If
        Alert.Warning(owner, text.ToString)
    End Sub

    ''' <summary>
    ''' The licence's count of simultaneously active users (active_manager_count) in force: in the
    ''' Enterprise edition the computers working with this database at once may not outnumber it.
    ''' Without a licence, or over the count, the limit warning is shown and the program stops.
    ''' </summary>
    Public Shared Sub CheckActiveManagerCount(ByVal activeManagerCount As Integer, ByVal managerName As String, ByVal owner As IWin32Window)
        ' Runs for every edition, before the Enterprise-only count check below.
        If LicenseManager2.CurrentLicense Is Nothing Then
            Logger.ErrorFormat("Нет лицензии для входа арбитражного управляющего {0}", managerName)
            ShowManagerLimitWarning("")
            Environment.Exit(0)
            Return
        End If
        If Not Common.g_IsEnterprise Then Return
        Dim activeUsers As Integer = LegacyBO.GetActiveUserCount()
        ' A licensed count of zero or below always stops the program. Example: allowed 2 with 3
        ' working users exits, and allowed 2 with 2 working users passes.
        If activeManagerCount <= 0 OrElse activeUsers > activeManagerCount Then
            Logger.ErrorFormat("По договору достигнуто максимальное количество одновременно работающих пользователей - работают: {0}, разрешено: {1}, АУ: {2}", activeUsers, activeManagerCount, managerName)
            ShowManagerLimitWarning("")
            Environment.Exit(0)
        End If
    End Sub

    ''' <summary>
    ''' AndAlso keeps CurrentLicense from being read while IsLicensed is False. An empty or missing
    ''' end date counts as no subscription date.
    ''' </summary>
    Public Shared Function HasSubscriptionDate() As Boolean
        If LicenseManager2.IsLicensed AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.subscription_date_end) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The end date is parsed with the current culture and compared by date only, so the
    ''' subscription already counts as expired on its end date. Example: an end date equal to today
    ''' makes Compare return 0, giving True; an end date of tomorrow gives a positive result, so
    ''' False. An end date that cannot be parsed throws.
    ''' </summary>
    Public Shared Function IsSubscriptionExpired() As Boolean
        If LicenseManager3.HasSubscriptionDate Then
            Dim endDate As DateTime = DateTime.Parse(LicenseManager2.CurrentLicense.subscription_date_end).Date
            If DateTime.Compare(endDate, DateTime.Now.Date) <= 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fallback used by LoadLicense. It reads the stored license file and returns Nothing when
    ''' there is none. It ends the program when the file's usage date check fails. Otherwise it
    ''' applies the stored license with the stored contract number, marks the trial as checked and
    ''' runs the same manager checks as the server path, which may also end the program.
    ''' </summary>
    Private Shared Function LoadTemporaryLicense(ByVal managerName As String) As GARTARO.ServerLicense.Models.license_response
        Dim tempLicensesData As GARTARO.ServerLicense.Models.license_file = LicenseManager.ReadLicenseFile
        If tempLicensesData Is Nothing Then
            Return Nothing
        End If
        ' The exact date rule lives in LicenseManager.IsDateNotInFuture. A failing check here
        ' shows a warning and exits with code 0.
        If Not LicenseManager.IsDateNotInFuture(tempLicensesData.usage_date) Then
            Dim message As String = "Дата запуска программы не совпадает с требуемой"
            Alert.Warning(Nothing, message)
            Logger.Error(message)
            Environment.Exit(0)
            Return Nothing
        End If
        LicenseManager3.SetLicenseData(tempLicensesData.license_unpacked, LicenseStore.LoadContract())
        LicenseManager2.IsTrialChecked = True
        Dim response As New GARTARO.ServerLicense.Models.license_response With {
                        .license_unpacked = tempLicensesData.license_unpacked
                    }
        If Common.g_IsProPlus AndAlso Not Common.g_IsEnterprise AndAlso Not AreAllManagersLicensed() Then
            Logger.Error("В выбранной базе данных LORDATEC присутствуют арбитражные управляющие НЕ добавленные в договор сервера лицензий!!!")
        End If

        CheckActiveManagerCount(response.license_unpacked.active_manager_count, managerName, Nothing)
        Return response
    End Function

    ''' <summary>
    ''' ProPlus needs every local manager to be on the server list, while Lite and Pro need at least
    ''' one. ProPlus is tested first, and an edition with none of these flags gives False.
    ''' </summary>
    Public Shared Function IsManagerLicenseValid() As Boolean
        If Common.g_IsProPlus Then
            Return AreAllManagersLicensed()
        ElseIf Common.g_IsLite OrElse Common.g_IsPro Then
            Return HasAnyLicensedManager()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Compares each local manager's trimmed "last first middle" name with each trimmed server name
    ''' and stops at the first match. A failed or empty database read leaves an empty dataset, which
    ''' gives False. Errors while fetching the server list are not caught and reach the caller.
    ''' </summary>
    Private Shared Function HasAnyLicensedManager() As Boolean
        Dim localManagerDT As ManagerDS = Nothing
        Try
            localManagerDT = ManagerBO.GetAll(Nothing)
            If localManagerDT Is Nothing Then
                localManagerDT = New ManagerDS
            End If
        Catch ex As Exception
            Logger.Error(ex.Message)
            localManagerDT = New ManagerDS
        End Try
        Dim managerFromServer As List(Of GARTARO.ServerLicense.Models.managers) = ManagersFromServer
        If localManagerDT.Manager.Count > 0 Then
            For Each localManager As OBVEVO.Data.ManagerDS.ManagerRow In localManagerDT.Manager
                For Each serverManager As GARTARO.ServerLicense.Models.managers In managerFromServer
                    If serverManager.Name.Trim = String.Concat(localManager.lastname.Trim, " ", localManager.firstname.Trim, " ", localManager.middlename.Trim).Trim Then
                        Return True
                    End If
                Next
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the same name rule as HasAnyLicensedManager, but every local manager must find a match.
    ''' No local managers gives False, not True. Example: local {A, B} with server {A} gives False
    ''' at B; local {A} with server {A, C} gives True.
    ''' </summary>
    Private Shared Function AreAllManagersLicensed() As Boolean
        Dim localManagerDT As ManagerDS = Nothing
        Try
            localManagerDT = ManagerBO.GetAll(Nothing)
            If localManagerDT Is Nothing Then
                localManagerDT = New ManagerDS
            End If
        Catch ex As Exception
            Logger.Error(ex.Message)
            localManagerDT = New ManagerDS
        End Try
        Dim managerFromServer As List(Of GARTARO.ServerLicense.Models.managers) = ManagersFromServer
        If localManagerDT.Manager.Count > 0 Then
            For Each localManager As OBVEVO.Data.ManagerDS.ManagerRow In localManagerDT.Manager
                Dim found As Boolean = False
                For Each serverManager As GARTARO.ServerLicense.Models.managers In managerFromServer
                    If serverManager.Name.Trim = String.Concat(localManager.lastname.Trim, " ", localManager.firstname.Trim, " ", localManager.middlename.Trim).Trim Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Return False
                End If
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks the procedure up in the current license's bad_procedures list. Only the statuses
    ''' "ReadOnly" and "WarningOnly" change the result; no license, no list, no match or any other
    ''' status gives OKState. Guid.ToString yields lower-case hyphenated text and the comparison is
    ''' case-sensitive, so server GUIDs must be in that form to match.
    ''' </summary>
    Public Shared Function GetProcedureState(procedureId As Guid) As ValidationState
        Dim badProcedures As GARTARO.ServerLicense.Models.bad_procedures = If(LicenseManager2.CurrentLicense Is Nothing, Nothing, LicenseManager2.CurrentLicense.bad_procedures)
        If badProcedures Is Nothing Then
            Return ValidationState.OKState
        End If
        For Each badProcedure As GARTARO.ServerLicense.Models.bad_procedure In badProcedures
            If badProcedure.ProcedureGuid = procedureId.ToString Then
                If badProcedure.Status = "ReadOnly" Then
                    Return ValidationState.ReadOnlyState
                ElseIf badProcedure.Status = "WarningOnly" Then
                    Return ValidationState.WarningState
                End If
                ' Only the first entry with this GUID is considered.
                Exit For
            End If
        Next
        Return ValidationState.OKState
    End Function

#Region "Отправка кода подтверждения"

    ''' <summary>
    ''' Pattern shared by the confirmation-code calls below: send the request, parse the JSON
    ''' envelope, decrypt it and return the answer field of the boolean answer as text. Errors from
    ''' the network, parsing or decryption are not caught and reach the caller. This call attaches
    ''' the manager procedures to the request.
    ''' </summary>
    Public Shared Function RequestEmailConfirmCode(ByVal contact As String) As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, True)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.SendConfirmCode(contact))
        Dim decrypted As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Dim answer As GARTARO.ServerLicense.Models.boolean_answer = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.boolean_answer)(decrypted)
        Return answer.answer
    End Function

#End Region

#Region "Подтвердить смену отправляемого кода на sms "

    ''' <summary>
    ''' Same envelope pattern as RequestEmailConfirmCode, but the request is built without manager
    ''' procedures, so it does not read the local database.
    ''' </summary>
    Public Shared Function RequestSmsConfirmCode(ByVal phone As String) As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, False)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.SendConfirmCodeSms(phone))
        Dim decrypted As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Dim answer As GARTARO.ServerLicense.Models.boolean_answer = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.boolean_answer)(decrypted)
        Return answer.answer
    End Function

#End Region

#Region "Подтвердить код получения информации через sms сообщение по номеру телефона"

    ''' <summary>
    ''' Trial variant of the SMS request, also sent without manager procedures.
    ''' </summary>
    Public Shared Function RequestTrialSmsCode(ByVal phone As String) As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, False)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.SendConfirmCodeSmsTrial(phone))
        Dim decrypted As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Dim answer As GARTARO.ServerLicense.Models.boolean_answer = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.boolean_answer)(decrypted)
        Return answer.answer
    End Function

#End Region

#Region "Подтвердить номер мобильного телефона, на который было отправлено sms сообщение"

    ''' <summary>
    ''' Unlike the trial request above, this verification carries the manager list with its
    ''' procedures.
    ''' </summary>
    Public Shared Function VerifyTrialSmsCode(ByVal phone As String, ByVal code As String) As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, True)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.VerifyConfirmCodeSmsTrial(phone, code))
        Dim decrypted As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Dim answer As GARTARO.ServerLicense.Models.boolean_answer = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.boolean_answer)(decrypted)
        Return answer.answer
    End Function

#End Region

#Region "Проверка количества рабочих мест"

    ''' <summary>
    ''' Asks the server about trial workplace availability. It follows the same envelope pattern
    ''' without procedures and returns the server's answer text as it is.
    ''' </summary>
    Public Shared Function CheckTrialWorkplace() As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, False)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.CheckWorkplaceTrial())
        Dim decrypted As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Dim answer As GARTARO.ServerLicense.Models.boolean_answer = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.boolean_answer)(decrypted)
        Return answer.answer
    End Function

#End Region

    ''' <summary>
    ''' Verifies a code through the given channel: "email" and "phone" pick the server call, and any
    ''' other value leaves the result empty. A returned contract number is saved even when the
    ''' answer carries an error. Success needs a license envelope and no error; the license is then
    ''' decrypted, applied with the contract number read back from the store, and saved to the
    ''' license file. On failure the server error goes to LicenseManager2.Remark.
    ''' </summary>
    Public Shared Function VerifyConfirmCode(ByVal contact As String, ByVal code As String, ByVal channel As String) As Boolean
        Dim result As String = String.Empty
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, True)
        If channel = "email" Then
            result = functions.VerifyConfirmCode(contact, code)
        ElseIf channel = "phone" Then
            result = functions.VerifyConfirmCodeSms(contact, code)
        End If
        Dim response As GARTARO.ServerLicense.Models.license_response = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_response)(result)

        If response.contract_number IsNot Nothing Then
            LicenseStore.SaveContract(response.contract_number)
        End If

        If response.license_envelope IsNot Nothing And response.error Is Nothing Then
            Dim documentContent As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(response.license_envelope.license, response.license_envelope.license_signature)
            'Запись ДО в файл TempLicense.lic
            LicenseStore.SaveContract(response.contract_number)
            LicenseManager3.SetLicenseData(JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_unpacked)(documentContent), LicenseStore.LoadContract())
            LicenseManager.SaveLicense(response.license_envelope)
            Return True
        Else
            LicenseManager2.Remark = response.error
            Return False
        End If
    End Function

#Region "Взаимодействие с сервером по управляющим  и их процедурам"

    ''' <summary>
    ''' Returns the cached server manager list, loading it only when the cache is Nothing or empty.
    ''' LoadManagersFromServer rethrows its errors, so a read may throw; in that case nothing is
    ''' cached and the next read tries again.
    ''' </summary>
    Public Shared ReadOnly Property ManagersFromServer() As List(Of GARTARO.ServerLicense.Models.managers)
        Get
            If cachedServerManagers Is Nothing OrElse cachedServerManagers.Count = 0 Then
                cachedServerManagers = LicenseManager3.LoadManagersFromServer()
            End If
            Return cachedServerManagers
        End Get
    End Property

    ''' <summary>
    ''' Adds to the cached list unless Contains finds an equal entry, which depends on how the
    ''' managers type defines equality. The cache must already have been loaded through
    ''' ManagersFromServer.
    ''' </summary>
    Public Shared Sub AddManagerToServerList(ByVal manager As GARTARO.ServerLicense.Models.managers)
        If cachedServerManagers.Contains(manager) = False Then
            cachedServerManagers.Add(manager)
        End If
    End Sub

    ''' <summary>
    ''' Chooses the source. The temporary license file is used when the access link check fails,
    ''' when the library is set to use the file, or when IsRegistered was set after an earlier
    ''' failure; otherwise the server is asked. A file without managers yields an empty list.
    ''' Failures are logged and rethrown, and a server failure also sets IsRegistered, so later
    ''' loads use the file.
    ''' </summary>
    Private Shared Function LoadManagersFromServer() As List(Of GARTARO.ServerLicense.Models.managers)
        Dim managerList As New List(Of GARTARO.ServerLicense.Models.managers)

        If Not Settings.VerifyingAccessLink("") OrElse GARTARO.ServerLicense.SLFunctions.licenseParams.useLicenseFromFile OrElse LicenseManager2.IsRegistered Then
            Try
                Dim tempLicense As GARTARO.ServerLicense.Models.license_file = LicenseManager.ReadLicenseFile
                If tempLicense IsNot Nothing AndAlso tempLicense.managers IsNot Nothing Then
                    Return tempLicense.managers
                End If
                Return New List(Of GARTARO.ServerLicense.Models.managers)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка получения списка управляющих из временной лицензии: {0}", ex.Message)
                Throw
            End Try
        Else
            Try
                Dim licenseResponse1 As GARTARO.ServerLicense.Models.license_response = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_response)(LicenseManager3.CreateLicenseFunctions(Nothing, False).GetLicenseManager())

                ' An answer without an envelope leaves the list empty, so ManagersFromServer
                ' requests it again on its next access.
                If licenseResponse1 IsNot Nothing And licenseResponse1.license_envelope IsNot Nothing Then
                    managerList = JsonFunctions.ReadFromString(Of List(Of GARTARO.ServerLicense.Models.managers))(GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(licenseResponse1.license_envelope.license, licenseResponse1.license_envelope.license_signature))
                End If

            Catch ex As Exception
                Logger.ErrorFormat("Ошибка получения списка управляющих с сервера лицензий: {0}", ex.Message)
                LicenseManager2.IsRegistered = True
                Throw
            End Try
            Return managerList
        End If
    End Function

    ' Обновляем список управляющих
    Public Shared Function BuildManagerProcedures(ByVal managerNames As List(Of GARTARO.ServerLicense.Models.managers)) As List(Of GARTARO.ServerLicense.Models.managers)
        Dim managerList As New List(Of GARTARO.ServerLicense.Models.managers)
        If managersNotLoaded Then
            ' When the connection cannot be opened the loop is skipped, yet the empty list is
            ' still cached and managersNotLoaded is cleared, so no retry happens.
            If DB.OpenDatabaseConnectionBySettingsConfig(False) Then
                Dim managerFieldsList As New ArrayList
                Dim localManagers As ManagerDS = ManagerBO.GetAll(Nothing)
                For Each manager As GARTARO.ServerLicense.Models.managers In managerNames
                    Dim i As Integer = 0
                    Do While (i <= (localManagers.Manager.Count - 1))
                        If manager.Name = String.Concat(New String() {localManagers.Manager(i).lastname, " ", localManagers.Manager(i).firstname, " ", localManagers.Manager(i).middlename}).Trim Then
                            Dim managerId As String = localManagers.Manager(i).manager_id.ToString
                            Dim elrolor_regnum As String = localManagers.Manager(i).elrolor_regnum
                            ' Unlike the matched name, fio is not trimmed, so an empty middle name
                            ' leaves a trailing space in the name sent to the server.
                            Dim fio = String.Concat(New String() {localManagers.Manager(i).lastname, " ", localManagers.Manager(i).firstname, " ", localManagers.Manager(i).middlename})
                            Dim manager_guid As New Guid(managerId)
                            Dim managerFields As New Dictionary(Of String, String)
                            managerFields.Add("manager_guid", managerId)
                            managerFields.Add("manager_efrsb", elrolor_regnum)
                            managerFields.Add("manager_fio", fio)
                            managerFieldsList.Add(managerFields)
                            Exit Do
                        End If
                        i += 1
                    Loop
                Next
                Dim procedures As ProcedureDS.ProcedureDataTable = ProcedureBO.GetAll().Procedure
                ' ToDictionary needs unique procedure_id values and throws on a duplicate. The
                ' dictionary lets each procedure row be found directly while walking the manager's
                ' rows.
                Dim dict = procedures.
                        ToDictionary(Function(p) p.procedure_id, Function(p) p)
                For s As Integer = 0 To managerFieldsList.Count - 1
                    Dim serverManager As New GARTARO.ServerLicense.Models.managers
                    Dim managerFields As Dictionary(Of String, String) = managerFieldsList.Item(s)
                    Dim efrsb_id As String = managerFields.Item("manager_efrsb")
                    Dim manager_name As String = managerFields.Item("manager_fio")
                    serverManager.efrsb_id = efrsb_id
                    serverManager.Name = manager_name
                    Dim managerProcedures As viewManagerProcedureForLicenseDS = ManagerProcedureBO.GetManagerProcedureForLicense(New Guid(managerFields.Item("manager_guid")))
                    Dim procedureList As New List(Of GARTARO.ServerLicense.Models.procedure)
                    'Заполняем массив процедурами
                    For Each row As viewManagerProcedureForLicenseDS.viewManagerProcedureForLicenseRow In managerProcedures.viewManagerProcedureForLicense
                        Dim verdictId As String = row.verdict_id
                        Dim procRow As ProcedureRow = Nothing
                        dict.TryGetValue(row.procedure_id, procRow)
                        If procRow Is Nothing Then
                            Continue For
                        End If
                        Dim shortName As String = procRow.shortname
                        ' The procedure GUID sent to the server is the manager-procedure id, the
                        ' same value SaveProcedureToServer sends as procedure_guid.
                        Dim procedureGuid As String = row.manproc_id.ToString
                        Dim licensedProcedure As New GARTARO.ServerLicense.Models.procedure
                        licensedProcedure.type = shortName
                        licensedProcedure.number = verdictId
                        licensedProcedure.deptor_name = row.fullname
                        licensedProcedure.deptor_inn = row.inn
                        licensedProcedure.deptor_ogrn = row.ogrn
                        licensedProcedure.deptor_snils = row.snils
                        licensedProcedure.procedure_guid = procedureGuid
                        procedureList.Add(licensedProcedure)
                    Next
                    serverManager.proceduresList = procedureList
                    managerList.Add(serverManager)
                Next

            End If
            licensedManagers = managerList
            managersNotLoaded = False
        End If
        Return licensedManagers
    End Function

    ' Обновляем список управляющих
    Public Shared Function UpdateManagerLicenses(ByVal licenses As ArrayList, Optional ByVal removeExisting As Boolean = True) As ArrayList
        If LicenseManager2.IsLicensed = True Or managersNotLoaded Then
            Try
                Dim serverManagers As List(Of GARTARO.ServerLicense.Models.managers) = LicenseManager3.ManagersFromServer
                If serverManagers IsNot Nothing Then
                    If Common.g_IsEnterprise Then
                        ' licenses.Count is used as the condition, so any non-zero count removes
                        ' entry 0.
                        If licenses.Count Then
                            licenses.RemoveAt(0)
                        End If
                        Dim enterpriseLicense As LicenseInfo = CreateManagerLicense("", "", "", "")
                        licenses.Add(enterpriseLicense)
                        Return licenses
                    Else
                        '0 Проверяем для всех управляющих - что они actual
                        For i As Integer = 0 To serverManagers.Count - 1
                            Dim serverManager As GARTARO.ServerLicense.Models.managers = serverManagers(i)
                            ' Double spaces are collapsed once and the name is split on single
                            ' spaces; for example "A B C" gives the parts A, B and C.
                            serverManager.Name = serverManager.Name.Replace("  ", " ")
                            Dim nameParts As String() = serverManager.Name.Split(New Char() {" "c})
                            Dim managerLicense As LicenseInfo = Nothing
                            If removeExisting Then
                                For Each existing As LicenseInfo In licenses
                                    If existing.ElrolorNumber IsNot Nothing Then
                                        ' Removal happens inside the For Each, and Exit For leaves
                                        ' the loop at once, so at most one entry is removed per
                                        ' server manager.
                                        If existing.DisplayName.Trim = serverManager.Name.Trim And existing.ElrolorNumber.Trim = serverManager.efrsb_id.Trim Then
                                            licenses.Remove(existing)
                                            Exit For
                                        End If
                                    Else
                                        If existing.DisplayName.Trim = serverManager.Name.Trim Then
                                            licenses.Remove(existing)
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            ' The parts are passed as last name, middle name (part 2) and first
                            ' name (part 1) to match CreateManagerLicense's parameter order, so "A
                            ' B C" becomes last A, first B, middle C. Names with fewer than three
                            ' parts are only logged and get no license, and parts beyond the third
                            ' are ignored.
                            If nameParts.Count > 2 Then
                                managerLicense = LicenseManager3.CreateManagerLicense(nameParts(0), nameParts(2), nameParts(1), serverManager.efrsb_id)
                            Else
                                Logger.InfoFormat("Проблема при получения лицензии для управляющего {0}", serverManager.Name)
                            End If
                            If managerLicense IsNot Nothing Then
                                licenses.Add(managerLicense)
                            End If
                        Next
                    End If

                End If
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка обновления списка управляющих : {0}", ex.Message)
            End Try
        End If
        Return licenses
    End Function

#End Region

    ''' <summary>
    ''' Returns False when the connection is not open or when the only user is "superuser"; any
    ''' other user list counts as having a regular user.
    ''' </summary>
    Public Shared Function HasRegularUser() As Boolean
        ' Проверка на откртость базы данных
        If DB.g_Connection.State <> ConnectionState.Open Then
            Return False
        End If
        ' Проверка на superuser базы данных
        Dim users As UserDS = UserBO.GetAll(Nothing)
        If users.User.Count = 1 And users.User(0).login = "superuser" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds a LicenseInfo from the current license, or returns Nothing when no license is
    ''' applied. A trial license uses its trial start date; otherwise the start date is fixed far in
    ''' the future and the tech-support date is parsed from the license. A positive terminal count
    ''' selects the constructor that takes it. The display name is "last first middle".
    ''' </summary>
    Public Shared Function CreateManagerLicense(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal efrsbId As String) As LicenseInfo
        If LicenseManager2.IsLicensed Then
            Dim startDate As Date
            Dim techSupportDate As Date
            ' Visual Basic treats Nothing as an empty string when comparing strings, so an empty
            ' trial_date_start also takes the non-trial branch.
            If LicenseManager2.CurrentLicense.trial_date_start <> Nothing Then
                startDate = Date.Parse(LicenseManager2.CurrentLicense.trial_date_start)
            Else
                startDate = New Date(2099, 10, 1)
                techSupportDate = Date.Parse(LicenseManager2.CurrentLicense.tech_support)
            End If
            ' In the trial branch techSupportDate keeps Date's default value.
            Dim terminalCount As Integer = 0

            Try
                ' A failure reading terminal_count is logged and the count stays 0, which selects
                ' the constructor without a terminal count.
                terminalCount = LicenseManager2.CurrentLicense.terminal_count
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при получении ограничения для терминального сервера")
            End Try

            Dim managerLicense As LicenseInfo
            If terminalCount > 0 Then
                managerLicense = New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, startDate, True, LicenseManager2.CurrentLicense.debtors_count, techSupportDate, terminalCount, efrsbId, LicenseManager2.DefaultContractNumber)
            Else
                managerLicense = New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, startDate, True, LicenseManager2.CurrentLicense.debtors_count, techSupportDate, efrsbId, LicenseManager2.DefaultContractNumber)
            End If
            Return managerLicense
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' With no applied license the date is considered valid. Online, the server date must be within
    ''' a day of the local clock, because TimeSpan.Days truncates: 5 hours apart gives 0 and passes,
    ''' while 30 hours apart gives 1 and fails. Offline, the usage date from the license file is
    ''' checked instead.
    ''' </summary>
    Public Shared Function IsLicenseDateValid() As Boolean
        If LicenseManager2.IsLicensed Then
            If Settings.VerifyingAccessLink("") Then
                If (GARTARO.ServerLicense.SLFunctions.GetCurrentDate() - DateTime.Now).Days <> 0 Then
                    Return False
                End If
            Else
                Dim tempLicenseData As GARTARO.ServerLicense.Models.license_file = LicenseManager.ReadLicenseFile
                Return LicenseManager.IsDateNotInFuture(tempLicenseData.usage_date)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds "last first middle" from the trimmed parts and looks it up either in the license file
    ''' or in the server manager list, chosen by the same rule as LoadLicense. Any exception while
    ''' reading the server list gives False, and so does an unlicensed state.
    ''' </summary>
    Public Shared Function IsManagerNameLicensed(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As Boolean
        If LicenseManager2.IsLicensed Then
            If Not Settings.VerifyingAccessLink("") Or GARTARO.ServerLicense.SLFunctions.licenseParams.useLicenseFromFile Then
                Return LicenseManager.HasManagerNamed(lastName.Trim & " " & firstName.Trim & " " & middleName.Trim)
            Else
                Try
                    Dim fullName As String = lastName.Trim & " " & firstName.Trim & " " & middleName.Trim
                    Dim licensedManagersName = ManagersFromServer
                    For Each serverManager As GARTARO.ServerLicense.Models.managers In licensedManagersName
                        If serverManager.Name.Trim = fullName Then
                            Return True
                        End If
                    Next
                Catch ex As Exception
                    Return False
                End Try
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fetches the trial manager data with a parameterless SLFunctions, so the request lacks the
    ''' contract, version and system info that CreateLicenseFunctions adds. Every "[", "]" and
    ''' double quote is removed from the decrypted text before it is returned.
    ''' </summary>
    Public Shared Function GetTrialManagerData() As String
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(New GARTARO.ServerLicense.SLFunctions().GetDataOfTrialManager())
        Dim data As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Return data.Replace("[", "").Replace("]", "").Replace("""", "")
    End Function

    'Наименование карточки АУ в программе
    Public Shared Function GetTrialManagerName() As String
        Dim parts As String() = GetTrialManagerData.Split(" ")
        Dim managerFIO As String = String.Empty 'Объедчиняем ФИО
        If parts.Count = 4 Then
            managerFIO = parts(0) & " " & parts(1) & " " & parts(2)
        End If
        Return managerFIO
    End Function

    ''' <summary>
    ''' Builds a single-quoted, JSON-like text from the saved login and password, encodes its UTF-8
    ''' bytes as Base64 and passes that as the login query parameter. The page is opened with the
    ''' system's default handler. Errors, such as a missing handler, are only logged.
    ''' </summary>
    Public Shared Sub OpenDordadorBuyPage()
        Try
            Dim credentials As String = "{'contract_number': '" & Settings.Instance.ADordadorLogin & "','password': '" & Settings.Instance.ADordadorPassword & "'}"
            Dim encoded As String = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(credentials))
            Process.Start("https://shop.example/buy/product/ama/new/?login=" & encoded)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии shop.example: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same encoding as OpenDordadorBuyPage, but the base address comes from settings.
    ''' TrimEnd removes every trailing slash, so "x/" and "x" give the same address.
    ''' </summary>
    Public Shared Function BuildDordadorBuyUrl() As String
        Dim credentials As String = "{'contract_number': '" & Settings.Instance.ADordadorLogin & "','password': '" & Settings.Instance.ADordadorPassword & "'}"

        Dim encoded As String = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(credentials))
        Return $"{Settings.Instance.DordadorLink.TrimEnd("/"c)}/buy/product/ama/new/?login={encoded}"
    End Function

#Region "ПЕРЕНОС РАБОЧЕГО МЕСТА"

    ''' <summary>
    ''' Workplace transfer is offered only when the license's debtors_count is 0 and technical
    ''' support is active; otherwise a warning names the condition that failed.
    ''' </summary>
    Public Shared Sub MoveWorkplace()
        If LicenseManager2.CurrentLicense.debtors_count <> 0 Then
            Alert.Warning(Form.ActiveForm, "Перенос рабочего места недоступен для вашей комплектации.")
        Else
            If WorkspaceState.GetStatusRegistred = OBVEVO.WorkContext.StatusRegistred.IsSupported Then
                Dim searchForm As New ManagerSearchForm2(ManagerSearchForm2.SearchMode.BlockingWorkplace, False)
                searchForm.ShowDialog()
            Else
                Alert.Warning(Form.ActiveForm, "Перенос рабочего места недоступен, так как услуга Технической поддержки по вашему договору не активна.")
            End If
        End If
    End Sub

#Region "5.1 Отправка кода блокировки рабочего места пользователя"
    ''' <summary>
    ''' Asks the server to send a workplace blocking code for the contract to the given contact. An
    ''' error in the envelope is logged and returned as the text "False"; otherwise the decrypted
    ''' boolean answer is returned as text.
    ''' </summary>
    Public Shared Function RequestWorkplaceBlock(ByVal contractNumber As String, ByVal contact As String) As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, True)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.SendBlockingCode(contractNumber, contact))
        If envelope.error IsNot Nothing Then
            Logger.Error(envelope.error)
            Return "False"
        End If
        Return JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.boolean_answer)(GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)).answer
    End Function
#End Region

#Region "5.2 Подтверждение кода блокировки рабочего места пользователя"

    ''' <summary>
    ''' Sends the blocking code for confirmation, and an error answer is logged and gives an empty
    ''' string. When the decrypted answer reports a successful blocking, the locally stored license
    ''' files are deleted. Otherwise the decrypted JSON is returned whatever the blocking result, so
    ''' the caller can read it.
    ''' </summary>
    Public Shared Function ConfirmWorkplaceBlock(ByVal contractNumber As String, ByVal contact As String, ByVal code As String) As String
        Dim functions As GARTARO.ServerLicense.SLFunctions = LicenseManager3.CreateLicenseFunctions(Nothing, True)
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(functions.VerifyBlockingCode(contractNumber, contact, code))
        If envelope.error IsNot Nothing Then
            Logger.Error(envelope.error)
            Return String.Empty
        End If
        Dim decrypted As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature)
        Dim blocking As GARTARO.ServerLicense.Models.blocking_workplace = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.blocking_workplace)(decrypted)
        If blocking.blocking_result = True Then
            LicenseStore.DeleteStoredFiles()
        End If
        Return decrypted
    End Function

#End Region

#Region "5.3 Передача рабочего места при переустановке Windows на другом рабочем месте"
    ''' <summary>
    ''' Same flow as VerifyConfirmCode, but with the transfer code. Any contract number is saved; an
    ''' envelope without an error is decrypted, applied and saved; otherwise the error goes to
    ''' LicenseManager2.Remark and the result is False.
    ''' </summary>
    Public Shared Function TransferWorkplace2(ByVal code As String) As Boolean
        Dim response As GARTARO.ServerLicense.Models.license_response = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_response)(LicenseManager3.CreateLicenseFunctions(Nothing, True).TransferWorkplace(code))
        If response.contract_number IsNot Nothing Then
            LicenseStore.SaveContract(response.contract_number)
        End If
        If response.license_envelope IsNot Nothing And response.error Is Nothing Then
            Dim documentContent As String = GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(response.license_envelope.license, response.license_envelope.license_signature)
            'Запись ДО в файл TempLicense.lic
            LicenseStore.SaveContract(response.contract_number)
            LicenseManager3.SetLicenseData(JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_unpacked)(documentContent), LicenseStore.LoadContract())
            LicenseManager.SaveLicense(response.license_envelope)
            Return True
        Else
            LicenseManager2.Remark = response.error
            Return False
        End If
    End Function
#End Region

#End Region

#Region "Отправка диагностической информации"
    ''' <summary>
    ''' Sends the database path and the given description through a functions object built without
    ''' procedures; any failure is only logged.
    ''' </summary>
    Public Shared Sub SendDiagnostics(ByVal description As String)
        Try
            LicenseManager3.CreateLicenseFunctions(Nothing, False).SendDiagnosticInfo(Settings.Instance.ADBPath, description)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при отправке диагностики: {0}", ex.Message)
        End Try
    End Sub
#End Region

#Region "Отправка информации о файле ДО"
    ''' <summary>
    ''' Runs SendLicenseStatus on a named background thread, so the caller does not wait for the
    ''' file checks or the upload.
    ''' </summary>
    Public Shared Sub StartSendingLicenseStatus()
        Dim statusThread As New System.Threading.Thread(AddressOf LicenseManager3.SendLicenseStatus) With {
                .Name = "SendShortlivedLicenseStatus"
            }
        statusThread.Start()
    End Sub
    ''' <summary>
    ''' Reports the state of the stored license file to the server. An empty file, missing write
    ''' permission, missing read permission and the read-only attribute each set status to False.
    ''' The checks run in that order and each one overwrites error_message, so the last failing
    ''' check is the one reported. Any exception, including a missing current license, becomes the
    ''' message, and the Finally block uploads the report in every case.
    ''' </summary>
    Public Shared Sub SendLicenseStatus()
        Dim info As New GARTARO.ServerLicense.Models.shortlived_license_info()
        Try
            info.license_id = LicenseManager2.CurrentLicense.license_id
            Dim content As String = LicenseStore.LoadLicense()
            Dim fileInfo As FileInfo = New FileInfo(LicenseStore.StorageFileNameLicense)
            If String.IsNullOrEmpty(content) Then
                info.error_message = "File empty"
                info.status = False
            Else
                Dim licenseFile As GARTARO.ServerLicense.Models.license_file = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_file)(content)
                info.date_record = licenseFile.date_recording.ToString()
                info.status = True
            End If
            info.date_last_modified = fileInfo.LastWriteTime.ToString()
            info.has_write_permission = FileHelper.FilePermissions.HasWritePermission(LicenseStore.StorageFileNameLicense)
            info.has_read_permission = FileHelper.FilePermissions.HasReadPermission(LicenseStore.StorageFileNameLicense)
            info.has_readonly_attribute = fileInfo.IsReadOnly
            If info.has_write_permission = False Then
                info.error_message = "Dosn't has write permission"
                info.status = False
            End If
            If info.has_read_permission = False Then
                info.error_message = "Dosn't has read permission"
                info.status = False
            End If
            If info.has_readonly_attribute = True Then
                info.error_message = "Has ReadOnly attribute"
                info.status = False
            End If
        Catch ex As Exception
            info.error_message = ex.Message
            info.status = False
        Finally
            info.SaveToServer()
        End Try
    End Sub
#End Region

#Region "Подшивка триальной базы"
    ''' <summary>
    ''' Replaces the working database with a trial one from the server. The answer is decrypted, its
    ''' Base64 content is written to a temporary file next to the database, and that file's MD5 is
    ''' compared with the server's value. Only on a match is the old database backed up, overwritten
    ''' and checked, and the connection is closed first so the file is not in use. The label is set
    ''' directly, which in Windows Forms needs the thread that owns it.
    ''' </summary>
    Public Shared Sub DownloadTrialDatabase(ByVal statusLabel As Label)
        Dim result As String = LicenseManager3.CreateLicenseFunctions(Nothing, False).GetTrialDatabase()
        statusLabel.Text = "Сохранение базы данных"
        Dim envelope As GARTARO.ServerLicense.Models.license_envelope = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.license_envelope)(result)

        Dim tempPath As String = Path.Combine(Path.GetDirectoryName(Settings.Instance.ADBPath), "ama_test_procedure.mdb")
        If envelope.error Is Nothing Then
            Try
                DB.CloseDatabaseConnection()
                Dim trialDatabase As GARTARO.ServerLicense.Models.test_procedure_response = JsonFunctions.ReadFromString(Of GARTARO.ServerLicense.Models.test_procedure_response)(GARTARO.ServerLicense.SLFunctions.DecryptLicenseGARTARO(envelope.license, envelope.license_signature))
                File.WriteAllBytes(tempPath, System.Convert.FromBase64String(trialDatabase.file_content_base64))
                ' On a mismatch only a log entry is written and the existing database file is left
                ' as it is.
                If Util.MD5SUM(File.ReadAllBytes(tempPath)) = trialDatabase.md5 Then
                    ' If the backup throws, the Catch below logs it and the database is not
                    ' overwritten.
                    LicenseManager3.BackupOldDatabase()
                    File.Copy(tempPath, Settings.Instance.ADBPath, True)
                    DB.CheckDatabase()
                Else
                    Logger.Error("Не совпали контрольные суммы базы данных")
                End If
            Catch ex As Exception
                Logger.ErrorFormat("Ошиибка при получении триальной базы {0}", ex.Message)
            Finally
                ' Runs on success, on mismatch and on error alike; File.Delete does not throw when
                ' the file does not exist.
                File.Delete(tempPath)
            End Try
        Else
            Logger.ErrorFormat("Ошибка при получении файла БД. {0}", envelope.error)
        End If
    End Sub

#Region "Копирование старой базы "
    ''' <summary>
    ''' Copies the connected database into a "Резервные копии" folder beside it, creating the folder
    ''' when needed. The file name comes from the local time with two-digit month, day, hour, minute
    ''' and second; for example, month 3 becomes "03". File.Copy does not overwrite, so a second
    ''' backup within the same second fails, and any failure is rethrown with the target path in its
    ''' message.
    ''' </summary>
    Private Shared Sub BackupOldDatabase()
        Dim backupFolder As String = IO.Path.Combine(IO.Path.GetDirectoryName(Settings.Instance.AConnectedDBPath), "Резервные копии")
        Dim pathBase As String = Settings.Instance.AConnectedDBPath
        Dim targetPath As String = ""
        Try
            Dim now As DateTime = DateTime.Now
            Dim fileName As String = String.Format("ama_{0}-{1}-{2}_{3}-{4}-{5}.mdb", now.Year, now.Month.ToString().PadLeft(2, "0"c), now.Day.ToString().PadLeft(2, "0"c), now.Hour.ToString().PadLeft(2, "0"c), now.Minute.ToString().PadLeft(2, "0"c), now.Second.ToString().PadLeft(2, "0"c))
            If Not IO.Directory.Exists(backupFolder) Then
                IO.Directory.CreateDirectory(backupFolder)
            End If
            targetPath = IO.Path.Combine(backupFolder, fileName)
            IO.File.Copy(pathBase, targetPath)
        Catch ex As Exception
            Throw New Exception($"Ошибка при копировании старой базы в папку «Резервные копии» '{targetPath}'", ex)
        End Try
    End Sub

#End Region

#End Region

#Region "Проверка триальный ли аккаунт"

    ''' <summary>
    ''' Reads the trial_manager flag of the applied license, and gives False when no license is
    ''' applied.
    ''' </summary>
    Public Shared Function IsTrialManager() As Boolean
        If LicenseManager2.IsLicensed Then
            Return LicenseManager2.CurrentLicense.trial_manager
        End If
        Return False
    End Function

#End Region

#Region "Проверка наличия  триального периода"

    ''' <summary>
    ''' A trial counts as started when the license carries any trial start value, even an empty
    ''' string, because only Nothing is tested here.
    ''' </summary>
    Public Shared Function IsTrialStarted() As Boolean
        If LicenseManager2.IsLicensed Then
            Return (LicenseManager2.CurrentLicense.trial_date_start IsNot Nothing)
        End If
        Return False
    End Function

#End Region

#Region "Отправка сохраненной процедуры на сервер лицензий"
    ''' <summary>
    ''' Reads the manager, the manager-procedure, its procedure and its debtor on the calling
    ''' thread, always from row 0. The stored procedure is then built and uploaded on a background
    ''' thread. Missing rows throw and are logged by the outer Catch, while upload failures are
    ''' logged inside the thread. CurrentLicense is read when the thread runs, not when this method
    ''' is called.
    ''' </summary>
    Public Shared Sub SaveProcedureToServer(ByVal managerId As Guid, ByVal manProcId As Guid)
        Try
            Dim managerData As ManagerDS = ManagerBO.GetById(managerId)
            Dim managerProcedureData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            Dim procedureData As ProcedureDS = ProcedureBO.GetById(managerProcedureData.ManagerProcedure(0).procedure_id, Nothing, Nothing)
            Dim deptorData As DeptorDS = DeptorBO.GetById(managerProcedureData.ManagerProcedure(0).deptor_id)
            Dim saveThread As New System.Threading.Thread(
                Sub()
                    Try
                        Dim storedProcedure As New GARTARO.ServerLicense.Models.stored_procedure()
                        storedProcedure.procedure = New GARTARO.ServerLicense.Models.procedure()
                        storedProcedure.license_id = LicenseManager2.CurrentLicense.license_id
                        storedProcedure.manager_name = $"{managerData.Manager(0).lastname} {managerData.Manager(0).firstname} {managerData.Manager(0).middlename}"
                        storedProcedure.manager_efrsb = managerData.Manager(0).elrolor_regnum
                        storedProcedure.procedure.type = procedureData.Procedure(0).shortname
                        storedProcedure.procedure.number = managerProcedureData.ManagerProcedure(0).verdict_id
                        storedProcedure.procedure.deptor_name = deptorData.Deptor(0).fullname
                        storedProcedure.procedure.deptor_inn = deptorData.Deptor(0).inn
                        storedProcedure.procedure.deptor_ogrn = deptorData.Deptor(0).ogrn
                        storedProcedure.procedure.deptor_snils = deptorData.Deptor(0).snils
                        storedProcedure.procedure.procedure_guid = managerProcedureData.ManagerProcedure(0).manproc_id.ToString
                        storedProcedure.SaveToServer()
                    Catch saveError As Exception
                        Logger.ErrorFormat("Ошибка при сохранении процедуры на сервере: {0}", saveError.Message)
                    End Try
                End Sub)
            saveThread.Start()
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при сохранении процедуры на сервере: {0}", ex.Message)
        End Try
    End Sub
#End Region

#Region "Уведомление об отсутствии свободных мест для должников"
    ''' <summary>
    ''' Shows the debtor-limit warning over the given owner, or with no owner by default.
    ''' </summary>
    Public Shared Sub ShowDebtorLimitReached(Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)
        Alert.Warning(owner,
                      "ВНИМАНИЕ! В текущей редакции программы исчерпано доступное число должников." & vbCrLf &
                      $"Обратитесь в отдел продаж {"+7 (000) 555-01-23"}.")
    End Sub
#End Region

    ''' <summary>
    ''' Signature of the FinishedReceivingLicense event; its handlers take no arguments.
    ''' </summary>
    Public Delegate Sub FinishedReceivingLicenseHandler()

End Class
End Namespace
