' Connects a manager-registration web page hosted in ManagerSearchForm2 to the desktop side. Each
' Implements member is a call from the page and answers with a string or a Boolean. Long
' operations run off the UI thread, on a BackgroundWorker or through a delegate's BeginInvoke,
' while the UI thread pumps Application.DoEvents until they end, so the page sees a synchronous
' call and the form stays responsive. Worker results come back through private fields that are
' read after the pump loop, and the form's picture box is shown while work runs. Registration
' either loads a license directly through saveManagerInfo or goes through ContractStart,
' ContractReg and then ContractRegEmail or ContractRegConfirm, which share the request id in
' _idTrial; after a license arrives the local manager record gets SRO data, and the form closes
' and may hand over to a key wizard.
Imports System.ComponentModel
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models
Imports GARTARO.ServerLicense.Ralt
Imports Interop.Instruction
Imports Interop.Mimelio.efrsb
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Address
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal
Imports OBVEVO.WebForms.ManagerSearchForm
Imports Slepov.Russian.Morpher

Namespace ManagerProcedureForms
	Public Class ManagerSearchBridge
		Implements IBridgeManagerSearch
		''' <summary>
		''' Entries are logged under the form type's logger name, not under this class.
		''' </summary>
		Private Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerSearchForm2))
		''' <summary>
		''' Prebuilt delegates for _form.Invoke, which needs a delegate instance to marshal a call
		''' from a worker thread onto the UI thread; on the UI thread they are invoked directly.
		''' </summary>
		Dim _showPictureBoxHandler As New UiUpdateDelegate(AddressOf ShowPictureBox)
		Dim _hidePictureBoxHandler As New UiUpdateDelegate(AddressOf HidePictureBox)
		Dim _showProgressHandler As New UiUpdateDelegate(AddressOf ShowProgress)
		Dim _hideProgressHandler As New UiUpdateDelegate(AddressOf HideProgress)
		Dim _redirectHandler As New RedirectDelegate(AddressOf RedirectOnManagersLimit)
		Dim _form As ManagerSearchForm2
		''' <summary>
		''' The last deserialized registration input. ShowOldRegistration reads it to prefill the
		''' key request, so it stays Nothing until a save has parsed its JSON.
		''' </summary>
		Dim _model As ManagerSearchModel
		''' <summary>
		''' Id of the manager record just created. SaveSroData loads the record by this id, so it
		''' must be set before that call.
		''' </summary>
		Dim _managerId As Guid
		Private ReadOnly _raltApi As New RaltAPI
		''' <summary>
		''' Request id from the first successful contract start. While it is set, ContractStart
		''' resends the code instead of starting again, and ContractReg, ContractRegEmail and
		''' ContractRegConfirm all send it.
		''' </summary>
		Private _idTrial As String = Nothing
		''' <summary>
		''' License data for the new manager. SaveManagerWork fills it and RedirectOnManagersLimit
		''' hands it to the key wizard.
		''' </summary>
		Dim _licenseInfo As LicenseInfo
		''' <summary>
		''' Set once a manager login exists. RedirectOnManagersLimit clears it after showing the
		''' wizard, so the handover happens only once.
		''' </summary>
		Dim _needRedirect As Boolean = False
		''' <summary>
		''' Result fields written by the worker methods and returned by their public wrappers after
		''' the pump loop. A call that throws leaves the value from the previous call in place.
		''' </summary>
		Dim _verifyConfirmCodeResult As String = String.Empty
		Dim _sendConfirmCodeResult As String = String.Empty
		Dim _trialCodeResult As String = String.Empty
		''' <summary>
		''' Returned by getDataOfTrialManager when the server is unreachable or the lookup fails.
		''' </summary>
		Dim _trialManagerData As String = "Тестов Тест Тестович 999999"
		Dim _blockingCodeResult As String = String.Empty
		Dim _verifyBlockingCodeResult As String = String.Empty
		Dim _transferWorkplaceResult As Boolean
		Sub New(ByVal form As ManagerSearchForm2)
			MyBase.New()
			_form = form
		End Sub

		''' <summary>
		''' These helpers touch controls directly, so they must run on the UI thread; worker code
		''' reaches them through _form.Invoke.
		''' </summary>
		Public Sub ShowPictureBox()
			_form.PictureBox1.Visible = True
		End Sub

		Public Sub HidePictureBox()
			_form.PictureBox1.Visible = False
		End Sub

		Public Sub ShowProgress()
			_form.lblProgress.Visible = True
		End Sub

		Public Sub HideProgress()
			_form.lblProgress.Visible = False
		End Sub

		''' <summary>
		''' Checks server access with an empty link argument and returns the Boolean as "True" or
		''' "False".
		''' </summary>
		Public Function VerifyConnection() As String Implements IBridgeManagerSearch.VerifyConnection
			Return Settings.VerifyingAccessLink("").ToString()
		End Function

		''' <summary>
		''' Empty or Nothing links are ignored, because VB treats Nothing as equal to an empty
		''' string. Any other link is started with the system handler only if IsWebLink accepts it;
		''' otherwise it is logged.
		''' </summary>
		Public Sub openPublicLink(ByVal link As String) Implements IBridgeManagerSearch.openPublicLink
			If link <> String.Empty Then
				If IsWebLink(link) Then
					System.Diagnostics.Process.Start(link)
				Else
					Logger.WarnFormat("Ссылка не открыта: {0}", link)
				End If
			End If
		End Sub

		Private Shared Function IsWebLink(ByVal link As String) As Boolean
			Dim parsed As Uri = Nothing
			' The trimmed text must parse as an absolute URI, so relative paths and plain words
			' fail here. Only http, https and mailto pass, so file paths and other schemes are
			' never started.
			If Not Uri.TryCreate(link.Trim(), UriKind.Absolute, parsed) Then Return False
			Return parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps OrElse parsed.Scheme = Uri.UriSchemeMailto
		End Function

		''' <summary>
		''' Runs SaveManagerWork on a worker and blocks by pumping messages until it finishes, which
		''' lets the form serve the Invoke calls the worker makes.
		''' </summary>
		Public Sub saveManagerInfo(ByVal json As String) Implements IBridgeManagerSearch.saveManagerInfo
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.SaveManagerWork
			If Not worker.IsBusy Then worker.RunWorkerAsync(json)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop

		End Sub

		Public Function GetVarsionPAU() As String Implements IBridgeManagerSearch.GetVarsionPAU
			Return AppInfo.ProductVersionFull
		End Function

		Public Sub RedirectOnManagersLimit()
			' Hands over to the key wizard only when a login was created, license info exists, the
			' current license has no trial start date and the database holds more than one
			' manager. For example, registering the first manager gives a count of 1, so the form
			' just closes without the wizard.
			If _needRedirect And _licenseInfo IsNot Nothing AndAlso (String.IsNullOrEmpty(LicenseManager2.CurrentLicense.trial_date_start) And BO.ManagerBO.GetManagersCount() > 1) Then
				_form.Visible = False

				Dim dialog As New ApplyKeyWizard(_licenseInfo)
				dialog.ShowCompletion(_form)
				' Cleared so that a second call cannot reopen the wizard.
				_needRedirect = False
			End If
		End Sub

		''' <summary>
		''' Worker body for saveManagerInfo, running on a thread-pool thread, so UI changes go
		''' through _form.Invoke, which the UI thread serves while pumping. When Common.g_IsProPlus
		''' is set, SaveManagerProPlus does the work. Otherwise the code loads a license from the
		''' server, then creates the local record, writes SRO data, sets up auto-login and closes
		''' the form.
		''' </summary>
		Public Sub SaveManagerWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Dim json As String = e.Argument.ToString
			If Common.g_IsProPlus Then
				SaveManagerProPlus(json)
				' The g_IsProPlus branch exits before the Try below, so it hides the indicator
				' itself.
				If _form.InvokeRequired Then
					_form.Invoke(_hidePictureBoxHandler)
				Else
					_hidePictureBoxHandler.Invoke()
				End If
				Exit Sub
			End If

			Try
				Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
				_model = serializer.Deserialize(Of ManagerSearchModel)(json)
				Me.CleanModelNames(_model)

				' When the page sent no full name, it is built from the last, first and middle
				' names. For example, "A", "" and "B" give "A  B", which the Replace below turns
				' into "A B".
				If _model.fio Is Nothing Or _model.fio = String.Empty Then
					_model.fio = _model.lastName.Trim() + " " + _model.firstName.Trim() + " " + _model.middleName.Trim()
				End If
				_model.fio = _model.fio.Replace("  ", " ")

				' Duplicate names are rejected before any server call, and DialogResult None keeps
				' the form open.
				If BO.ManagerBO.CheckName(_model.firstName.Trim(), _model.middleName.Trim(), _model.lastName.Trim(), Nothing) Then
					Alert.Warning(_form, "Управляющий с таким именем уже существует.")
					_form.DialogResult = DialogResult.None
					Exit Sub
				End If

				' Server-side manager entry, made of the registry number, the full name, an empty
				' procedure list and the license source.
				Dim manager As New managers(_model.efrsb_numb.Trim(), _model.fio.Trim(), New List(Of procedure), source_manager.ama_pro_licenses)
				Dim response As license_response = LicenseManager3.LoadLicense(manager, _model.email, _model.phone, "FormManagerSearch")

				' The response counts as a success only when it carries an unpacked license, which
				' then becomes the current license.
				If response IsNot Nothing AndAlso response.license_unpacked IsNot Nothing Then
					LicenseManager2.IsLicensed = True
					LicenseManager2.CurrentLicense = response.license_unpacked

					LicenseManager3.AddManagerToServerList(manager)

					Me._licenseInfo = LicenseManager3.CreateManagerLicense(_model.lastName.Trim(), _model.middleName.Trim(), _model.firstName.Trim(), _model.efrsb_numb.Trim())
					' Trial managers get the trial database instead of a new local record, with
					' progress written to the form's label. The Exit Sub skips closing the form
					' and the redirect, while Finally still hides the indicator.
					If response.license_unpacked.trial_manager Then
						Try
							_form.Invoke(_showProgressHandler)
							LicenseManager3.DownloadTrialDatabase(_form.lblProgress)
						Catch ex As Exception
							Logger.ErrorFormat("Ошибка получении базы данных: {0}", ex.Message)
						Finally
							If _form.InvokeRequired Then _form.Invoke(_hideProgressHandler) Else _hideProgressHandler.Invoke()
						End Try
						Exit Sub
					Else
						' The last argument tells record creation whether the online license
						' allows any debtors.
						Dim record As create_manager_record = BO.ManagerBO.CreateManagerRecord(_model.firstName.Trim(), _model.middleName.Trim(), _model.lastName.Trim(), _model.efrsb_numb.Trim(), LicenseManager2.DeptorCountFromLicenseOnline > 0)
						If record.login <> String.Empty Then Me._licenseInfo.Login = record.login
						If record.manager_id <> String.Empty Then
							_managerId = New Guid(record.manager_id)
							Me.SaveSroData(_model)
						End If
					End If
					' A non-empty login enables the wizard handover. Auto-login with a hash of the
					' default user password is turned on for a trial license, or when the database
					' holds exactly one manager.
					If Me._licenseInfo.Login <> String.Empty Then
						_needRedirect = True

						If LicenseManager2.CurrentLicense.trial_date_start IsNot Nothing Or BO.ManagerBO.GetAll(Nothing).Manager.Count = 1 Then
							Settings.Instance.AIsAutoLogin = True
							Settings.Instance.ALastLogin = Me._licenseInfo.Login
							Settings.Instance.APasswdHash = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
						End If
					End If

					' The form is closed first; RedirectOnManagersLimit then decides whether to
					' show the wizard in its place.
					Me.closeForm()
					_redirectHandler.Invoke()
				ElseIf Not String.IsNullOrEmpty(response.error) AndAlso response.error.Contains("Нет свободных мест для АУ") Then
					Dim message As String = Me.BuildNoFreeSlotsMessage(response.error)
					Me.ShowRegistrationError(message)
				Else
					Me.ShowRegistrationError(response.error)
				End If

			Catch ex As Exception
				' Any exception gives the generic registration message; only the exception text is
				' logged.
				Me.ShowRegistrationError()
				Logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", ex.Message)
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

		''' <summary>
		''' Example: a server error ending in "код ошибки: 42" gives the fixed explanation, a blank
		''' line and "Код ошибки: 42.". Without the marker, only the explanation is returned. If
		''' there is no space after the colon, the marker text stays in the code, because Replace
		''' only matches the spaced form.
		''' </summary>
		Private Function BuildNoFreeSlotsMessage(ByVal serverError As String) As String
			Dim ret As New System.Text.StringBuilder()

			ret.AppendLine("При добавлении нового арбитражного управляющего произошла ошибка. Причина:").AppendLine()
			ret.Append(" - по договору достигнуто максимальное количество арбитражных управляющих.")

			If Not String.IsNullOrEmpty(serverError) Then
				Dim codeIndex As Integer = serverError.IndexOf("код ошибки:")
				If codeIndex <> -1 Then
					Dim errorCode As String = serverError.Substring(codeIndex)
					errorCode = errorCode.Replace("код ошибки: ", "")
					ret.AppendLine().AppendLine()
					ret.AppendFormat("Код ошибки: {0}.", errorCode)
				End If
			End If

			Return ret.ToString()
		End Function

		''' <summary>
		''' Passes each name part to StringUtils.ClearControlCharInString before the names are
		''' trimmed, compared and sent to the server.
		''' </summary>
		Private Sub CleanModelNames(ByVal model As ManagerSearchModel)
			StringUtils.ClearControlCharInString(model.lastName)
			StringUtils.ClearControlCharInString(model.firstName)
			StringUtils.ClearControlCharInString(model.middleName)
		End Sub

		''' <summary>
		''' When the old registration method is configured, this opens the key request instead.
		''' Otherwise the message starts with the server text. It uses the generic step error when
		''' that text is empty or has no Cyrillic letter, or a fixed sentence when a trial was
		''' already issued. It always ends with the support contacts from settings.
		''' </summary>
		Private Sub ShowRegistrationError(Optional ByVal errorText As String = "")
			If SLFunctions.UseOldRegMethod Then
				Me.ShowOldRegistration()
				Exit Sub
			End If

			Dim message = New System.Text.StringBuilder()

			If Not String.IsNullOrEmpty(errorText) Then
				errorText = errorText.Trim()
			End If

			' Server text without any Cyrillic letter is dropped, so Latin-only technical errors
			' are replaced by the generic line.
			If Not Me.ContainsCyrillic(errorText) Then
				errorText = String.Empty
			End If

			If Not String.IsNullOrEmpty(errorText) Then
				If errorText.Contains("Для данного управляющего уже выдавался триал") Then
					message.AppendLine("Вы уже регистрировали ознакомительную версию LORDATEC.").AppendLine()
				Else
					message.AppendLine(errorText.Trim()).AppendLine()
				End If
			Else
				message.AppendLine("Возникла ошибка на шаге регистрации.").AppendLine()
			End If

			message.AppendLine("Обратитесь в техническую поддержку: ")
			message.AppendFormat("Email: {0}", Settings.Instance.SupportEmail).AppendLine()
			message.AppendFormat("Телефоны: {0}", String.Join(", ", Settings.Instance.SupportPhoneNumbers)).AppendLine()
			message.AppendLine("Режим работы: пн.-пт. 07.00-19.00(мск)")
			message.Append(vbTab & "             сб.-вс. 10.00-14.00(мск)")

			Alert.Warning(_form, message.ToString())
		End Sub

		''' <summary>
		''' ё and Ё lie outside the contiguous А-я range in Unicode, so the pattern lists them
		''' separately.
		''' </summary>
		Private Function ContainsCyrillic(ByVal text As String) As Boolean
			If String.IsNullOrEmpty(text) Then
				Return False
			End If

			Dim cyrillic As New System.Text.RegularExpressions.Regex("[А-Яа-яёЁ]")
			Return cyrillic.IsMatch(text)
		End Function

		''' <summary>
		''' Proxy settings are checked and saved only when the proxy is enabled and a login or
		''' address is given; otherwise nothing is saved and "True" is returned. A failed check
		''' leaves the stored settings unchanged and returns "False".
		''' </summary>
		Public Function saveProxySettings(ByVal json As String) As String Implements IBridgeManagerSearch.saveProxySettings
			Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
			Dim proxy As OBVEVO.WebForms.ManagerSearchForm.ProxySettings = serializer.Deserialize(Of OBVEVO.WebForms.ManagerSearchForm.ProxySettings)(json)

			Dim isAccessible As Boolean = True

			If proxy.useProxy And (proxy.login <> String.Empty Or proxy.address <> String.Empty) Then
				isAccessible = Settings.VerifyingAccessLink(proxy.useProxy,
															proxy.address.Trim(),
															proxy.port.Trim(),
															proxy.login.Trim(),
															proxy.password.Trim(),
															"")
				If isAccessible Then
					Settings.Instance.AUseProxy = True
					Settings.Instance.AProxyLogin = proxy.login.Trim()
					Settings.Instance.AProxyPassword = proxy.password.Trim()
					Settings.Instance.AProxyServer = proxy.address.Trim()
					Settings.Instance.AProxyPort = CInt(proxy.port.Trim())
				End If
			End If

			Return isAccessible.ToString()
		End Function

		''' <summary>
		''' Closes the form and sets its dialog result to OK.
		''' </summary>
		Public Sub closeForm() Implements IBridgeManagerSearch.closeForm
			_form.Close()
			_form.DialogResult = DialogResult.OK
		End Sub

		''' <summary>
		''' Needs the parsed model to prefill the key request with names and registry number;
		''' without it, only a warning is shown.
		''' </summary>
		Private Sub ShowOldRegistration()
			If _model IsNot Nothing Then
				Me.closeForm()

				Dim dialog As New RequestKeyWizard()
				dialog.ShowPackageDialog(_model.lastName.Trim(), _model.middleName.Trim(), _model.firstName.Trim(), _model.efrsb_numb.Trim())
				Return
			End If
			Alert.Warning(_form, "Ошибка на шаге регистрации, обратитесь в тех поддержку.")
		End Sub

		''' <summary>
		''' Registration path when g_IsProPlus is set. It loads the license, then creates the
		''' manager through ManagerBO.CreateEnterprise instead of CreateManagerRecord, writes SRO
		''' data and closes the form. Server errors show a message and close the form; exceptions
		''' after the license call are only logged.
		''' </summary>
		Private Sub SaveManagerProPlus(ByVal json As String)
			Try
				Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
				_model = serializer.Deserialize(Of ManagerSearchModel)(json)
				Me.CleanModelNames(_model)

				Dim manager As New managers(_model.efrsb_numb.Trim(), _model.fio.Trim(), New List(Of procedure), source_manager.ama_pro_licenses)

				Dim response As license_response = Nothing
				Dim managerData As ManagerDS
				Dim managerRow As ManagerDS.ManagerRow

				Try
					response = LicenseManager3.LoadLicense(manager, _model.email, _model.phone, "FormManagerSearch")
				Catch ex1 As Exception
					If response IsNot Nothing AndAlso Not String.IsNullOrEmpty(response.error) Then
						Me.ShowRegistrationError(response.error)
						Logger.Error($"Регистрация арбитражного управляющего, сообщение с сервера лицензий: '{response.error}'.", ex1)
					Else
						Me.ShowRegistrationError()
						Logger.Error($"Произошла ошибка при получении лицензии во время регистрации нового арбитражного управляющего.", ex1)
					End If
					Me.closeForm()
					Return
				End Try

				' Any error text from the server stops the save, even when a license came back
				' with it.
				If response IsNot Nothing AndAlso Not String.IsNullOrEmpty(response.error) Then
					' Все ошибки на ряду с "Нет свободных мест для АУ" должны быть сформлированы на стороне LORDATEC.
					If response.error.Contains("Нет свободных мест для АУ") Then
						Dim message As String = Me.BuildNoFreeSlotsMessage(response.error)
						Me.ShowRegistrationError(message)
					Else
						Me.ShowRegistrationError(response.error)
					End If

					Me.closeForm()
					Return
				End If

				' Проверяем, вернулась ли лицензия
				If response.license_unpacked Is Nothing Then
					' This goes to the outer Catch, which logs it without showing a message.
					Throw New ApplicationException("Не удалось расшифровать данные о лицензии.")
				End If

				' The row is built before the duplicate check below and is simply discarded when
				' the name is taken.
				managerData = New ManagerDS()

				managerRow = BO.ManagerBO.NewManagerRow(managerData)
				managerData.Manager.AddManagerRow(managerRow)

				'проверяем в БД есть ли уже управ с таким именем

				If BO.ManagerBO.CheckName(_model.firstName.Trim(), _model.middleName.Trim(), _model.lastName.Trim(), Nothing) Then
					Alert.Warning(_form, "Управляющий с таким именем уже существует.")
					_form.DialogResult = DialogResult.None
					Exit Sub
				End If

				' Names, registry number, address choice and sex are filled in only when nobody is
				' logged in or the user is a superuser; otherwise the row keeps NewManagerRow's
				' values.
				If WorkspaceState.CurrentUser Is Nothing OrElse WorkspaceState.IsSuperuser Then
					DBCommon.SetDbValue(managerRow, "lastname", _model.lastName.Trim(), DBCommon.DBTypeEnum.String)
					DBCommon.SetDbValue(managerRow, "firstname", _model.firstName.Trim(), DBCommon.DBTypeEnum.String)
					DBCommon.SetDbValue(managerRow, "middlename", _model.middleName.Trim(), DBCommon.DBTypeEnum.String)
					DBCommon.SetDbValue(managerRow, "elrolor_regnum", _model.efrsb_numb.Trim(), DBCommon.DBTypeEnum.String)

					' Закрепленный адресс по умолчанию - Зарегистрированный
					DBCommon.SetDbValue(managerRow, "default_post_address", 0)

					' The full name is analyzed for declension. Sex is stored as True when
					' РодЧисло is 0, and as False otherwise or when the analysis returns Nothing.
					Dim declension As IСклоняемое = New Склонятель().Проанализировать(_model.fio)
					If declension IsNot Nothing Then
						DBCommon.SetDbValue(managerRow, "sex", declension.РодЧисло = 0, DBCommon.DBTypeEnum.Boolean)
					Else
						DBCommon.SetDbValue(managerRow, "sex", False, DBCommon.DBTypeEnum.Boolean)
					End If
				End If

				' CreateEnterprise returns the new id, which SaveSroData needs to load the record.
				_managerId = BO.ManagerBO.CreateEnterprise(managerData)
				Me.SaveSroData(_model)
				Me.closeForm()

			Catch ex As Exception
				Logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", ex.Message)
			End Try ' Try Save
		End Sub

		''' <summary>
		''' Loads the new manager and stores its INN. When an SRO registration number was entered,
		''' it also fills the SRO fields and address. It then saves the record in every case.
		''' </summary>
		Private Sub SaveSroData(ByVal model As ManagerSearchModel)
			Dim managerData As ManagerDS = BO.ManagerBO.GetById(_managerId)

			Dim managerRow As ManagerDS.ManagerRow = managerData.Manager(0)

			managerRow.inn = model.inn.Trim()

			If model.sroRegNum <> String.Empty Then
				' The base address is shared across Client, so it is assigned before the client is
				' built.
				Client.base_url = Settings.Instance.BaseEfrsbUrl
				Dim efrsbClient As New Client

				efrsbClient.license_token = LicenseManager2.CurrentLicense.license_id

				Dim sroList As List(Of Interop.Mimelio.efrsb.СРО) = Nothing
				Try
					' A failed list request is logged and treated like a missing SRO, so the
					' page's own values are used below.
					sroList = efrsbClient.Список_СРО_АУ()
				Catch ex As Exception
					Logger.ErrorFormat("url - {1}/ama-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ - {0}", ex, Client.base_url)
				End Try
				Dim foundSro As Interop.Mimelio.efrsb.СРО = Nothing
				If sroList IsNot Nothing Then
					' The SRO is matched by the INN from the page, and the first match wins.
					foundSro = sroList.FirstOrDefault(Function(sro) sro.ИНН = model.sro_inn)
				End If

				Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()

				' The SRO address arrives as a JSON string inside the model. It is stored both as
				' a formatted full address and as serialized AddressModel JSON.
				Dim sroAddress As SroAdressModel = serializer.Deserialize(Of SroAdressModel)(model.sro_adress)

				Dim address = New AddressModel()
				address.индекс = sroAddress.index
				address.субъект.text = sroAddress.subject
				address.город.text = sroAddress.locality
				address.улица.text = sroAddress.address

				address.полныйАдрес = StringUtils.GetFullAddress(address.индекс, address.субъект.text, address.город.text, address.улица.text)
				managerRow.sro_address = address.полныйАдрес
				managerRow.sro_address_json = serializer.Serialize(address)

				' Registry data overrides the page values when a match is found; member_no joins
				' the registration number and date with " от ".
				If foundSro IsNot Nothing Then
					managerRow.shortsro = foundSro.Сокращённое_наименование
					managerRow.memberof = foundSro.Наименование
					managerRow.member_no = foundSro.Регистрационный_номер + " от " + foundSro.Дата_регистрации
					managerRow.sro_inn = foundSro.ИНН
					managerRow.sro_ogrn = foundSro.ОГРН
				Else
					managerRow.shortsro = model.sroName
					managerRow.memberof = model.sro_title
					managerRow.member_no = model.sroRegNum
					managerRow.sro_inn = model.sro_inn
					managerRow.sro_ogrn = model.sro_ogrn
				End If
			End If

			BO.ManagerBO.Update(managerData)
		End Sub

		''' <summary>
		''' kind picks the channel: "phone" requests an SMS code and "email" an email code. Any
		''' other value stores an empty string.
		''' </summary>
		Public Function sendConfirmCode(ByVal target As String, ByVal kind As String) As String Implements IBridgeManagerSearch.sendConfirmCode
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.ConfirmCodeWork
			Dim args As New List(Of Object)
			args.Add(target)
			args.Add(kind)
			worker.RunWorkerAsync(args)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop

			Return _sendConfirmCodeResult
		End Function

		Public Sub ConfirmCodeWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Try
				Dim args As List(Of Object) = e.Argument
				Dim target As String = args(0).ToString()
				Dim kind As String = args(1).ToString()
				Dim result As String = String.Empty

				If kind = "phone" Then
					result = LicenseManager3.RequestSmsConfirmCode(target.Trim())
				ElseIf kind = "email" Then
					result = LicenseManager3.RequestEmailConfirmCode(target.Trim())
				End If

				_sendConfirmCodeResult = result
			Catch ex As Exception
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

		Public Function verifyConfirmCode(ByVal target As String, ByVal code As String, ByVal kind As String) As String Implements IBridgeManagerSearch.verifyConfirmCode
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.VerifyConfirmCodeWork
			Dim args As New List(Of Object)
			args.Add(target)
			args.Add(code)
			args.Add(kind)
			worker.RunWorkerAsync(args)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop
			' A confirmed code hides the form, closes it with Cancel, reloads the workspace
			' license and checks the active manager count with the form as owner.
			If _verifyConfirmCodeResult = "True" Then
				_form.Visible = False
				_form.Close()
				_form.DialogResult = DialogResult.Cancel
				WorkspaceState.InitializeLicense()
				LicenseManager3.CheckActiveManagerCount(LicenseManager2.CurrentLicense.active_manager_count, String.Empty, _form)
			End If
			Return _verifyConfirmCodeResult
		End Function

		Public Sub VerifyConfirmCodeWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Try
				Dim args As List(Of Object) = e.Argument
				Dim target As String = args(0).ToString()
				Dim code As String = args(1).ToString()

				Dim kind As String = args(2).ToString()
				' The Boolean becomes "True" or "False", which verifyConfirmCode compares as text.
				Dim isConfirmed As Boolean = LicenseManager3.VerifyConfirmCode(target, code, kind)

				_verifyConfirmCodeResult = isConfirmed.ToString()

			Catch ex As Exception
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

		Public Function sendConfirmCodeTrial(ByVal phone As String) As String Implements IBridgeManagerSearch.sendConfirmCodeTrial
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.TrialCodeWork
			worker.RunWorkerAsync(phone)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop
			Return _trialCodeResult
		End Function

		''' <summary>
		''' On failure, the generic message is shown, the form closes and "Error" is returned to the
		''' page.
		''' </summary>
		Public Sub TrialCodeWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Try
				Dim phone As String = e.Argument.ToString()
				_trialCodeResult = LicenseManager3.RequestTrialSmsCode(phone)
			Catch ex As Exception
				Me.ShowRegistrationError()
				Logger.ErrorFormat("Ошибка при отправке кода: {0}", ex.Message)
				Me.closeForm()
				_trialCodeResult = "Error"
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

		''' <summary>
		''' The first call starts a contract and stores _idTrial. While _idTrial is set, later calls
		''' resend the code for the same request instead. An OperationFailed error shows the message with a
		''' support link and keeps the form open. Any other error shows the generic text and closes
		''' the form.
		''' </summary>
		Public Function ContractStart(ByVal json As String) As Boolean Implements IBridgeManagerSearch.ContractStart
			Dim startDelegate As ContractStartDelegate = Nothing

			If String.IsNullOrEmpty(_idTrial) Then
				startDelegate = New ContractStartDelegate(AddressOf Me.StartContractRequest)
			Else
				startDelegate = New ContractStartDelegate(AddressOf Me.ResendContractCode)
			End If

			' BeginInvoke runs the chosen method on a thread-pool thread with no callback, so
			' completion is found by polling IsCompleted.
			Dim asyncResult = startDelegate.BeginInvoke(json, Nothing, Me)

			' This method runs on the UI thread, so the indicator is switched directly rather than
			' through Invoke.
			_showPictureBoxHandler.Invoke()

			While Not asyncResult.IsCompleted
				Application.DoEvents()
			End While

			_hidePictureBoxHandler.Invoke()

			' EndInvoke returns the method's result and rethrows any exception it raised.
			Dim result As RaltResult = startDelegate.EndInvoke(asyncResult)

			If Not result.IsSuccess Then
				If result.ErrorType = RaltAPIErrors.OperationFailed Then
					Me.ShowError(result.Message)
				Else
					Me.ShowRegistrationError()
					Me.closeForm()
				End If
			End If

			Return result.IsSuccess
		End Function

		''' <summary>
		''' Maps the page's registration type 1, 2 or 3 to ByEfrsb, TestManager or NewManager; any
		''' other number leaves RaltManager's default. The id is stored only on success, so after a
		''' failure the next ContractStart starts a new request.
		''' </summary>
		Private Function StartContractRequest(ByVal json As String) As RaltResult
			Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
			Dim managerInfo As RaltManagerRequest = serializer.Deserialize(Of RaltManagerRequest)(json)
			Dim raltRequest = New RaltManager()
			raltRequest.Lastname = managerInfo.Lastname
			raltRequest.Firstname = managerInfo.Firstname
			raltRequest.Middlename = managerInfo.Middlename
			raltRequest.EFRSB_Number = managerInfo.EFRSB_Number
			raltRequest.INN = managerInfo.INN
			raltRequest.Phone = managerInfo.Phone
			Select Case managerInfo.ManagerRegType
				Case RaltManagerRequest.RegTypeOne
					raltRequest.ManagerRegType = RaltManagerRegType.ByEfrsb
				Case RaltManagerRequest.RegTypeTwo
					raltRequest.ManagerRegType = RaltManagerRegType.TestManager
				Case RaltManagerRequest.RegTypeThree
					raltRequest.ManagerRegType = RaltManagerRegType.NewManager
			End Select

			Dim startResult As RaltContractStartResult = _raltApi.ContractStart(raltRequest, Settings.Instance.PRODUCT_VERSION_FULL)

			If startResult.IsSuccess Then _idTrial = startResult.IdTrial

			Return startResult
		End Function

		''' <summary>
		''' Uses the same mapping as StartContractRequest, but asks for the code again under the
		''' stored request id.
		''' </summary>
		Private Function ResendContractCode(ByVal json As String) As RaltResult
			Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
			Dim managerInfo As RaltManagerRequest = serializer.Deserialize(Of RaltManagerRequest)(json)
			Dim raltRequest = New RaltManager()
			raltRequest.Lastname = managerInfo.Lastname
			raltRequest.Firstname = managerInfo.Firstname
			raltRequest.Middlename = managerInfo.Middlename
			raltRequest.EFRSB_Number = managerInfo.EFRSB_Number
			raltRequest.INN = managerInfo.INN
			raltRequest.Phone = managerInfo.Phone
			Select Case managerInfo.ManagerRegType
				Case RaltManagerRequest.RegTypeOne
					raltRequest.ManagerRegType = RaltManagerRegType.ByEfrsb
				Case RaltManagerRequest.RegTypeTwo
					raltRequest.ManagerRegType = RaltManagerRegType.TestManager
				Case RaltManagerRequest.RegTypeThree
					raltRequest.ManagerRegType = RaltManagerRegType.NewManager
			End Select

			Return _raltApi.ResendCode(_idTrial, raltRequest)
		End Function

		''' <summary>
		''' Checks the code received after ContractStart against the stored request id; error
		''' handling matches ContractStart.
		''' </summary>
		Public Function ContractReg(ByVal code As String) As Boolean Implements IBridgeManagerSearch.ContractReg
			Dim regDelegate As New ContractRegDelegate(AddressOf Me.RequestContractReg)

			Dim asyncResult = regDelegate.BeginInvoke(code, Nothing, Me)

			_showPictureBoxHandler.Invoke()

			While Not asyncResult.IsCompleted
				Application.DoEvents()
			End While

			_hidePictureBoxHandler.Invoke()

			Dim result As RaltResult = regDelegate.EndInvoke(asyncResult)

			If Not result.IsSuccess Then
				If result.ErrorType = RaltAPIErrors.OperationFailed Then
					Me.ShowError(result.Message)
				Else
					Me.ShowRegistrationError()
					Me.closeForm()
				End If
			End If

			Return result.IsSuccess
		End Function


		Private Function RequestContractReg(ByVal code As String) As RaltResult
			Return _raltApi.ContractReg(_idTrial, code)
		End Function

		''' <summary>
		''' Only a NotValidClientRequest error keeps the form open and returns False. Every other outcome,
		''' including an OperationFailed error after its message, closes the form and returns True.
		''' </summary>
		Public Function ContractRegEmail(ByVal email As String) As Boolean Implements IBridgeManagerSearch.ContractRegEmail
			Dim emailDelegate As New ContractRegEmailDelegate(AddressOf Me.RequestContractRegEmail)

			Dim asyncResult = emailDelegate.BeginInvoke(email, Nothing, Me)

			_showPictureBoxHandler.Invoke()

			While Not asyncResult.IsCompleted
				Application.DoEvents()
			End While

			_hidePictureBoxHandler.Invoke()

			Dim result As RaltResult = emailDelegate.EndInvoke(asyncResult)

			If result.ErrorType = RaltAPIErrors.OperationFailed Then
				Me.ShowError(result.Message)
			ElseIf result.ErrorType = RaltAPIErrors.NotValidClientRequest Then
				Alert.Warning(_form, "Адрес электронной почты не соответствует формату.")
				Return False
			End If

			Me.closeForm()

			Return True
		End Function


		''' <summary>
		''' Worker target for ContractRegEmail; it sends the address under the stored request id.
		''' </summary>
		Public Function RequestContractRegEmail(ByVal email As String) As RaltResult
			Return _raltApi.ContractRegEmail(_idTrial, email)
		End Function

		''' <summary>
		''' Final contract step. It rejects a duplicate name, confirms the contract and fetches the
		''' license with retries. It then downloads the trial database, or creates the local record
		''' with auto-login and SRO data. It returns True once a license is loaded; when the license
		''' is missing or an exception occurs, it shows a message and closes the form.
		''' </summary>
		Public Function ContractRegConfirm(ByVal json As String) As Boolean Implements IBridgeManagerSearch.ContractRegConfirm
			Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
			Dim model As ManagerSearchModel = serializer.Deserialize(Of ManagerSearchModel)(json)
			' The indicator goes on before the duplicate check, and every exit path hides it
			' again.
			_showPictureBoxHandler.Invoke()
			If Me.IsManagerNameTaken(model) Then
				Alert.Warning(_form, "Управляющий с таким именем уже существует.")
				_hidePictureBoxHandler.Invoke()
				Return False
			End If
			Dim confirmDelegate As New ContractRegConfirmDelegate(AddressOf Me.ConfirmContractRequest)
			Dim asyncResult = confirmDelegate.BeginInvoke(Nothing, Me)
			While Not asyncResult.IsCompleted
				Application.DoEvents()
			End While
			Dim result As RaltResult = confirmDelegate.EndInvoke(asyncResult)
			If result.ErrorType = RaltAPIErrors.OperationFailed Then
				Me.ShowError(result.Message)
				_hidePictureBoxHandler.Invoke()
				Return False
			ElseIf Not result.IsSuccess Then
				Me.ShowRegistrationError()
				_hidePictureBoxHandler.Invoke()
				Return False
			End If

			' Second background step; it polls the server until the license is available.
			Dim fetchDelegate As New LicenseFetchDelegate(AddressOf Me.FetchLicenseWithRetries)
			asyncResult = fetchDelegate.BeginInvoke(Nothing, Me)
			While Not asyncResult.IsCompleted
				Application.DoEvents()
			End While
			Dim license As license_response = fetchDelegate.EndInvoke(asyncResult)
			Dim manager As New managers(model.efrsb_numb.Trim(), model.fio.Trim(), New List(Of procedure), source_manager.ama_pro_licenses)

			Try
				If license IsNot Nothing And license.license_unpacked IsNot Nothing Then
					LicenseManager2.IsLicensed = True
					LicenseManager2.CurrentLicense = license.license_unpacked

					LicenseManager3.AddManagerToServerList(manager)

					If license.license_unpacked.trial_manager Then
						Try
							_showProgressHandler.Invoke()
							LicenseManager3.DownloadTrialDatabase(_form.lblProgress)
						Catch ex As Exception
							Logger.ErrorFormat("Ошибка получении базы данных: {0}", ex.Message)
						Finally
							_hideProgressHandler.Invoke()
						End Try
					Else
						Dim record As create_manager_record = BO.ManagerBO.CreateManagerRecord(model.firstName.Trim(), model.middleName.Trim(), model.lastName.Trim(), model.efrsb_numb.Trim(), LicenseManager2.DeptorCountFromLicenseOnline > 0)

						' A returned record enables the wizard handover flag; auto-login is set
						' only when the record carries a login.
						If record IsNot Nothing Then
							_needRedirect = True
							If Not String.IsNullOrEmpty(record.login) Then
								Settings.Instance.AIsAutoLogin = True
								Settings.Instance.ALastLogin = record.login
								Settings.Instance.APasswdHash = Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)
							End If

							If record.manager_id <> String.Empty Then
								_managerId = New Guid(record.manager_id)
								Me.SaveSroData(model)
							End If
						End If
					End If

					Return True
				Else
					' ShowRegistrationError drops text without Cyrillic letters, so an exception
					' message stored by FetchLicenseWithRetries may show only as the generic line.
					Me.ShowRegistrationError(license.error)
					Me.closeForm()
					Return False
				End If
			Catch ex As Exception
				Me.ShowRegistrationError()
				Me.closeForm()
				Logger.ErrorFormat("Ошибка при сохранении управляющего: {0}", ex.Message)
				Return False
			Finally
				_hidePictureBoxHandler.Invoke()
			End Try
		End Function

		Private Function IsManagerNameTaken(ByVal model As ManagerSearchModel) As Boolean
			Return BO.ManagerBO.CheckName(model.firstName.Trim(), model.middleName.Trim(), model.lastName.Trim(), Nothing)
		End Function

		''' <summary>
		''' A confirmed contract's number becomes the default contract number and is saved to the
		''' license store before the license is fetched.
		''' </summary>
		Private Function ConfirmContractRequest() As RaltResult
			Dim result As RaltContractRegResult = _raltApi.ContractRegConfirm(_idTrial)

			If result.IsSuccess Then
				LicenseManager2.DefaultContractNumber = result.ContractNumber
				LicenseStore.SaveContract(result.ContractNumber)
			End If

			Return result
		End Function

		''' <summary>
		''' The test runs before the decrement, so the body runs four times (3, 2, 1, 0), each after
		''' a 2000 ms pause, for up to about 8 seconds of waiting plus request time. The loop stops
		''' early once a response carries an unpacked license. An exception becomes a response
		''' holding only its message, and the last response is returned.
		''' </summary>
		Private Function FetchLicenseWithRetries() As license_response
			Dim attempts As Integer = 3
			Dim license As license_response = Nothing
			Do While (attempts >= 0)
				attempts -= 1
				Threading.Thread.Sleep(2000)
				Try
					license = LicenseManager3.FetchLicenseFromServer()
				Catch ex As Exception
					license = New license_response() With {.error = ex.Message}
				End Try

				If license IsNot Nothing And license.license_unpacked IsNot Nothing Then
					Exit Do
				End If

			Loop
			Return license
		End Function

		''' <summary>
		''' The support email's position and length in the built message mark the span shown as a
		''' mailto link; IndexOf takes the first occurrence.
		''' </summary>
		Private Sub ShowError(ByVal text As String)
			Dim message As String = Me.BuildSupportMessage(text)
			Dim linkStart = message.IndexOf(Settings.Instance.SupportEmail)
			Dim linkLength = Settings.Instance.SupportEmail.Length
			Dim link As String = String.Format("mailto:{0}", Settings.Instance.SupportEmail)

			LinkMessageBox.Show(_form, message, linkStart, linkLength, link, Application.ProductName, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 450)
		End Sub


		''' <summary>
		''' Example: "Ошибка сервера" becomes "Ошибка сервера.", then a blank line and the support
		''' sentence. Text ending in "." or "!" gets no extra period, and empty text gives only the
		''' support sentence.
		''' </summary>
		Private Function BuildSupportMessage(ByVal text As String) As String
			Dim message = New System.Text.StringBuilder()
			message.Append(text.Trim())
			If message.Length > 0 Then
				If message.Chars(message.Length - 1) <> "." AndAlso
				   message.Chars(message.Length - 1) <> "!" Then
					message.Append(".")
				End If
				message.AppendLine()
				message.AppendLine()
			End If
			message.AppendFormat("Обратитесь в техническую поддержку {0}.", Settings.Instance.SupportEmail)
			Return message.ToString()
		End Function


		Public Function getEdition() As String Implements IBridgeManagerSearch.getEdition
			Return WorkspaceState.ProductEdition
		End Function

		''' <summary>
		''' LoadTrialManagerData has no parameters but can still handle DoWork, because VB allows
		''' relaxed delegate conversion.
		''' </summary>
		Public Function getDataOfTrialManager() As String Implements IBridgeManagerSearch.getDataOfTrialManager
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.LoadTrialManagerData
			worker.RunWorkerAsync()
			Do While worker.IsBusy
				Application.DoEvents()
			Loop
			Return _trialManagerData
		End Function

		Public Sub LoadTrialManagerData()
			_form.Invoke(_showPictureBoxHandler)
			Try
				' Without server access, or when the lookup throws, the field keeps its current
				' value.
				If Settings.VerifyingAccessLink("") Then
					Try
						_trialManagerData = LicenseManager3.GetTrialManagerData()
					Catch ex As Exception
					End Try
				End If
			Catch ex As Exception
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

		Public Sub openLink(ByVal link As String) Implements IBridgeManagerSearch.openLink
			If link <> String.Empty Then
				If IsWebLink(link) Then
					System.Diagnostics.Process.Start(link)
				Else
					Logger.WarnFormat("Ссылка не открыта: {0}", link)
				End If
			End If
		End Sub

		''' <summary>
		''' Non-numeric ids are logged. The article URL goes through openLink, so only web and
		''' mailto links are started.
		''' </summary>
		Public Sub OpenSupportLink(ByVal articleId As String) Implements IBridgeManagerSearch.OpenSupportLink
			Try
				Dim article As Integer = 0

				If Integer.TryParse(articleId, article) Then
					Dim articleUrl As String = InstructionUrlHelper.GetUrl(article)

					Me.openLink(articleUrl)
				Else
					Logger.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", articleId)
				End If
			Catch ex As Exception
				Logger.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
			End Try
		End Sub

		''' <summary>
		''' The phone is returned when present; otherwise the email is returned, even if it is
		''' empty.
		''' </summary>
		Public Function getAccountLogin() As String Implements IBridgeManagerSearch.getAccountLogin
			If LicenseManager2.CurrentLicense.phone IsNot Nothing And LicenseManager2.CurrentLicense.phone <> String.Empty Then
				Return LicenseManager2.CurrentLicense.phone
			Else : Return LicenseManager2.CurrentLicense.email
			End If
		End Function

		Public Function sendBlockingCode(ByVal target As String, ByVal kind As String) As String Implements IBridgeManagerSearch.sendBlockingCode
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.SendBlockingCodeWork
			Dim args As New List(Of Object)
			args.Add(target)
			args.Add(kind)
			worker.RunWorkerAsync(args)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop
			Return _blockingCodeResult
		End Function

		Public Sub SendBlockingCodeWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Try
				Dim args As List(Of Object) = e.Argument
				Dim target As String = args(0).ToString()
				Dim kind As String = args(1).ToString()
				Dim result As String = String.Empty
				' RequestWorkplaceBlock takes kind first and target second.
				result = LicenseManager3.RequestWorkplaceBlock(kind, target.Trim())
				_blockingCodeResult = result

			Catch ex As Exception
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub


		Public Function verifyBlockingCode(ByVal target As String, ByVal kind As String, ByVal code As String) As String Implements IBridgeManagerSearch.verifyBlockingCode
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.VerifyBlockingCodeWork
			Dim args As New List(Of Object)
			args.Add(target)
			args.Add(kind)
			args.Add(code)
			worker.RunWorkerAsync(args)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop
			Return _verifyBlockingCodeResult
		End Function

		Public Sub VerifyBlockingCodeWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Try
				Dim args As List(Of Object) = e.Argument
				Dim target As String = args(0).ToString()
				Dim kind As String = args(1).ToString()

				Dim code As String = args(2).ToString()

				' The confirmation takes target, kind and code, unlike the request, which puts
				' kind first.
				Dim result As String = LicenseManager3.ConfirmWorkplaceBlock(target, kind, code)
				_verifyBlockingCodeResult = result

			Catch ex As Exception
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

