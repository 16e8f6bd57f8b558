' Connects a manager search and registration form to the licensing, manager-storage and registry
' services by implementing IBridgeManagerSearch, whose methods mostly receive JSON text or plain
' strings and return strings or Booleans. Slow calls run on a BackgroundWorker or through a
' delegate's BeginInvoke. Meanwhile the calling thread spins on Application.DoEvents until the
' work ends, so each public method looks synchronous to its caller while the form keeps
' repainting. Worker results come back through private fields such as _sendCodeResult, and the
' busy picture box is toggled through stored callbacks. The registration path ContractStart, then
' ContractReg or ContractRegEmail, then ContractRegConfirm shares _trialId, while saveManagerInfo
' passes _searchModel, _managerId and _licenseInfo on to UpdateManagerSro and
' OpenLoginAfterRegistration.
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models
Imports GARTARO.ServerLicense.Ralt
Imports GARTARO.Data.CS
Imports Interop.Mimelio
Imports Interop.Mimelio.efrsb
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal
Imports OBVEVO.WebForms.ManagerSearchForm
Imports OBVEVO.Domain.Address

Namespace CreditorClaims
''' <summary>
''' Holds one ManagerSearchForm2 for its whole life and works on that form's controls directly, so
''' an instance serves only the form passed to its constructor.
''' </summary>
Public Class ManagerSearchBridge
    Implements IBridgeManagerSearch

    ''' <summary>
    ''' Метод делегат выполняющийся в основном потоке
    ''' </summary>
    Public Delegate Sub VisibilityAction()

    ''' <summary>
    ''' Signature for the end-of-registration step; _closeFormCallback binds it to
    ''' OpenLoginAfterRegistration.
    ''' </summary>
    Public Delegate Sub CloseFormAction()

    ''' <summary>
    ''' Parameterless callback type that nothing in this class creates or invokes.
    ''' </summary>
    Public Delegate Sub VoidCallback()

    ''' <summary>
    ''' Визуализация контрола в нужном потоке
    ''' </summary>
    Private _showPictureBoxCallback As VisibilityAction = AddressOf ShowPictureBox
    ''' <summary>
    ''' Скрытие контрола в нужном потоке
    ''' </summary>
    Private _hidePictureBoxCallback As VisibilityAction = AddressOf HidePictureBox
    ''' <summary>
    ''' Визуализация контрола прогресса проверки базы в нужном потоке
    ''' </summary>
    Private _showProgressCallback As VisibilityAction = AddressOf ShowProgressLabel
    ''' <summary>
    ''' Скрытие контрола прогресса проверки базы в нужном потоке
    ''' </summary>
    Private _hideProgressCallback As VisibilityAction = AddressOf HideProgressLabel
    ''' <summary>
    ''' Закрытие формы и вызов рассчет подтодрждения в основном потоке
    ''' </summary>
    Private _closeFormCallback As CloseFormAction = AddressOf OpenLoginAfterRegistration

    ''' <summary>
    ''' Shared by StartContract, ResendCode, RegisterContract, RegisterEmailRequest and the
    ''' parameterless ContractRegConfirm, which all go through the _trialId that this client's
    ''' ContractStart produced.
    ''' </summary>
    Private ReadOnly _raltApi As New RaltAPI
    ''' <summary>
    ''' Stays Nothing until StartContract succeeds; afterwards ContractStart switches to ResendCode
    ''' and the later registration steps send this id to the server.
    ''' </summary>
    Private _trialId As String = Nothing
    ''' <summary>
    ''' Set only after a manager login was obtained; OpenLoginAfterRegistration reads it and clears
    ''' it, so the completion wizard can appear at most once for each registration.
    ''' </summary>
    Private _registered As Boolean = False

    ''' <summary>
    ''' Result fields written by worker threads and read by the public wrappers after their DoEvents
    ''' loops. A field is overwritten only when its worker reaches the assignment, so a worker that
    ''' throws leaves the value from the previous call in place.
    ''' </summary>
    Private _sendCodeResult As String = String.Empty
    Private _verifyCodeResult As String = String.Empty
    Private _trialCodeResult As String = String.Empty
    ''' <summary>
    ''' Default returned by getDataOfTrialManager when the server is unreachable or the request
    ''' fails, because LoadTrialManagerData replaces it only on success.
    ''' </summary>
    Private _trialManagerData As String = "Тестов Тест Тестович 999999"
    Private _blockingCodeResult As String = String.Empty
    Private _verifyBlockingResult As String = String.Empty

    ''' <summary>
    ''' Filled by OnSaveManagerWork or SaveEnterpriseManager and read later by registerContractOld,
    ''' so the older registration dialog can reuse the names and registry number entered on the
    ''' form.
    ''' </summary>
    Private _searchModel As ManagerSearchModel
    ''' <summary>
    ''' Must be set before UpdateManagerSro runs, because that method loads the manager row by this
    ''' id.
    ''' </summary>
    Private _managerId As Guid
    Private _form As ManagerSearchForm2
    ''' <summary>
    ''' Created once a license is received; the ApplyKeyWizard in OpenLoginAfterRegistration needs
    ''' it, and its Login decides whether registration counts as complete.
    ''' </summary>
    Private _licenseInfo As LicenseInfo
    Private _transferResult As Boolean

    ''' <summary>
    ''' The logger is named after the form type, so entries from this bridge appear under the form's
    ''' name in the log4net output.
    ''' </summary>
    Private Shared _logger As log4net.ILog = LogManager.GetLogger(GetType(ManagerSearchForm2))

    ''' <summary>
    ''' Экземпляр картроллера
    ''' </summary>
    ''' <remarks></remarks>
    Sub New(troller As ManagerSearchForm2)
        ' The form must already exist and own its window handle, because the worker methods call
        ' _form.Invoke to reach its controls.
        _form = troller
    End Sub

    ''' <summary>
    ''' Визуализация контрола в основном потоке приложения
    ''' </summary>
    Public Sub ShowPictureBox()
        ' Touches a form control, so it must run on the UI thread: directly from a public wrapper,
        ' or through _form.Invoke from a worker.
        _form.PictureBox1.Visible = True
    End Sub

    ''' <summary>
    ''' Скрытие контрола в основном потоке приложения
    ''' </summary>
    Public Sub HidePictureBox()
        _form.PictureBox1.Visible = False
    End Sub

    ''' <summary>
    ''' Визуализация контрола прогресса проверки базы в основном потоке приложения
    ''' </summary>
    Public Sub ShowProgressLabel()
        _form.lblProgress.Visible = True
    End Sub

    ''' <summary>
    ''' Скрытие контрола прогресса проверки базы в основном потоке приложения
    ''' </summary>
    Public Sub HideProgressLabel()
        _form.lblProgress.Visible = False
    End Sub

    ''' <summary>
    ''' Turns the Boolean from Settings.VerifyingAccessLink into "True" or "False", because the
    ''' interface returns strings.
    ''' </summary>
    Public Function VerifyConnection() As String Implements IBridgeManagerSearch.VerifyConnection
        Return Settings.VerifyingAccessLink().ToString()
    End Function

    ''' <summary>
    ''' открыть в браузере
    ''' </summary>
    Public Sub openPublicLink(ByVal eEfrsbSetting As String) Implements IBridgeManagerSearch.openPublicLink
        ' An empty string is ignored with no log entry; a non-empty value is opened only if
        ' IsBrowserLink accepts it.
        If eEfrsbSetting <> String.Empty Then
            If IsBrowserLink(eEfrsbSetting) Then
                System.Diagnostics.Process.Start(eEfrsbSetting)
            Else
                _logger.ErrorFormat("Недопустимая ссылка: {0}", eEfrsbSetting)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts only absolute http, https or mailto URIs after trimming. A path such as C:\tool.exe
    ''' parses as a file URI and is rejected, so Process.Start never gets a local program or
    ''' document from this bridge. Nothing or text that does not parse returns False.
    ''' </summary>
    Private Shared Function IsBrowserLink(ByVal link As String) As Boolean
        Dim parsed As Uri = Nothing
        If link Is Nothing OrElse Not Uri.TryCreate(link.Trim(), UriKind.Absolute, parsed) Then
            Return False
        End If
        Return parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps OrElse parsed.Scheme = Uri.UriSchemeMailto
    End Function

    ''' <summary>
    ''' Runs OnSaveManagerWork with the JSON text as the worker argument and pumps messages until
    ''' the worker stops. The caller gets no value, so outcomes show up only through the form
    ''' closing, DialogResult, alerts and the fields this work sets.
    ''' </summary>
    Public Sub saveManagerInfo(ByVal Sum As String) Implements IBridgeManagerSearch.saveManagerInfo
        Dim as_ As New BackgroundWorker()
        AddHandler as_.DoWork, AddressOf OnSaveManagerWork
        If Not as_.IsBusy Then
            as_.RunWorkerAsync(Sum)
        End If
        Do While as_.IsBusy
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Returns the full product version string from AppInfo unchanged.
    ''' </summary>
    Public Function GetVarsionPAU() As String Implements IBridgeManagerSearch.GetVarsionPAU
        Return AppInfo.ProductVersionFull
    End Function

    ''' <summary>
    ''' Срабатывает в конце регистрации пользователя, закрывает триальный период
    ''' </summary>
    Public Sub OpenLoginAfterRegistration()
        ' Shows the completion wizard only when all of these hold: a login was produced, a license
        ' item exists, the current license has no trial start date, and there is more than one
        ' manager. On the trial or single-manager path the auto-login settings written in
        ' OnSaveManagerWork are used instead.
        If _registered _
           And _licenseInfo IsNot Nothing _
           AndAlso (String.IsNullOrEmpty(LicenseManager2.CurrentLicense.trial_date_start) And ManagerBO.GetManagersCount > 1) Then

            ' The form is hidden before ShowCompletion so that only the wizard is visible;
            ' clearing _registered afterwards keeps a second call from reopening it.
            _form.Visible = False
            Dim ay As New ApplyKeyWizard(_licenseInfo)
            ay.ShowCompletion(_form)
            _registered = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on the BackgroundWorker thread, so form controls are reached only through Invoke or
    ''' InvokeRequired checks. The argument is the JSON text of a ManagerSearchModel. The Enterprise
    ''' edition skips licensing and only stores the manager locally. Other editions request a
    ''' license for the manager, then restore the trial database or create a manager record, set up
    ''' auto-login, and close the form.
    ''' </summary>
    Public Sub OnSaveManagerWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)

        _form.Invoke(_showPictureBoxCallback)
        Dim eEfrsbSetting = cal_group_title.Argument.ToString
        ' The Enterprise branch returns early, so it has its own hide call; the Finally block
        ' below belongs to the non-Enterprise Try only.
        If WorkspaceState.ProductEdition = "Enterprise" Then
            SaveEnterpriseManager(eEfrsbSetting)
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
            Return
        End If

        Try
            Dim javaScriptSerializer As New JavaScriptSerializer()
            _searchModel = javaScriptSerializer.Deserialize(Of ManagerSearchModel)(eEfrsbSetting)

            ' Control characters are cleared from the name parts before they are used to build fio
            ' and to check for duplicates.
            FixManagerSearchModel(_searchModel)
            ' An fio missing from the JSON is built as last, first and middle names joined by
            ' single spaces. For example, "Иванов", "" and "Петрович" give "Иванов  Петрович", and
            ' the Replace below turns that into "Иванов Петрович". Replace makes a single pass, so
            ' three spaces in a row become two.
            If _searchModel.fio Is Nothing Or _searchModel.fio = String.Empty Then _searchModel.fio = _searchModel.lastName.Trim() + " " + _searchModel.firstName.Trim() + " " + _searchModel.middleName.Trim()
            _searchModel.fio = _searchModel.fio.Replace("  ", " ")

            ' A duplicate full name stops the save with a warning. DialogResult.None keeps the
            ' form open so the user can change the data.
            If ManagerBO.CheckName(_searchModel.firstName.Trim(), _searchModel.middleName.Trim(), _searchModel.lastName.Trim()) Then
                Alert.Warning(_form, "Управляющий с таким именем уже существует.")
                _form.DialogResult = DialogResult.None
                Return
            End If
            ' The registry number and name are wrapped in a server-side manager record with an
            ' empty procedure list; GetLicense uses it, and AddServerManager adds it once a
            ' license comes back.
            Dim eEfrsbSetting1 As New managers(_searchModel.efrsb_numb.Trim(), _searchModel.fio.Trim(), New List(Of procedure), source_manager.ama_pro_licenses)
            Dim eEfrsbSetting2 = LicenseManager.GetLicense(eEfrsbSetting1, _searchModel.email, _searchModel.phone, "FormManagerSearch")
            ' A usable license is one whose unpacked content is present. Otherwise
            ' ShowRegistrationError gets the server's error text so it can recognise the "trial
            ' already issued" case.
            If eEfrsbSetting2 IsNot Nothing And eEfrsbSetting2.license_unpacked IsNot Nothing Then
                ' The global license state is switched before any local manager data is created,
                ' because DeptorCountFromLicenseOnline and the later checks read CurrentLicense.
                LicenseManager2.IsLicensed = True
                LicenseManager2.CurrentLicense = eEfrsbSetting2.license_unpacked
                LicenseManager.AddServerManager(eEfrsbSetting1)

                _licenseInfo = LicenseManager.CreateLicenseItem(_searchModel.lastName.Trim(), _searchModel.middleName.Trim(), _searchModel.firstName.Trim(), _searchModel.efrsb_numb.Trim())

                ' A trial license restores a prepared trial database and reports progress in
                ' lblProgress instead of creating a manager record. A failed restore is only
                ' logged, and registration goes on.
                If eEfrsbSetting2.license_unpacked.trial_manager Then
                    Try
                        _form.Invoke(_showProgressCallback)
                        LicenseManager.RestoreTrialDatabase(_form.lblProgress)
                    Catch aaa As Exception
                        _logger.ErrorFormat("Ошибка получении базы данных: {0}", aaa.Message)
                    Finally
                        If _form.InvokeRequired Then
                            _form.Invoke(_hideProgressCallback)
                        Else
                            _hideProgressCallback.Invoke()
                        End If
                    End Try
                Else
                    ' The last argument tells CreateManagerRecord whether the online license
                    ' allows any debtors. The returned login and manager id are used only when
                    ' non-empty.
                    Dim aa = ManagerBO.CreateManagerRecord(_searchModel.firstName.Trim(), _searchModel.middleName.Trim(), _searchModel.lastName.Trim(), _searchModel.efrsb_numb.Trim(), LicenseManager2.DeptorCountFromLicenseOnline > 0)
                    If aa.login <> String.Empty Then
                        _licenseInfo.Login = aa.login
                    End If
                    If aa.manager_id <> String.Empty Then
                        _managerId = New Guid(aa.manager_id)
                        ' SRO details are stored only after a manager id exists, since
                        ' UpdateManagerSro loads the row by _managerId.
                        UpdateManagerSro(_searchModel)
                    End If
                End If
                If _licenseInfo.Login <> String.Empty Then
                    _registered = True
                    ' Auto-login is set only for a trial license or when exactly one manager
                    ' exists. The stored hash is of the default user password, so the first login
                    ' after registration needs no password entry.
                    If (LicenseManager2.CurrentLicense.trial_date_start IsNot Nothing) Or ManagerBO.GetAll.Manager.Count = 1 Then
                        Settings.Instance.AIsAutoLogin = True
                        Settings.Instance.ALastLogin = _licenseInfo.Login
                        Settings.Instance.APasswdHash = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
                    End If
                End If

                ' The form is closed with DialogResult.OK first; then the completion callback
                ' decides whether the apply-key wizard should follow.
                closeForm()
                _closeFormCallback.Invoke()

            Else
                ShowRegistrationError(eEfrsbSetting2.error)
            End If

        Catch aa As Exception
            ShowRegistrationError("")
            _logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", aa.Message)
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Нормализует модель менеджера при поиске по ЕФРСБ
    ''' </summary>
    ''' <param name="Model">Модель</param>
    Private Sub FixManagerSearchModel(ByVal Model As ManagerSearchModel)
        ' The ManagerSearchModel object is updated in place through ClearControlCharInString, so
        ' the caller's model is the one changed.
        With Model
            StringUtils.ClearControlCharInString(.lastName)
            StringUtils.ClearControlCharInString(.firstName)
            StringUtils.ClearControlCharInString(.middleName)
        End With
    End Sub

    ''' <summary>
    ''' When SLFunctions.UseOldRegMethod is set, no message is shown at all; the flow moves to the
    ''' older key-request dialog instead.
    ''' </summary>
    Private Sub ShowRegistrationError(Optional ByVal eEfrsbSetting As String = "")
        If SLFunctions.UseOldRegMethod Then
            registerContractOld()
            Return
        End If

        Dim message As String
        ' The server text is tested for a fixed phrase, so a change to that phrase on the server
        ' makes the generic message appear instead. Both messages end with the configured support
        ' email and contact hours.
        If Not String.IsNullOrEmpty(eEfrsbSetting) AndAlso eEfrsbSetting.Contains("Для данного управляющего уже выдавался триал") Then
            message = "Вы уже регистрировали ознакомительную версию LORDATEC." & vbCrLf & vbCrLf &
                "Обратитесь в техническую поддержку: " & vbCrLf &
                "Email: " & Settings.Instance.SupportEmail & vbCrLf &
                "Телефоны: +7 (000) 000 00 01, +7 (000) 000 00 02" & vbCrLf &
                "Режим работы: пн.-пт. 07.00-19.00(мск)" & vbCrLf &
                vbTab & "             сб.-вс. 10.00-14.00(мск)"
        Else
            message = "Возникла ошибка на шаге регистрации." & vbCrLf & vbCrLf &
                "Обратитесь в техническую поддержку: " & vbCrLf &
                "Email: " & Settings.Instance.SupportEmail & vbCrLf &
                "Телефоны: +7 (000) 000 00 01, +7 (000) 000 00 02" & vbCrLf &
                "Режим работы: пн.-пт. 07.00-19.00(мск)" & vbCrLf &
                vbTab & "             сб.-вс. 10.00-14.00(мск)"
        End If
        Alert.Warning(_form, message)
    End Sub

    ''' <summary>
    ''' Deserializes ProxySettings from JSON and returns "True" or "False" as text. Settings change
    ''' only when useProxy is on, a login or address is given, and VerifyingAccessLink succeeds with
    ''' those values. With useProxy off, or with both fields empty, nothing is checked or saved and
    ''' "True" is returned.
    ''' </summary>
    Public Function saveProxySettings(ByVal Sum As String) As String Implements IBridgeManagerSearch.saveProxySettings
        Dim javaScriptSerializer As New JavaScriptSerializer()
        Dim ai = javaScriptSerializer.Deserialize(Of ProxySettings)(Sum)

        'проверьте правильность проксей пользователей
        Dim _ld As Boolean = True
        If ai.useProxy And (ai.login <> String.Empty Or ai.address <> String.Empty) Then
            _ld = Settings.VerifyingAccessLink(ai.useProxy, ai.address.Trim(), ai.port.Trim(), ai.login.Trim(), ai.password.Trim())
            If _ld Then
                Settings.Instance.AUseProxy = True
                Settings.Instance.AProxyLogin = ai.login.Trim()
                Settings.Instance.AProxyPassword = ai.password.Trim()
                Settings.Instance.AProxyServer = ai.address.Trim()
                ' CInt throws on a port that is not numeric; that exception is not caught here and
                ' goes to the caller.
                Settings.Instance.AProxyPort = CInt(ai.port.Trim())
            End If
        End If

        Return _ld.ToString
    End Function

    ''' <summary>
    ''' Sets DialogResult to OK after Close, so code that reads the form's result after the dialog
    ''' ends sees a successful outcome.
    ''' </summary>
    Public Sub closeForm() Implements IBridgeManagerSearch.closeForm
        _form.Close()
        _form.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Needs _searchModel from an earlier save attempt; without it the user gets only a generic
    ''' warning. With it, the form is closed before RequestKeyWizard opens with the trimmed names
    ''' and registry number.
    ''' </summary>
    Private Sub registerContractOld()
        If _searchModel IsNot Nothing Then
            closeForm()
            Dim asd = New RequestKeyWizard()
            asd.ShowPackageDialog(_searchModel.lastName.Trim(), _searchModel.middleName.Trim(), _searchModel.firstName.Trim(), _searchModel.efrsb_numb.Trim())
            Return
        End If
        Alert.Warning(_form, "Ошибка на шаге регистрации, обратитесь в тех поддержку.")
    End Sub

    ''' <summary>
    ''' Used only by the Enterprise edition and runs on the worker thread. It builds a new manager
    ''' row in a local ManagerDS, saves it through CreateEnterprise, then adds INN and SRO data.
    ''' Errors are only logged, so on failure the form stays open and the user gets no message.
    ''' </summary>
    Private Sub SaveEnterpriseManager(ByVal Sum As String)
        Try
            Dim javaScriptSerializer As New JavaScriptSerializer()
            _searchModel = javaScriptSerializer.Deserialize(Of ManagerSearchModel)(Sum)

            FixManagerSearchModel(_searchModel)

            Dim managerDs As New ManagerDS
            Dim managerRow = ManagerBO.NewManagerRow(managerDs)
            ' The row goes into the local dataset before the duplicate check; if the check fails,
            ' the method returns and the dataset is dropped without being saved.
            managerDs.Manager.AddManagerRow(managerRow)

            If ManagerBO.CheckName(_searchModel.firstName.Trim(), _searchModel.middleName.Trim(), _searchModel.lastName.Trim()) Then
                Alert.Warning(_form, "Управляющий с таким именем уже существует.")
                _form.DialogResult = DialogResult.None
                Return
            End If

            ' Only a superuser's row gets the names, registry number, address flag and sex; for
            ' other users CreateEnterprise receives the row as NewManagerRow built it.
            If WorkspaceState.IsSuperuser Then
                DBCommon.SetDbValue(managerRow, "lastname", _searchModel.lastName.Trim(), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(managerRow, "firstname", _searchModel.firstName.Trim(), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(managerRow, "middlename", _searchModel.middleName.Trim(), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(managerRow, "elrolor_regnum", _searchModel.efrsb_numb.Trim(), DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(managerRow, "default_post_address", 0, DBCommon.DBTypeEnum.Integer)

                ' The morphological analyzer looks at the full fio; sex is stored as True when its
                ' РодЧисло value equals 0, and as False when it does not or when analysis returns
                ' Nothing.
                Dim вMorphs = New Slepov.Russian.Morpher.Склонятель().Проанализировать(_searchModel.fio)
                If (вMorphs IsNot Nothing) Then
                    DBCommon.SetDbValue(managerRow, "sex", вMorphs.РодЧисло = 0, DBCommon.DBTypeEnum.Boolean)
                Else
                    DBCommon.SetDbValue(managerRow, "sex", False, DBCommon.DBTypeEnum.Boolean)
                End If
            End If

            ' CreateEnterprise returns the new manager's id, which UpdateManagerSro needs on the
            ' next line.
            _managerId = ManagerBO.CreateEnterprise(managerDs)


            UpdateManagerSro(_searchModel)

            closeForm()
        Catch aa As Exception
            _logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", aa.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the manager stored under _managerId, always writes the trimmed INN, and saves the row
    ''' at the end even when no SRO number was given. With an SRO number, data from the registry's
    ''' SRO list is preferred and the values from the form are the fallback.
    ''' </summary>
    Private Sub UpdateManagerSro(ByVal Sum As ManagerSearchModel)

        Dim managerDs = ManagerBO.GetById(_managerId)
        Dim managerRow = managerDs.Manager(0)
        managerRow.inn = Sum.inn.Trim()
        If Sum.sroRegNum <> String.Empty Then
            ' The base URL is a shared setting of the client class and is assigned before the
            ' instance is created. The license id acts as the request token.
            efrsb.Client.base_url = Settings.Instance.BaseEfrsbUrl
            Dim efrsbApi = New efrsb.Client()
            efrsbApi.license_token = LicenseManager2.CurrentLicense.license_id
            Dim sroApi As List(Of СРО) = Nothing
            ' A failed list request is logged and leaves sroApi as Nothing, which sends the code
            ' down the form-value path below.
            Try
                sroApi = efrsbApi.Список_СРО_АУ()
            Catch ex As Exception
                _logger.ErrorFormat("url - {0}/ama-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ - {1}", efrsb.Client.base_url, ex)
            End Try

            Dim sroApiSingle As СРО = Nothing
            If sroApi IsNot Nothing Then
                ' The SRO is matched only by INN equal to the form's sro_inn; no match gives the
                ' same fallback as a failed request.
                sroApiSingle = sroApi.FirstOrDefault(Function(item As СРО) item.ИНН = Sum.sro_inn)
            End If

            Dim javaScriptSerializer As New JavaScriptSerializer()
            ' sro_adress holds a nested JSON object with index, subject, locality and address;
            ' these go into an AddressModel whose full text and JSON are stored for both the
            ' registry path and the fallback path.
            Dim sroAdressDeserialize = javaScriptSerializer.Deserialize(Of SroAdressModel)(Sum.sro_adress)
            Dim sroAddress = New AddressModel
            sroAddress.индекс = sroAdressDeserialize.index
            sroAddress.субъект.text = sroAdressDeserialize.subject
            sroAddress.город.text = sroAdressDeserialize.locality
            sroAddress.улица.text = sroAdressDeserialize.address

            sroAddress.полныйАдрес = StringUtils.GetFullAddress(sroAddress.индекс, sroAddress.субъект.text, sroAddress.город.text, sroAddress.улица.text)

            managerRow.sro_address = sroAddress.полныйАдрес
            managerRow.sro_address_json = javaScriptSerializer.Serialize(sroAddress)
            'ЕСЛИ СЕРВЕР ЕФРСБ выдал данные - ИСПОЛЬЗУЕМ ИХ, ИНАЧЕ зполняем из подсказок
            If sroApiSingle IsNot Nothing Then
                managerRow.shortsro = sroApiSingle.Сокращённое_наименование
                managerRow.memberof = sroApiSingle.Наименование
                ' The membership number is the registry number, then " от ", then the registration
                ' date, exactly as the registry returns them.
                managerRow.member_no = sroApiSingle.Регистрационный_номер + " от " + sroApiSingle.Дата_регистрации
                managerRow.sro_inn = sroApiSingle.ИНН
                managerRow.sro_ogrn = sroApiSingle.ОГРН
            Else
                managerRow.shortsro = Sum.sroName
                managerRow.memberof = Sum.sro_title
                managerRow.member_no = Sum.sroRegNum
                managerRow.sro_inn = Sum.sro_inn
                managerRow.sro_ogrn = Sum.sro_ogrn
            End If

        End If
        ManagerBO.Update(managerDs)
    End Sub

    ''' <summary>
    ''' Starts OnSendConfirmCodeWork with the target and channel, pumps messages until it finishes,
    ''' and returns the server reply kept in _sendCodeResult.
    ''' </summary>
    Public Function sendConfirmCode(ByVal Sum As String, ByVal cal_group_title As String) As String Implements IBridgeManagerSearch.sendConfirmCode

        Dim at = New BackgroundWorker()

        AddHandler at.DoWork, AddressOf OnSendConfirmCodeWork

        Dim eEfrsbSetting As New List(Of Object)
        eEfrsbSetting.Add(Sum)
        eEfrsbSetting.Add(cal_group_title)

        at.RunWorkerAsync(eEfrsbSetting)

        Do While at.IsBusy
            Application.DoEvents()
        Loop

        Return _sendCodeResult
    End Function


    Public Sub OnSendConfirmCodeWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)
        _form.Invoke(_showPictureBoxCallback)

        Try
            Dim _an As List(Of Object) = CType(cal_group_title.Argument, List(Of Object))
            Dim id As String = _an(0).ToString()
            Dim aj As String = _an(1).ToString()

            Dim eEfrsbSetting As String = String.Empty
            ' The channel must be exactly "phone" or "email"; any other value sends nothing and
            ' stores an empty string.
            If aj = "phone" Then
                eEfrsbSetting = LicenseManager.SendConfirmationSms(id.Trim())
            ElseIf aj = "email" Then
                eEfrsbSetting = LicenseManager.SendConfirmationCode(id.Trim())
            End If
            _sendCodeResult = eEfrsbSetting
        Catch ex As Exception
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Arguments are passed in the order phone, verification code, license id, which is how
    ''' OnVerifyConfirmCodeWork reads them.
    ''' </summary>
    Public Function verifyConfirmCode(ByVal Sum As String, ByVal dificationId As String, ByVal cal_group_title As String) As String Implements IBridgeManagerSearch.verifyConfirmCode
        Dim ad = New BackgroundWorker()
        AddHandler ad.DoWork, AddressOf OnVerifyConfirmCodeWork
        Dim migain = New List(Of Object)()
        migain.Add(Sum)
        migain.Add(dificationId)
        migain.Add(cal_group_title)
        ad.RunWorkerAsync(migain)
        Do While ad.IsBusy
            Application.DoEvents()
        Loop
        ' The worker stores Boolean.ToString, so "True" means confirmed. Then the form is hidden
        ' and closed with Cancel, the license is loaded again, and the active-manager limit is
        ' checked against the fresh license.
        If _verifyCodeResult = "True" Then
            _form.Visible = False
            _form.Close()
            _form.DialogResult = DialogResult.Cancel
            WorkspaceState.InitializeLicense()
            LicenseManager3.CheckActiveManagerCount(LicenseManager2.CurrentLicense.active_manager_count, String.Empty, _form)
        End If
        Return _verifyCodeResult
    End Function

    Public Sub OnVerifyConfirmCodeWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)
        _form.Invoke(_showPictureBoxCallback)
        Try
            Dim _af = CType(cal_group_title.Argument, List(Of Object))
            Dim phone As String = _af(0).ToString()
            Dim verificationCode As String = _af(1).ToString()
            Dim licenseId As String = _af(2).ToString()
            Dim eEfrsbSetting As Boolean = LicenseManager.VerifyConfirmation(phone, verificationCode, licenseId)
            _verifyCodeResult = eEfrsbSetting.ToString()
        Catch ex As Exception
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Sends the trial SMS through OnSendTrialCodeWork. Callers receive "Error" when that worker
    ''' catches a failure, and otherwise the server's reply.
    ''' </summary>
    Public Function sendConfirmCodeTrial(ByVal cal_group_title As String) As String Implements IBridgeManagerSearch.sendConfirmCodeTrial
        Dim bg = New BackgroundWorker()
        AddHandler bg.DoWork, AddressOf OnSendTrialCodeWork
        bg.RunWorkerAsync(cal_group_title)
        Do While bg.IsBusy
            Application.DoEvents()
        Loop
        Return _trialCodeResult
    End Function

    Public Sub OnSendTrialCodeWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)
        _form.Invoke(_showPictureBoxCallback)
        Try

            Dim eEfrsbSetting As String = cal_group_title.Argument.ToString()

            _trialCodeResult = LicenseManager.SendTrialConfirmationSms(eEfrsbSetting)
        Catch aa As Exception
            ShowRegistrationError("")
            _logger.ErrorFormat("Ошибка при отправке кода: {0}", aa.Message)
            closeForm()
            _trialCodeResult = "Error"
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Target type for the JSON sent to ContractStart. The three constants match the values the
    ''' Select Case blocks in StartContract and ResendCode map to registry registration types.
    ''' </summary>
    Friend Class ManagerRegistrationRequest
        Public Const RegTypeOne As Integer = 1
        Public Const RegTypeTwo As Integer = 2
        Public Const RegTypeThree As Integer = 3

        Public Property Lastname As String
        Public Property Firstname As String
        Public Property [Middlename] As String
        Public Property INN As String
        Public Property EFRSB_Number As String
        Public Property ManagerRegType As Integer
        Public Property Phone As String
    End Class

    ''' <summary>
    ''' Регистрация пользователя начало
    ''' </summary>
    Public Function ContractStart(ByVal Sum As String) As Boolean Implements IBridgeManagerSearch.ContractStart
        ' No trial id means the first start request; with one, the same button resends the code
        ' for the existing trial instead of starting again.
        Dim _lwp As ContractStartHandler = Nothing
        If String.IsNullOrEmpty(_trialId) Then
            _lwp = New ContractStartHandler(AddressOf StartContract)
        Else
            _lwp = New ContractStartHandler(AddressOf ResendCode)
        End If

        ' BeginInvoke runs the handler on a thread-pool thread; the DoEvents loop polls
        ' IsCompleted, and EndInvoke afterwards returns the result or rethrows any exception from
        ' the handler.
        Dim ash As IAsyncResult = _lwp.BeginInvoke(Sum, Nothing, Me)

        _showPictureBoxCallback.Invoke()

        Do While Not ash.IsCompleted
            Application.DoEvents()
        Loop
        _hidePictureBoxCallback.Invoke()

        Dim eEfrsbSetting As RaltResult = _lwp.EndInvoke(ash)
        ' OperationFailed carries a message from the server that is shown with a mailto link while
        ' the form stays open; any other failure shows the generic error and closes the form.
        If Not eEfrsbSetting.IsSuccess Then
            If eEfrsbSetting.ErrorType = RaltAPIErrors.OperationFailed Then
                ErrorProcess(eEfrsbSetting.Message)
            Else
                ShowRegistrationError()
                closeForm()
            End If
        End If

        Return eEfrsbSetting.IsSuccess
    End Function
    ''' <summary>
    ''' Делегат метода регистрации пользователя 
    ''' </summary>
    Private Delegate Function ContractStartHandler(ByVal Sum As String) As RaltResult

    ''' <summary>
    ''' Maps the request JSON onto a RaltManager and starts the contract with the full product
    ''' version. A ManagerRegType outside 1 to 3 leaves the type RaltManager already has. A
    ''' successful result stores the trial id for every later step.
    ''' </summary>
    Private Function StartContract(ByVal eEfrsbSetting As String) As RaltResult

        Dim aj As New JavaScriptSerializer()
        Dim al = aj.Deserialize(Of ManagerRegistrationRequest)(eEfrsbSetting)

        Dim am As New RaltManager()
        am.Lastname = al.Lastname
        am.Firstname = al.Firstname
        am.Middlename = al.Middlename
        am.EFRSB_Number = al.EFRSB_Number
        am.INN = al.INN
        am.Phone = al.Phone

        Select Case al.ManagerRegType
            Case 1
                am.ManagerRegType = RaltManagerRegType.ByEfrsb
            Case 2
                am.ManagerRegType = RaltManagerRegType.TestManager
            Case 3
                am.ManagerRegType = RaltManagerRegType.NewManager
        End Select

        Dim an As RaltContractStartResult = _raltApi.ContractStart(am, Settings.Instance.PRODUCT_VERSION_FULL)
        If an.IsSuccess Then
            _trialId = an.IdTrial
        End If

        Return an

    End Function
    ''' <summary>
    ''' Повторная отправка СМС
    ''' на начальной стадии регистрации
    ''' </summary>
    Private Function ResendCode(ByVal eEfrsbSetting As String) As RaltResult

        Dim aj As New JavaScriptSerializer()
        Dim al = aj.Deserialize(Of ManagerRegistrationRequest)(eEfrsbSetting)

        Dim am As New RaltManager()
        am.Lastname = al.Lastname
        am.Firstname = al.Firstname
        am.Middlename = al.Middlename
        am.EFRSB_Number = al.EFRSB_Number
        am.INN = al.INN
        am.Phone = al.Phone

        Select Case al.ManagerRegType
            Case 1
                am.ManagerRegType = RaltManagerRegType.ByEfrsb
            Case 2
                am.ManagerRegType = RaltManagerRegType.TestManager
            Case 3
                am.ManagerRegType = RaltManagerRegType.NewManager
        End Select

        Return _raltApi.ResendCode(_trialId, am)

    End Function

    ''' <summary>
    ''' Регистрация пользователя шаг 2
    ''' </summary>
    Public Function ContractReg(ByVal dificationId As String) As Boolean Implements IBridgeManagerSearch.ContractReg
        ' Second step: confirms the code the user entered against the stored trial id, with the
        ' same busy indicator and error handling as ContractStart.
        Dim _lwp As ContractRegHandler = New ContractRegHandler(AddressOf RegisterContract)
        Dim ash As IAsyncResult = _lwp.BeginInvoke(dificationId, Nothing, Me)

        _showPictureBoxCallback.Invoke()

        Do While Not ash.IsCompleted
            Application.DoEvents()
        Loop
        _hidePictureBoxCallback.Invoke()

        Dim eEfrsbSetting As RaltResult = _lwp.EndInvoke(ash)
        If Not eEfrsbSetting.IsSuccess Then
            If eEfrsbSetting.ErrorType = RaltAPIErrors.OperationFailed Then
                ErrorProcess(eEfrsbSetting.Message)
            Else
                ShowRegistrationError()
                closeForm()
            End If
        End If

        Return eEfrsbSetting.IsSuccess
    End Function
    ''' <summary>
    ''' Делегат метода подтверждения регистрации кодом
    ''' </summary>
    Private Delegate Function ContractRegHandler(ByVal dificationId As String) As RaltResult

    Private Function RegisterContract(ByVal dificationId As String) As RaltResult
        Return _raltApi.ContractReg(_trialId, dificationId)
    End Function

    ''' <summary>
    ''' Submits an email for the stored trial. Only an invalid address returns False and keeps the
    ''' form open. An OperationFailed result shows the server message, and then, like success and
    ''' every other result, the form is closed and True is returned.
    ''' </summary>
    Public Function ContractRegEmail(ByVal eEfrsbSetting As String) As Boolean Implements IBridgeManagerSearch.ContractRegEmail
        Dim _lwp As ContractRegEmailHandler = New ContractRegEmailHandler(AddressOf RegisterEmailRequest)
        Dim ash As IAsyncResult = _lwp.BeginInvoke(eEfrsbSetting, Nothing, Me)

        _showPictureBoxCallback.Invoke()
        Do While Not ash.IsCompleted
            Application.DoEvents()
        Loop
        _hidePictureBoxCallback.Invoke()

        Dim eEfrsbSettingResult As RaltResult = _lwp.EndInvoke(ash)

        If eEfrsbSettingResult.ErrorType = RaltAPIErrors.OperationFailed Then
            ErrorProcess(eEfrsbSettingResult.Message)
        ElseIf eEfrsbSettingResult.ErrorType = RaltAPIErrors.NotValidClientRequest Then
            Alert.Warning(_form, "Адрес электронной почты не соответствует формату.")
            Return False
        End If

        closeForm()
        Return True
    End Function
    ''' <summary>
    ''' Делегат метода регистрации по подтверждению адреса почтового ящика
    ''' </summary>
    ''' <remarks></remarks>
    Private Delegate Function ContractRegEmailHandler(ByVal eEfrsbSetting As String) As RaltResult
    ''' <summary>
    ''' Runs on the thread-pool thread started by ContractRegEmail and reads _trialId, so
    ''' StartContract must have succeeded first.
    ''' </summary>
    Public Function RegisterEmailRequest(ByVal eEfrsbSetting As String) As RaltResult
        Return _raltApi.ContractRegEmail(_trialId, eEfrsbSetting)
    End Function

    ''' <summary>
    ''' Final step of the new registration flow. It checks for a duplicate name, confirms the
    ''' contract, polls for the license, then restores the trial database or creates the manager
    ''' record with auto-login and SRO data. False means the user saw an error; True means the
    ''' manager is licensed and, when not a trial, stored.
    ''' </summary>
    Public Function ContractRegConfirm(ByVal eEfrsbSetting As String) As Boolean Implements IBridgeManagerSearch.ContractRegConfirm
        Dim aj As New JavaScriptSerializer()
        Dim ayk = aj.Deserialize(Of ManagerSearchModel)(eEfrsbSetting)

        _showPictureBoxCallback.Invoke()
        If ContractRegConfirmSimpleCheck(ayk) Then
            Alert.Warning(_form, "Управляющий с таким именем уже существует.")
            _hidePictureBoxCallback.Invoke()
            Return False
        End If

        ' AddressOf ContractRegConfirm resolves to the private parameterless overload, because
        ' that is the one matching ContractRegConfirmHandler; this public method is not called
        ' again.
        Dim _lwp As ContractRegConfirmHandler = New ContractRegConfirmHandler(AddressOf ContractRegConfirm)
        Dim ash As IAsyncResult = _lwp.BeginInvoke(Nothing, Me)

        Do While Not ash.IsCompleted
            Application.DoEvents()
        Loop

        Dim eEfrsbSettingResult = _lwp.EndInvoke(ash)

        If eEfrsbSettingResult.ErrorType = RaltAPIErrors.OperationFailed Then
            Dim message = PrepareErrorMessage(eEfrsbSettingResult.Message)
            ErrorProcess(message)
            _hidePictureBoxCallback.Invoke()
            Return False
        ElseIf Not eEfrsbSettingResult.IsSuccess Then
            ShowRegistrationError()
            Return False
        End If
        ' регистрация прошла успешно, получаем лицензию
        Dim aj1 As New LicenseFetchHandler(AddressOf GETLicense2)
        Dim ab1 As IAsyncResult = aj1.BeginInvoke(Nothing, Me)

        Do While Not ab1.IsCompleted
            Application.DoEvents()
        Loop
        Dim license = aj1.EndInvoke(ab1)

        Dim kuk As New managers(ayk.efrsb_numb.Trim(), ayk.fio.Trim(), New List(Of procedure), source_manager.ama_pro_licenses)

        Try
            ' A response without unpacked license content counts as a failure: its error text goes
            ' to ShowRegistrationError and the form is closed.
            If license IsNot Nothing And license.license_unpacked IsNot Nothing Then
                LicenseManager2.IsLicensed = True
                LicenseManager2.CurrentLicense = license.license_unpacked
                LicenseManager.AddServerManager(kuk)

                If license.license_unpacked.trial_manager Then
                    Try
                        _showProgressCallback.Invoke()
                        LicenseManager.RestoreTrialDatabase(_form.lblProgress)
                    Catch aaa As Exception
                        _logger.ErrorFormat("Ошибка получении базы данных: {0}", aaa.Message)
                    Finally
                        _hideProgressCallback.Invoke()
                    End Try
                Else
                    ' Unlike OnSaveManagerWork, auto-login here is set whenever the new record has
                    ' a login, with no manager-count condition.
                    Dim lic_account = ManagerBO.CreateManagerRecord(ayk.firstName.Trim(), ayk.middleName.Trim(), ayk.lastName.Trim(), ayk.efrsb_numb.Trim(), LicenseManager2.DeptorCountFromLicenseOnline > 0)
                    If IsNothing(lic_account) = False Then
                        _registered = True
                        If Not String.IsNullOrEmpty(lic_account.login) Then
                            Settings.Instance.AIsAutoLogin = True
                            Settings.Instance.ALastLogin = lic_account.login
                            Settings.Instance.APasswdHash = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
                        End If
                        If lic_account.manager_id <> String.Empty Then
                            _managerId = New Guid(lic_account.manager_id)
                            UpdateManagerSro(ayk)
                        End If
                    End If
                End If

            Else
                ShowRegistrationError(license.error)
                closeForm()
                Return False
            End If

        Catch aa As Exception
            ShowRegistrationError()
            closeForm()
            _logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", aa.Message)
            Return False
        Finally
            _hidePictureBoxCallback.Invoke()
        End Try
        Return True

    End Function

    ''' <summary>
    ''' True means a manager with the same trimmed first, middle and last names already exists.
    ''' </summary>
    Private Function ContractRegConfirmSimpleCheck(ByVal Model As ManagerSearchModel) As Boolean
        Return ManagerBO.CheckName(Model.firstName.Trim(), Model.middleName.Trim(), Model.lastName.Trim())
    End Function

    Private Delegate Function ContractRegConfirmHandler() As RaltResult

    Private Delegate Function LicenseFetchHandler() As license_response

    ''' <summary>
    ''' Подтверждение регистрации и сохранение номера договора
    ''' </summary>
    Private Function ContractRegConfirm() As RaltResult

        Dim aj As RaltContractRegResult = _raltApi.ContractRegConfirm(_trialId)

        If aj.IsSuccess Then
            LicenseManager2.DefaultContractNumber = aj.ContractNumber
            LicenseStorage.SaveContract(aj.ContractNumber)
        End If

        Return aj

    End Function

    ''' <summary>
    ''' Получение лицензии
    ''' </summary>
    Private Function GETLicense2() As license_response
        ' The counter runs through 3, 2, 1 and 0, so there are at most four attempts. Each one
        ' first sleeps 2 seconds, which gives about 8 seconds when none succeeds. An exception
        ' becomes a response that carries only the error text. The last response is returned even
        ' when it has no license.
        Dim ham = 3
        Dim hao As license_response = Nothing
        While ham >= 0
            ham -= 1
            Threading.Thread.Sleep(2000)
            Try
                hao = LicenseManager.RefreshLicense()
            Catch ex As Exception
                hao = New license_response() With {.error = ex.Message}
            End Try
            If hao IsNot Nothing And hao.license_unpacked IsNot Nothing Then
                Exit While
            End If
        End While
        Return hao
    End Function


    ''' <summary>
    ''' Обработка информационного сообщения от сервера TrialRegistr
    ''' </summary>
    Private Sub ErrorProcess(ByVal dificationId As String)
        ' The index and length of the support address inside the prepared text let LinkMessageBox
        ' turn exactly that span into a mailto link. PrepareErrorMessage always appends the
        ' address, so IndexOf finds it; if the server text already contains it, the first
        ' occurrence is linked.
        Dim message As String = PrepareErrorMessage(dificationId)
        Dim han As Integer = message.IndexOf(Settings.Instance.SupportEmail)
        Dim eEfrsbSetting As Integer = Settings.Instance.SupportEmail.Length
        Dim hap As String = String.Format("mailto:{0}", Settings.Instance.SupportEmail)
        CustomMessageBox.LinkMessageBox.Show(_form, message, han, eEfrsbSetting, hap, Application.ProductName, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 450)
    End Sub
    ''' <summary>
    ''' подготовка форматированного сообщения с поддержкой почтового ящика
    ''' </summary>
    Private Function PrepareErrorMessage(ByVal dificationId As String) As String
        ' Expects a non-null message. For example, "Сервер недоступен" becomes "Сервер
        ' недоступен." plus two line breaks and the support sentence with the email. A message
        ' already ending in "." or "!" gets no extra period, and an empty or all-space message
        ' gives only the support sentence.
        Dim hat As New Text.StringBuilder()
        hat.Append(dificationId.Trim())
        If hat.Length > 0 Then
            ' если сообщение не заканчивается точкой или восклицательным знаком
            If hat(hat.Length - 1) <> "." AndAlso hat(hat.Length - 1) <> "!" Then hat.Append(".")
            hat.AppendLine()
            hat.AppendLine()
        End If
        hat.AppendFormat("Обратитесь в техническую поддержку {0}.", Settings.Instance.SupportEmail)
        Return hat.ToString()
    End Function

    Public Function getEdition() As String Implements IBridgeManagerSearch.getEdition
        Return WorkspaceState.ProductEdition
    End Function

    ''' <summary>
    ''' Loads the trial manager's data on a worker and returns either the server's answer or the
    ''' placeholder set in the field's initializer.
    ''' </summary>
    Public Function getDataOfTrialManager() As String Implements IBridgeManagerSearch.getDataOfTrialManager
        Dim bg = New BackgroundWorker()
        AddHandler bg.DoWork, AddressOf LoadTrialManagerData
        bg.RunWorkerAsync()
        Do While bg.IsBusy
            Application.DoEvents()
        Loop
        Return _trialManagerData
    End Function
    ''' <summary>
    ''' Has no parameters even though it handles DoWork; Visual Basic's relaxed delegate conversion
    ''' lets AddHandler attach it anyway. The inner Try discards a failed request, so the earlier
    ''' value is returned.
    ''' </summary>
    Public Sub LoadTrialManagerData()

        _form.Invoke(_showPictureBoxCallback)

        Try
            ' The server is called only when the access check passes, so offline use returns the
            ' default quickly.
            If Settings.VerifyingAccessLink Then
                Try
                    _trialManagerData = LicenseManager.GetTrialManagerData()
                Catch ex As Exception
                End Try
            End If
        Catch aa As Exception
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' открыть в браузере
    ''' </summary>
    Public Sub openLink(ByVal eEfrsbSetting As String) Implements IBridgeManagerSearch.openLink
        ' Same guard as openPublicLink: empty input is ignored and only http, https or mailto
        ' addresses are opened.
        If eEfrsbSetting <> String.Empty Then
            If IsBrowserLink(eEfrsbSetting) Then
                System.Diagnostics.Process.Start(eEfrsbSetting)
            Else
                _logger.ErrorFormat("Недопустимая ссылка: {0}", eEfrsbSetting)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The argument must parse as an integer article id; InstructionUrlHelper turns it into a URL,
    ''' which openLink still checks before opening. Parse failures and exceptions are logged, not
    ''' thrown.
    ''' </summary>
    Public Sub OpenSupportLink(dificationId As String) Implements IBridgeManagerSearch.OpenSupportLink
        Try
            Dim instructionId = 0
            If Integer.TryParse(dificationId, instructionId) Then
                Dim an As String = Interop.Instruction.InstructionUrlHelper.GetUrl(instructionId)
                openLink(an)
            Else
                _logger.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", dificationId)
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Логин учётной записи: телефон, а если его нет, адрес электронной почты
    ''' </summary>
    Public Function getAccountLogin() As String Implements IBridgeManagerSearch.getAccountLogin
        ' Reads CurrentLicense, so a license must already be loaded. A phone that is Nothing or
        ' empty falls back to the email, which may also be empty.
        Dim enfrsbSetting As String
        If LicenseManager2.CurrentLicense.phone IsNot Nothing And LicenseManager2.CurrentLicense.phone <> String.Empty Then
            enfrsbSetting = LicenseManager2.CurrentLicense.phone
        Else
            enfrsbSetting = LicenseManager2.CurrentLicense.email
        End If
        Return enfrsbSetting
    End Function

    ''' <summary>
    ''' Starts OnSendBlockingCodeWork; the first argument reaches the worker as the phone and the
    ''' second as the code type.
    ''' </summary>
    Public Function sendBlockingCode(ByVal Sum As String, cal_group_title As String) As String Implements IBridgeManagerSearch.sendBlockingCode
        Dim hhq = New BackgroundWorker()
        AddHandler hhq.DoWork, AddressOf OnSendBlockingCodeWork

        Dim eEfrsbSetting As New List(Of Object)
        eEfrsbSetting.Add(Sum)
        eEfrsbSetting.Add(cal_group_title)

        hhq.RunWorkerAsync(eEfrsbSetting)

        Do While hhq.IsBusy
            Application.DoEvents()
        Loop

        Return _blockingCodeResult
    End Function

    Public Sub OnSendBlockingCodeWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)

        _form.Invoke(_showPictureBoxCallback)

        Try

            Dim eEfrsbSetting As List(Of Object) = CType(cal_group_title.Argument, List(Of Object))

            Dim phone As String = eEfrsbSetting(0).ToString()

            Dim aj As String = eEfrsbSetting(1).ToString()

            Dim aym As String = String.Empty
            ' SendBlockingCode2 gets the type first and the trimmed phone second, the reverse of
            ' the order in which they were passed in.
            aym = LicenseManager.SendBlockingCode2(aj, phone.Trim())

            _blockingCodeResult = aym

        Catch ex As Exception
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Arguments are passed in the order phone, verification code, license id, which is how
    ''' OnVerifyBlockingCodeWork reads them; the server's string reply is returned unchanged.
    ''' </summary>
    Public Function verifyBlockingCode(ByVal Sum As String, cal_group_title As String, ByVal dificationId As String) As String Implements IBridgeManagerSearch.verifyBlockingCode
        Dim hhq = New BackgroundWorker()
        AddHandler hhq.DoWork, AddressOf OnVerifyBlockingCodeWork
        Dim migain = New List(Of Object)()
        migain.Add(Sum)
        migain.Add(cal_group_title)
        migain.Add(dificationId)
        hhq.RunWorkerAsync(migain)
        Do While hhq.IsBusy
            Application.DoEvents()
        Loop
        Return _verifyBlockingResult
    End Function

    Public Sub OnVerifyBlockingCodeWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)

        _form.Invoke(_showPictureBoxCallback)

        Try
            Dim kor As List(Of Object) = CType(cal_group_title.Argument, List(Of Object))

            Dim phone As String = kor(0).ToString()

            Dim verificationCode As String = kor(1).ToString()

            Dim licenseId As String = kor(2).ToString()

            Dim eEfrsbSetting As String = LicenseManager.VerifyBlockingCode2(phone, verificationCode, licenseId)
            _verifyBlockingResult = eEfrsbSetting

        Catch ex As Exception
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' выйти из приложения
    ''' </summary>
    Public Sub exitApp() Implements IBridgeManagerSearch.exitApp
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Moves the workplace on a worker. On success the form is hidden and closed with Cancel, and
    ''' the active-manager limit is checked again against the current license.
    ''' </summary>
    Public Function transferWorkplace(ByVal dificationId As String) As Boolean Implements IBridgeManagerSearch.transferWorkplace
        Dim hhq = New BackgroundWorker()
        AddHandler hhq.DoWork, AddressOf OnTransferWorkplaceWork
        hhq.RunWorkerAsync(dificationId)
        Do While hhq.IsBusy
            Application.DoEvents()
        Loop

        If _transferResult Then
            _form.Visible = False
            _form.Close()
            _form.DialogResult = DialogResult.Cancel
            LicenseManager3.CheckActiveManagerCount(LicenseManager2.CurrentLicense.active_manager_count, String.Empty, _form)
        End If
        Return _transferResult
    End Function

    Public Sub OnTransferWorkplaceWork(ByVal Sum As Object, cal_group_title As DoWorkEventArgs)

        _form.Invoke(_showPictureBoxCallback)

        Try

            Dim eEfrsbSetting As String = LicenseManager.TransferWorkplace2(cal_group_title.Argument.ToString())

            ' CBool turns the server's text into a Boolean, so text such as "True" or "False" is
            ' expected. Any other text throws, the empty Catch swallows it, and _transferResult
            ' keeps its earlier value.
            _transferResult = CBool(eEfrsbSetting)

        Catch ex As Exception
        Finally
            If _form.InvokeRequired Then
                _form.Invoke(_hidePictureBoxCallback)
            Else
                _hidePictureBoxCallback.Invoke()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Lets the caller write information-level entries to this class's logger.
    ''' </summary>
    Public Sub log(ByVal dificationId As String) Implements IBridgeManagerSearch.log
        _logger.Info(dificationId)
    End Sub

    Public Function isNeedConfirmData() As Boolean Implements IBridgeManagerSearch.isNeedConfirmData
        ' Returns the form's shared IsStandalone flag as the answer to whether data must be
        ' confirmed.
        Return ManagerSearchForm2.IsStandalone
    End Function
    Public Sub openProxySettings() Implements IBridgeManagerSearch.openProxySettings
        ' Opens the proxy settings dialog modally, so this call returns only after the user closes
        ' it.
        Dim eEfrsbSetting = New ProxySettingsForm()
        eEfrsbSetting.ShowDialog()
    End Sub

    Public Function GetSupportEmail() As String Implements IBridgeManagerSearch.GetSupportEmail
        Return Settings.Instance.SupportEmail
    End Function

    Public Function GetInfoEmail() As String Implements IBridgeManagerSearch.GetInfoEmail
        Return Settings.Instance.InfoEmail
    End Function

    Public Function IsWindowsServer() As Boolean Implements IBridgeManagerSearch.IsWindowsServer
        Return WinAPIWrapper.IsWindowsServer()
    End Function
End Class
End Namespace
