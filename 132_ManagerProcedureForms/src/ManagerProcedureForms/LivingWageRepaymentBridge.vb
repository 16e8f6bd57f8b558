' Backs the massive living-wage repayment screens. It builds preamble data for a procedure,
' manager and debtor, turns preamble-based HTML into a Word document saved to a chosen folder,
' records outgoing mail, creates outgoing account transactions, and opens the debtor and
' living-wage calculation dialogs. GetPreambleParams fills the shared _preambleParams field, which
' FileNameGen, ImageDictionary and CreateMailOut then read. So GetPreambleParams must run before
' GeneratePermissonFundDoc or CreateMailOut. The field is cleared by CreateMailOut, or at the end
' of document generation when no mail-out record will follow.
Imports System.IO
Imports log4net
Imports Interop.Datamart
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.SaveToPathDocument
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.LivingWage.Forms
Imports GARTARO.Data.CS.LivingWage.Model
Imports GARTARO.PacketRequest.Data.Interfaces
Imports GARTARO.PacketRequest.Factory

Namespace ManagerProcedureForms
Public Class LivingWageRepaymentBridge
	Implements IMassiveRepaymentBridge

	Private ReadOnly Log As ILog = LogManager.GetLogger(GetType(LivingWageRepaymentBridge))

	''' <summary>
	''' Used as both category and subcategory of every transaction created by CreateRepayment.
	''' </summary>
	Private Const labelPermissionFundDoc As String = "Выплата прожиточного минимума"

	''' <summary>
	''' Shared by both alerts in GetLivingWagesByRegionDic, so only the first alert of either kind
	''' is shown for the lifetime of this bridge instance.
	''' </summary>
	Private _calculationLivingWageWarningRegister As Boolean = False

	''' <summary>
	''' Set by GetPreambleParams and read later by the document and mail-out steps; Nothing until
	''' then.
	''' </summary>
	Private _preambleParams As PreambleParams = Nothing

	Private ReadOnly _printHtmlDocument As New PrintHtmlDocument

	''' <summary>
	''' Bounding box, in pixels, passed to the proportional scaling of the manager's signature
	''' image.
	''' </summary>
	Private Const LimitSizeManagerSignX_Pixel = 110
	Private Const LimitSizeManagerSignY_Pixel = 110

	''' <summary>
	''' Словарь изображений.
	''' </summary>
	Private ReadOnly Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
		Get
			' A new dictionary and new bitmaps are built on every read, so the caller owns the
			' images and must dispose them, as GenerateWordDocument does.
			Dim dict As New Dictionary(Of String, ImageWithSizeInfo)
			If _preambleParams IsNot Nothing AndAlso Not String.IsNullOrEmpty(_preambleParams.Manager.ManagerSign) Then
				' The signature is stored as Base64 text; malformed text makes
				' Convert.FromBase64String throw a FormatException.
				Dim bytes As Byte() = Convert.FromBase64String(_preambleParams.Manager.ManagerSign)
				Using ms As New MemoryStream(bytes)
					Dim Image As Drawing.Image
					Using original = Drawing.Image.FromStream(ms)
						' Copying into a new Bitmap detaches the image from the memory stream,
						' which GDI+ would otherwise need kept open for the image's whole
						' lifetime; here the stream is disposed when the Using block ends.
						Image = New Drawing.Bitmap(original)
					End Using
					' The size returned for the 110 by 110 limits is stored next to the unscaled
					' bitmap, so the writer gets both the image and its display size.
					Dim managerSignSize = CType(OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(Image, LimitSizeManagerSignX_Pixel, LimitSizeManagerSignY_Pixel, 0.0), Size)
					dict.Add("manager_sign.png", New ImageWithSizeInfo With {.Image = Image, .ProportionalSize = managerSignSize})
				End Using
			End If
			' Empty when no preamble is loaded or the manager has no signature; the writer then
			' gets no images.
			Return dict
		End Get
	End Property

	Public ReadOnly Property IsEnterprise As Boolean Implements IMassiveRepaymentBridge.IsEnterprise
		Get
			Return OBVEVO.Common.Common.g_IsProPlus
		End Get
	End Property

	Public ReadOnly Property Connection() As System.Data.IDbConnection Implements IMassiveRepaymentBridge.Connection
		Get
			Return DB.g_Connection
		End Get
	End Property

	''' <summary>
	''' Flow: build the file name, write the HTML and images into a temporary folder, pick a free
	''' .doc name in the target folder, convert, optionally reveal the file in Explorer, and always
	''' delete the temporary folder afterwards.
	''' </summary>
	Public Sub GeneratePermissonFundDoc(documentHtml As String, accountTransInfo As SaveToPathPermissionFund, Optional progress As Action(Of String) = Nothing) Implements IMassiveRepaymentBridge.GeneratePermissonFundDoc
		Dim fullFileNameHtml As String = String.Empty
		DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, DMStatisticSections.PermissionFundGeneration)
		Try
			progress?.Invoke("Начинаем генерацию документа ""Разрешение о снятии ДС""")
			' FileNameGen reads _preambleParams, so GetPreambleParams must have been called first
			' or this throws a NullReferenceException.
			Dim fileName = FileNameGen()
			fullFileNameHtml = GenerateWordDocument(documentHtml, accountTransInfo.IsAttachManagerSign, fileName)
			Dim docxPath = Path.Combine(accountTransInfo.PathToSave, Path.ChangeExtension(fileName, ".doc"))
			Dim occ As Integer = 1
			' Avoids overwriting: if name.doc exists, name(1).doc is tried, then name(2).doc, and
			' so on. A missing target folder simply yields False here.
			While File.Exists(docxPath)
				docxPath = Path.Combine(accountTransInfo.PathToSave, Path.ChangeExtension(fileName & "(" & occ.ToString & ")", ".doc"))
				occ += 1
			End While
			progress?.Invoke("Проверяем наличие директории..")
			' Creating a directory that already exists is a no-op, so this only matters for a new
			' target path.
			Directory.CreateDirectory(accountTransInfo.PathToSave)
			Dim dict As New Dictionary(Of String, String) From {{fullFileNameHtml, docxPath}}
			' The map has a single entry, from the temporary HTML file to the chosen .doc path;
			' conversion messages are forwarded to the caller's progress callback.
			ComBO.HtmlToWordAsMany(dict, False, Function() False, Sub(message) progress?.Invoke(message))
			If accountTransInfo.OpenAfterSave Then
				progress?.Invoke("Открываем папку после сохранения...")
				' The /select switch opens the folder with the new file highlighted; Values.Last
				' is the only target path in the map.
				System.Diagnostics.Process.Start("explorer.exe", $"/select, ""{dict.Values.Last}""")
			End If
		Catch ex As Exception
			progress?.Invoke("Произошла ошибка при генерации документа ""Разрешение о снятии ДС"". Откатываем изменения")
			' The bare Throw rethrows the original exception with its stack trace, after the
			' Finally block has run.
			Throw
		Finally
			progress?.Invoke("Удаляем временные файлы...")
			' The HTML path is empty only if GenerateWordDocument failed, in which case there is
			' no temporary folder known to delete.
			If Not String.IsNullOrEmpty(fullFileNameHtml) Then
				Dim dirTmp = Path.GetDirectoryName(fullFileNameHtml)
				If Directory.Exists(dirTmp) Then
					Try
						'удаляем временные файлы
						Directory.Delete(dirTmp, True)
					Catch ex As Exception
						' Cleanup errors are logged rather than thrown, so they cannot hide an
						' exception already in flight or fail a successful generation.
						Log.Error("Возникла ошибка при попытке удалить файлы из временной папки: ", ex)
					End Try
				End If
			End If
			progress?.Invoke("Завершили генерацию документа ""Разрешение о снятии ДС""")
			' The preamble is kept when an outgoing-mail record will be added, because
			' CreateMailOut still needs its mail number and procedure id.
			If Not accountTransInfo.IsAddMailOut Then
				_preambleParams = Nothing
			End If
		End Try
	End Sub

	''' <summary>
	''' Получение параметров преамбулы.
	''' </summary>
	Public Function GetPreambleParams(manProcId As Guid, managerId As Guid, debtorId As Guid) As PreambleParams Implements IMassiveRepaymentBridge.GetPreambleParams
		' Every lookup here goes through one DAO bound to the global connection.
		Dim dao As IPacketRequestDAO(Of OBVEVO.Domain.PacketRequest.DebtorInfo, ManagerInfo, ManagerProcedureInfo) =
				PacketRequestFactory.DataFactory.GetPacketRequestDAO(DB.g_Connection)

		Dim managerProcedure As ManagerProcedureInfo =
				dao.GetManagerProcedureById(manProcId)

		' An empty managerId means the manager is taken from the procedure itself rather than
		' looked up directly.
		Dim manager As ManagerInfo =
				If(managerId = Guid.Empty,
				   dao.GetManagerByManProcId(manProcId),
				   dao.GetManagerById(managerId))

		'Получаем информацию о должнике:
		Dim debtor As OBVEVO.Domain.PacketRequest.DebtorInfo = Nothing

		debtor = dao.GetDebtorById(debtorId)

		' The object is stored in the field as well as returned. NowDate is the short date in the
		' current culture, and MailOutNumber is the procedure's next outgoing number, used later
		' when the mail info has none.
		_preambleParams = New PreambleParams() With
		{
				.Debtor = debtor,
				.Manager = manager,
				.ManagerProcedure = managerProcedure,
				.NowDate = Date.Now.ToShortDateString(),
				.IsEmptyHeader = Global.Assembly.Views.HeaderDataProvider.IsSpecialHeaderDocument(manager.ManagerId),
				.MailOutNumber = BO.MailOutBO.GetNextMailNumber(manProcId, Nothing)
		}

		' FillTrimAddress changes each address model in place, rebuilding its full address text.
		FillTrimAddress(_preambleParams.Debtor.JuridicalAddress)
		FillTrimAddress(_preambleParams.Debtor.PostAddress)

		FillTrimAddress(_preambleParams.Manager.JuridicalAddress)
		FillTrimAddress(_preambleParams.Manager.HomeAddress)

		' An email set on the procedure takes precedence over the manager's own email.
		If Not String.IsNullOrWhiteSpace(_preambleParams.ManagerProcedure.ManagerEmail) Then
			_preambleParams.Manager.Email = _preambleParams.ManagerProcedure.ManagerEmail
		End If

		' Both SRO name objects are replaced by case forms derived from their nominative text
		' only.
		_preambleParams.Manager.Sro.FullNames = SetManagerSro(_preambleParams.Manager.Sro.FullNames.Nominative)
		_preambleParams.Manager.Sro.ShortNames = SetManagerSro(_preambleParams.Manager.Sro.ShortNames.Nominative)

		Return _preambleParams
	End Function

	''' <summary>
	''' Создание расхода ДС
	''' </summary>
	Public Function CreateRepayment(livingWageInfo As DebtorLivingWageInfo) As String Implements IMassiveRepaymentBridge.CreateRepayment
		DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, DMStatisticSections.CreateRepaymentInMassiveRepayments)
		Dim err As String
		Dim accountDs As New AccountDS
		Dim row = BO.AccountTransactionBO.NewAccountTransactionRow(accountDs)
		row.transaction_type = 2
		' Выплаты производятся на получателя средств
		Select Case livingWageInfo.ReceivingPaymentsInfo.TransferKind
			' The cast to PaymentReceiver throws an InvalidCastException if the receiving info for
			' a third person is of another type.
			Case ReceivingPayments.TransferKindEnum.ThirdPerson
				Dim cr = DirectCast(livingWageInfo.ReceivingPaymentsInfo, ReceivingPayments.PaymentReceiver)
				row.payer = cr.Name
				' GoTo moves into the label inside the PermissonFund branch, so all three transfer
				' kinds share the bookkeeping below; the PermissonFund kind leaves payer unset.
				GoTo case_credit
			Case ReceivingPayments.TransferKindEnum.CashForDebtor
				row.payer = livingWageInfo.DebtorName
				GoTo case_credit
			Case ReceivingPayments.TransferKindEnum.PermissonFund
				' The ids are stored as strings; text that is not a valid Guid throws an
				' ArgumentException before anything is saved.
				case_credit:
				' Подтверждение расхода ДС 
				row.outcome_is_confirmed = livingWageInfo.IsConfirmed
				'Категория расхода ДС = Выплата прожиточного минимума 
				row.category = labelPermissionFundDoc
				row.subcategory = labelPermissionFundDoc
				' Не провоцирует автоматическое создание договора
				row.is_outcome_on_procedure = False
				Dim manProcId As Guid
				If Not Guid.TryParse(livingWageInfo.ManProcId, manProcId) Then
					Throw New ArgumentException("Не валидный идентификатор процедуры!")
				End If
				Dim debtor_id As Guid
				If Not Guid.TryParse(livingWageInfo.DebtorId, debtor_id) Then
					Throw New ArgumentException("Не валидный идентификатор должника!")
				End If
				' Счет для которого будет создаваться расход 
				If livingWageInfo.ReceivingPaymentsInfo.AccountGroup = 1 Then
					' Получение основного счета должника по ид должника  
					Dim dr = BO.DeptorAccountBO.GetByDeptorIdAndAccountType(debtor_id, 1).
								DeptorAccount.FirstOrDefault()
					' Присваиваем ид счета должника лицевому счету
					If dr IsNot Nothing Then
						' For account group 1 the transaction is also linked to the debtor's main
						' account, fetched as account type 1.
						row.deptor_account_id = dr.deptor_account_id
					Else
						' Returned as a message for the user rather than thrown; no row is added
						' or saved in this case.
						Return "Для создания расхода выбранного должника необходимо завести основной счет"
					End If
				End If
				' Получение лицевого счета управляющего
				Dim account As AccountDS.AccountRow = BO.AccountBO.GetByGroupAndManprocId(manProcId, livingWageInfo.ReceivingPaymentsInfo.AccountGroup, Nothing).Account.FirstOrDefault()
				' When the procedure has no account in the requested group, account_id stays unset
				' and the row is still saved.
				If account IsNot Nothing Then
					' Присваиваем ид счета лицевому счету
					row.account_id = account.account_id
				End If
				' Дата создания документа
				DBCommon.SetDbValue(row, "transaction_date", livingWageInfo.DocDate,
								  DBCommon.DBTypeEnum.DateTime)
				' Дата перечисление средств
				DBCommon.SetDbValue(row, "payment_date", livingWageInfo.PaymentDate,
								  DBCommon.DBTypeEnum.DateTime)

				' The amount is negated by prefixing a minus sign to the text, so a payment sum of
				' 1500 is stored as the currency value -1500.
				DBCommon.SetDbValue(row, "amount", $"-{livingWageInfo.PaymentSum}",
								  DBCommon.DBTypeEnum.Currency)
				accountDs.AccountTransaction.AddAccountTransactionRow(row)

				' Persists the single new row; an empty error string then tells the caller the
				' repayment succeeded.
				BO.AccountTransactionBO.Update(accountDs)
				err = String.Empty
			' Any transfer kind not listed above is rejected before any row is built further.
			Case Else
				Throw New ArgumentException("Необработанное значение")
		End Select
		Return err
	End Function

	''' <summary>
	''' Метод открытия окна "Получатель выплаты"
	''' </summary>
	Public Function OpenDebtorProps(manProcId As Guid, debtorId As Guid, Optional mode As String = Nothing, Optional owner As System.Windows.Forms.IWin32Window = Nothing) As DeptorDS.DeptorRow Implements IMassiveRepaymentBridge.OpenDebtorProps
		' The statistic is sent only when the dialog opens on the receiving-payments mode.
		If mode = "DebtorReceivingPayments" Then
			DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, DMStatisticSections.OpenReceivingPaymentsTab)
		End If
		' An empty or Nothing mode uses the constructor without a mode argument.
		Using frm = If(String.IsNullOrEmpty(mode), New DebtorForm(manProcId), New DebtorForm(manProcId, mode))
		Dim dialogResult = frm.ShowDialog(owner)
		Select Case dialogResult
			Case Windows.Forms.DialogResult.OK
				' Only an OK result returns the edited row; the Using block still disposes the
				' form on this early return. Any other result gives Nothing.
				Return frm.DebtorRow
		End Select
		End Using
		Return Nothing
	End Function

	Public Function GetLivingWageBridge(manProcId As Guid, debtorId As Guid) As ILivingWageBridge Implements IMassiveRepaymentBridge.GetLivingWageBridge
		Return New LivingWageBridge(manProcId, debtorId)
	End Function

	Public Function GetLivingWagesByRegionDic() As IDictionary(Of String, gartaro.datamart.Client.SubLevelBase) Implements IMassiveRepaymentBridge.GetLivingWagesByRegionDic
		' The workspace counts as registered while either the support date or the trial date has
		' not yet passed.
		Dim isRegisterd = (WorkspaceState.MaxSupportDate >= Date.Now) Or (WorkspaceState.MaxTrialDate >= Date.Now)
		If Not isRegisterd Then
			If Not _calculationLivingWageWarningRegister Then
				_calculationLivingWageWarningRegister = True
				Alert.Info(AMABaseController.Instance.View, $"Для автоматического расчета сумм выплат,{Environment.NewLine}приобретите услугу тех. поддержки.")
			End If
		End If
		Dim livingWageInfo = New OBVEVO.DataExchange.LivingWage.LivingWageInfo(WorkspaceState.CurrentManagerId, LicenseManager2.CurrentLicense.license_id,
																										  LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, isRegisterd)
		' Nothing means no regional data was obtained; the second alert appears only when the last
		' call was not authorised and no alert has been shown yet.
		Dim result = livingWageInfo.GetLivingWageByRegions()
		If result Is Nothing Then
			If Not livingWageInfo.LastIsAuth Then
				If Not _calculationLivingWageWarningRegister Then
					_calculationLivingWageWarningRegister = True
					Alert.Info(AMABaseController.Instance.View, $"Суммы прожиточных минимумов не отображаются на данной форме.{Environment.NewLine}Для того, что бы отобразились корректные суммы, введите логин и пароль от Витрины данных LORDATEC на вкладке Учетные данные в форме свойств управляющего.")
				End If
			End If
		End If
		' May be Nothing, so callers must handle a missing dictionary.
		Return result
	End Function

	Public Function UpdateLivingWages(livingWageInfo As DebtorLivingWageInfo) As DebtorLivingWageInfo Implements IMassiveRepaymentBridge.UpdateLivingWages
		Dim manProcId As Guid
		Dim debtor_id As Guid

		' Same id validation as CreateRepayment: a malformed procedure or debtor id throws an
		' ArgumentException before the dialog opens.
		If Not Guid.TryParse(livingWageInfo.ManProcId, manProcId) Then
			Throw New ArgumentException("Не валидный идентификатор процедуры!")
		End If
		If Not Guid.TryParse(livingWageInfo.DebtorId, debtor_id) Then
			Throw New ArgumentException("Не валидный идентификатор должника!")
		End If
		Dim deptor = BO.DeptorBO.GetById(debtor_id)
		Using dlg = New FormCalculationLivingWageMinimum(manProcId, deptor, GetLivingWageBridge(manProcId, debtor_id))
		dlg.ShowDialog()

		' On cancel the incoming object is returned unchanged.
		If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
			livingWageInfo.PaymentSum = dlg.sumLivingWage
			' Statuses other than Employable and Pensioner leave DebtorLivingWageSum as it was.
			Select Case livingWageInfo.EmployeeStatus
				Case EmployeeStatus.Employable
					livingWageInfo.DebtorLivingWageSum = dlg.sumForEmploable
				Case EmployeeStatus.Pensioner
					livingWageInfo.DebtorLivingWageSum = dlg.sumForPensioner
			End Select

			livingWageInfo.DependentLivingWageSum = dlg.sumForKids

			Dim debtorRow = deptor.Deptor.FirstOrDefault()
			If debtorRow IsNot Nothing Then
				' The debtor's flag decides between region2, the actual region, and region1.
				livingWageInfo.Region = If(debtorRow.use_fact_region_for_living_wage, debtorRow.region2, debtorRow.region1)
			End If
		End If
		End Using
		Return livingWageInfo
	End Function

	Public Function CheckIsRecursiveOwner(owner As Windows.Forms.Form) As Boolean Implements IMassiveRepaymentBridge.CheckIsRecursiveOwner
		' Returns True when the owner already is a DebtorForm.
		Return TypeOf owner Is DebtorForm
	End Function

	Public Sub CreateMailOut(mailOutInfo As OBVEVO.Domain.Mails.MailOutInfo) Implements IMassiveRepaymentBridge.CreateMailOut
		' Если в кастомном контролле не нашли номер исходящего, присвоим номер из основной формы 'Выделения и точечные отчеты'
		If String.IsNullOrEmpty(mailOutInfo.MailNumber) Then
			' Reads _preambleParams, so GetPreambleParams must have run; without it this throws a
			' NullReferenceException.
			mailOutInfo.MailNumber = _preambleParams.MailOutNumber
		End If

		Dim creator As New MailOutCreator(Nothing, _preambleParams.ManagerProcedure.ManProcId)
		creator.AddMailOutRecord(mailOutInfo, Nothing, True)

		' After the record is added the preamble is dropped, so the next document needs a fresh
		' GetPreambleParams call.
		_preambleParams = Nothing		'просто очищаем
	End Sub

	''' <summary>
	''' Подготавливаем документ
	''' </summary>
	''' <param name="documentHtml">текст приложения</param>
	Private Function GenerateWordDocument(documentHtml As String, attachManagerSign As Boolean, fileName As String) As String
		' The temporary folder is named after the output base name inside the system temp path;
		' its full path is later derived from the returned HTML file and deleted.
		Dim tmpFolder As String = Path.Combine(Path.GetTempPath, fileName)
		fileName = Path.ChangeExtension(fileName, ".html")
		' Signature images are built only when requested; otherwise the writer gets Nothing.
		Dim images As Dictionary(Of String, ImageWithSizeInfo) = If(attachManagerSign, ImageDictionary, Nothing)
		Try
			Return _printHtmlDocument.WriteDocument(documentHtml, tmpFolder, fileName, images)
		Finally
			' The bitmaps built by ImageDictionary are disposed here whether or not writing
			' succeeded.
			If images IsNot Nothing Then
				For Each info In images.Values
					info.Image?.Dispose()
				Next
			End If
		End Try
	End Function

	''' <summary>
	''' Метод формирования имени выходного файла
	''' </summary>
	''' <returns></returns>
	Private Function FileNameGen() As String
		' The procedure type's nominative name is split on single spaces and the first letter of
		' each word is kept, uppercased; two words give two letters, for example "КП". Consecutive
		' spaces yield an empty word, on which Substring throws.
		Dim words As String() = _preambleParams.ManagerProcedure.ProcedureTypeDeclension.Nominative.Split(New Char() {" "c})
		Dim temp = words.Select(Function(word) word.Substring(0, 1).ToUpper())
		Dim result As String = String.Join(String.Empty, temp)
		' Dots are removed from the debtor's short name and spaces become underscores, so "X Y.
		' Z." becomes "X_Y_Z". The result is then the prefix, name, initials and today's date as
		' yyyyMMdd, with no extension.
		Return "Разрешение_о_снятии_ДС_" & _preambleParams.Debtor.ShortNames.Nominative.Replace(".", "").Replace(" ", "_") &
				"_" & result & "_" & Date.Now.ToString("yyyyMMdd")
	End Function

	''' <summary>
	''' Получаем объект "Полное наименование СРО" в разных падежах
	''' </summary>
	''' <param name="sroName"></param>
	''' <returns></returns>
	Private Function SetManagerSro(sroName As String) As Declension(Of String)
		' Each case form is derived from the same nominative SRO name; the prepositional form uses
		' the variant without a preposition.
		Dim result = New Declension(Of String) With
			{
					.Nominative = BO.ManagerBO.GetSroNameToPadezh(sroName, Padezh.Nominative),
					.Genitive = BO.ManagerBO.GetSroNameToPadezh(sroName, Padezh.Genitive),
					.Dative = BO.ManagerBO.GetSroNameToPadezh(sroName, Padezh.Dative),
					.Accusative = BO.ManagerBO.GetSroNameToPadezh(sroName, Padezh.Accusative),
					.Ablative = BO.ManagerBO.GetSroNameToPadezh(sroName, Padezh.Ablative),
					.Prepositional = BO.ManagerBO.GetSroNameToPadezh(sroName, Padezh.PrepositionalNoPreposition)
			}
		Return result
	End Function

	Private Function FillTrimAddress(address As AddressModel) As AddressModel
		' The full address is rebuilt from index, region, city and street text; the house, when
		' present, is appended after a comma. The model is changed in place and also returned.
		address.полныйАдрес = StringUtils.GetFullAddress(address.индекс, address.субъект.text, address.город.text, address.улица.text)
		If Not String.IsNullOrEmpty(address.дом) Then
			address.полныйАдрес &= ", " & address.дом
		End If
		Return address
	End Function

End Class
End Namespace