#Region "Закрытие приложения"
		Public Sub exitApp() Implements IBridgeManagerSearch.exitApp
			Application.Exit()
		End Sub

#End Region

		''' <summary>
		''' On success, this does the same handover as verifyConfirmCode, but without WorkspaceState.InitializeLicense.
		''' </summary>
		Public Function transferWorkplace(ByVal code As String) As Boolean Implements IBridgeManagerSearch.transferWorkplace
			Dim worker As New BackgroundWorker
			AddHandler worker.DoWork, AddressOf Me.TransferWorkplaceWork
			worker.RunWorkerAsync(code)
			Do While worker.IsBusy
				Application.DoEvents()
			Loop

			' The form is closed only when the converted result is True.
			If _transferWorkplaceResult Then
				_form.Visible = False
				_form.Close()
				_form.DialogResult = DialogResult.Cancel
				LicenseManager3.CheckActiveManagerCount(LicenseManager2.CurrentLicense.active_manager_count, String.Empty, _form)
			End If

			Return _transferWorkplaceResult
		End Function

		Public Sub TransferWorkplaceWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
			_form.Invoke(_showPictureBoxHandler)
			Try
				' The returned string is converted to Boolean under VB rules, so "True" and
				' "False" work. A conversion error falls into the empty Catch and leaves the
				' previous value.
				Dim result As String = LicenseManager3.TransferWorkplace2(e.Argument.ToString())
				_transferWorkplaceResult = result
			Catch ex As Exception
			Finally
				If _form.InvokeRequired Then _form.Invoke(_hidePictureBoxHandler) Else _hidePictureBoxHandler.Invoke()
			End Try
		End Sub

#Region "Логирование"
		Public Sub log(ByVal message As String) Implements IBridgeManagerSearch.log
			Logger.Info(message)
		End Sub
#End Region

		Public Function isNeedConfirmData() As Boolean Implements IBridgeManagerSearch.isNeedConfirmData
			' Returns the form's shared _isEmbedded flag.
			Return ManagerSearchForm2._isEmbedded
		End Function

		Public Sub openProxySettings() Implements IBridgeManagerSearch.openProxySettings
			Dim proxyForm = New ProxySettingsForm()
			proxyForm.ShowDialog()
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

		''' <summary>
		''' Parameterless signatures for the handler fields above.
		''' </summary>
		Public Delegate Sub UiUpdateDelegate()
		Public Delegate Sub RedirectDelegate()
		''' <summary>
		''' Signatures for the BeginInvoke and EndInvoke pairs used by the contract steps and the
		''' license fetch.
		''' </summary>
		Private Delegate Function ContractStartDelegate(ByVal json As String) As RaltResult
		Private Delegate Function ContractRegDelegate(ByVal code As String) As RaltResult
		Private Delegate Function ContractRegConfirmDelegate() As RaltResult
		Public Delegate Sub VoidDelegate()
		Private Delegate Function ContractRegEmailDelegate(ByVal email As String) As RaltResult
		Private Delegate Function LicenseFetchDelegate() As license_response

		''' <summary>
		''' Shape of the JSON the page sends to ContractStart; JavaScriptSerializer fills these
		''' properties by name.
		''' </summary>
		Friend Class RaltManagerRequest
			Private _Lastname As String
			Private _Firstname As String
			Private _Middlename As String
			Private _INN As String
			Private _EFRSB_Number As String
			Private _ManagerRegType As Integer
			Private _Phone As String

			''' <summary>
			''' Values of ManagerRegType that StartContractRequest and ResendContractCode map to
			''' RaltManagerRegType.
			''' </summary>
			Public Const RegTypeOne As Integer = 1
			Public Const RegTypeTwo As Integer = 2
			Public Const RegTypeThree As Integer = 3

			Public Property Lastname() As String                        'ФИО управляющего.
				Get
					Return _Lastname
				End Get
				Set(ByVal value As String)
					_Lastname = value
				End Set
			End Property

			Public Property Firstname() As String                        'ФИО управляющего.
				Get
					Return _Firstname
				End Get
				Set(ByVal value As String)
					_Firstname = value
				End Set
			End Property

			Public Property Middlename() As String                     'ФИО управляющего.
				Get
					Return _Middlename
				End Get
				Set(ByVal value As String)
					_Middlename = value
				End Set
			End Property

			Public Property INN() As String                            'ИНН управляющего.
				Get
					Return _INN
				End Get
				Set(ByVal value As String)
					_INN = value
				End Set
			End Property

			Public Property EFRSB_Number() As String                   'Номер ЕФРСБ
				Get
					Return _EFRSB_Number
				End Get
				Set(ByVal value As String)
					_EFRSB_Number = value
				End Set
			End Property

			''' <summary>
			''' Тип управляющего
			''' </summary>
			Public Property ManagerRegType() As Integer
				Get
					Return _ManagerRegType
				End Get
				Set(ByVal value As Integer)
					_ManagerRegType = value
				End Set
			End Property

			Public Property Phone() As String                            'Телефон управляющего.
				Get
					Return _Phone
				End Get
				Set(ByVal value As String)
					_Phone = value
				End Set
			End Property
		End Class

	End Class
End Namespace
