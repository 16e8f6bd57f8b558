' Acts as the bridge that the mass living-wage repayment feature calls for data access, dialogs,
' document generation, accounting entries and outgoing mail registration. GetPreambleParams loads
' the debtor, manager and procedure and caches them in preambleParams. GeneratePermissonFundDoc
' and CreateMailOut read that cache, so it must be called first. The intended order is
' GetPreambleParams, then GeneratePermissonFundDoc, then CreateMailOut when a mail-out is added.
' The cache is cleared after generation when no mail-out follows, or after the mail-out is saved.
' CreateRepayment, UpdateLivingWages and the dialog methods work independently of the cache.
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.LivingWage.Forms
Imports GARTARO.Data.CS.LivingWage.Model
Imports GARTARO.Domain
Imports GARTARO.PacketRequest.Data.Interfaces
Imports GARTARO.PacketRequest.Factory
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Debtor.ReceivingPayments
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Mails
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Domain.SaveToPathDocument
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports log4net
Imports gartaro.datamart.Client

Namespace CreditorClaims
Public Class LivingWageDocumentService
	Implements IMassiveRepaymentBridge

	''' <summary>
	''' Used only to record failures when deleting the temporary HTML folder.
	''' </summary>
	Private ReadOnly log As ILog = LogManager.GetLogger(GetType(LivingWageDocumentService))
	''' <summary>
	''' Stamped as both category and subcategory on every transaction CreateRepayment builds.
	''' </summary>
	Private Const RepaymentCategory As String = "Выплата прожиточного минимума"
	''' <summary>
	''' Shared latch for both alerts in GetLivingWagesByRegionDic, so an instance shows at most one
	''' of them.
	''' </summary>
	Private livingWageAlertShown As Boolean = False
	''' <summary>
	''' Set by GetPreambleParams and read by GetDocumentFileName, ImageDictionary and CreateMailOut;
	''' reset to Nothing after generation without a mail-out, or after CreateMailOut.
	''' </summary>
	Private preambleParams As PreambleParams = Nothing
	Private printHtmlDocument As PrintHtmlDocument
    ''' <summary>
    ''' Bounding box passed to ProportionalScaleImage when sizing the manager signature.
    ''' </summary>
    Private Const SignMaxWidth As Integer = 110
    Private Const SignMaxHeight As Integer = 110
    Public Sub New()
        printHtmlDocument = New PrintHtmlDocument()
    End Sub

#Region "Interface Implementation"

    Public ReadOnly Property IsEnterprise As Boolean Implements IMassiveRepaymentBridge.IsEnterprise
		Get
			Return g_IsEnterprise
		End Get
	End Property

	Public ReadOnly Property Connection As IDbConnection Implements IMassiveRepaymentBridge.Connection
		Get
			Return DB.g_Connection
		End Get
	End Property

	''' <summary>
	''' Flow: name from the cached preamble, HTML written to a temp folder, a free .doc path chosen,
	''' Word conversion, then optionally revealing the file. Throws if GetPreambleParams was not
	''' called first, because GetDocumentFileName dereferences preambleParams.
	''' </summary>
	Public Sub GeneratePermissonFundDoc(html As String, saveSettings As SaveToPathPermissionFund, Optional progress As Action(Of String) = Nothing) Implements IMassiveRepaymentBridge.GeneratePermissonFundDoc
		' Left empty until the HTML is written, so Finally only deletes a temp folder that was
		' actually produced.
		Dim htmlPath As String = String.Empty
		' Sent before Try, so the statistic is recorded even when generation fails.
		Interop.Datamart.DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, Interop.Datamart.DMStatisticSections.PermissionFundGeneration)
		Try
			progress?.Invoke("Начинаем генерацию документа ""Разрешение о снятии ДС""")
			Dim fileName As String = GetDocumentFileName()
            htmlPath = WriteHtmlDocument(html, saveSettings.IsAttachManagerSign, fileName)
            Dim docPath As String = IO.Path.Combine(saveSettings.PathToSave, IO.Path.ChangeExtension(fileName, ".doc"))
			' Existing files are never overwritten: if "X.doc" exists it tries "X(1).doc",
			' "X(2).doc" and so on until a name is free.
			Dim index As Integer = 1
			Do While (IO.File.Exists(docPath))
				docPath = IO.Path.Combine(saveSettings.PathToSave, IO.Path.ChangeExtension(fileName & "(" & index.ToString & ")", ".doc"))
				index += 1
			Loop
			progress?.Invoke("Проверяем наличие директории..")
			IO.Directory.CreateDirectory(saveSettings.PathToSave)
			Dim documents As New Dictionary(Of String, String) From {{htmlPath, docPath}}
			' The cancel callback always returns False, so conversion cannot be cancelled;
			' converter progress text is forwarded to the caller.
			ComBO.HtmlToWordAsMany(documents, False, New ComBO.CancelConvertProcessHandler(Function() False), New ComBO.ConvertProgressHandler(Sub(text) progress?.Invoke(text)))
			If saveSettings.OpenAfterSave Then
				progress?.Invoke("Открываем папку после сохранения...")
				' The dictionary has one entry, so Last is docPath; "/select" opens Explorer with
				' that file highlighted.
				Process.Start("explorer.exe", "/select, """ & documents.Values.Last() & """")
			End If
		Catch ex As Exception
			progress?.Invoke("Произошла ошибка при генерации документа ""Разрешение о снятии ДС"". Откатываем изменения")
			' Rethrow keeps the original stack trace; the Finally cleanup still runs.
			Throw
		Finally
			progress?.Invoke("Удаляем временные файлы...")
			If Not String.IsNullOrEmpty(htmlPath) Then
				' Removes the entire folder holding the written HTML, including anything else
				' written there.
				Dim tempDirectory As String = IO.Path.GetDirectoryName(htmlPath)
				If System.IO.Directory.Exists(tempDirectory) Then
					Try
						System.IO.Directory.Delete(tempDirectory, True)
					Catch deleteEx As Exception
						' Deletion errors are only logged so they never replace the original
						' exception or turn a success into a failure.
						log.Error("Возникла ошибка при попытке удалить файлы из временной папки: ", deleteEx)
					End Try
				End If
			End If
			progress?.Invoke("Завершили генерацию документа ""Разрешение о снятии ДС""")
			' The preamble is kept when a mail-out will follow, because CreateMailOut reads its
			' reserved number and procedure id.
			If Not saveSettings.IsAddMailOut Then
				preambleParams = Nothing
			End If
		End Try
	End Sub

	''' <summary>
	''' Loads the three records through the DAO, completes addresses, email and SRO name forms, then
	''' caches and returns the result.
	''' </summary>
	Public Function GetPreambleParams(manProcId As Guid, signedManagerId As Guid, debtorId As Guid) As PreambleParams Implements IMassiveRepaymentBridge.GetPreambleParams
		Dim dao As IPacketRequestDAO(Of OBVEVO.Domain.PacketRequest.DebtorInfo, OBVEVO.Domain.PacketRequest.ManagerInfo, OBVEVO.Domain.PacketRequest.ManagerProcedureInfo) = PacketRequestFactory.DataFactory.GetPacketRequestDAO(DB.g_Connection)
		Dim managerProcedure As OBVEVO.Domain.PacketRequest.ManagerProcedureInfo = dao.GetManagerProcedureById(manProcId)
		' Guid.Empty means no signing manager was chosen, so the procedure's own manager is used.
		Dim manager As OBVEVO.Domain.PacketRequest.ManagerInfo = If(signedManagerId = Guid.Empty, dao.GetManagerByManProcId(manProcId), dao.GetManagerById(signedManagerId))
		Dim debtor As OBVEVO.Domain.PacketRequest.DebtorInfo = dao.GetDebtorById(debtorId)
		' The next outgoing mail number is reserved here; CreateMailOut falls back to it when the
		' mail has no number.
		preambleParams = New PreambleParams With {.Debtor = debtor, .Manager = manager, .ManagerProcedure = managerProcedure, .NowDate = Date.Now.ToShortDateString(), .IsEmptyHeader = Addresses.HeaderDataHelper.IsSpecialDocument(manager.ManagerId), .MailOutNumber = MailOutBO.GetNextMailNumber(manProcId, Nothing)}
		' FillFullAddress mutates each address in place; its return value is not needed.
		FillFullAddress(preambleParams.Debtor.JuridicalAddress)
		FillFullAddress(preambleParams.Debtor.PostAddress)
		FillFullAddress(preambleParams.Manager.JuridicalAddress)
		FillFullAddress(preambleParams.Manager.HomeAddress)
		' A non-blank procedure-level email overrides the manager's own.
		If Not String.IsNullOrWhiteSpace(preambleParams.ManagerProcedure.ManagerEmail) Then
			preambleParams.Manager.Email = preambleParams.ManagerProcedure.ManagerEmail
		End If
		' Only the nominative SRO names from the DAO are kept; every case form is regenerated from
		' them.
		preambleParams.Manager.Sro.FullNames = GetSroNameDeclension(preambleParams.Manager.Sro.FullNames.Nominative)
		preambleParams.Manager.Sro.ShortNames = GetSroNameDeclension(preambleParams.Manager.Sro.ShortNames.Nominative)
		Return preambleParams
	End Function

    ''' <summary>
    ''' Returns an empty string on success, or a user message when the debtor has no main account;
    ''' invalid ids or transfer kinds throw ArgumentException before anything is saved.
    ''' </summary>
    Public Function CreateRepayment(info As DebtorLivingWageInfo) As String Implements IMassiveRepaymentBridge.CreateRepayment
        Interop.Datamart.DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, Interop.Datamart.DMStatisticSections.CreateRepaymentInMassiveRepayments)
        Dim accountDs As AccountDS = New AccountDS
        Dim transaction As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(accountDs)
        transaction.transaction_type = AccountingTypeEnum.Outcome
        ' Third person uses the receiver name and requires ReceivingPaymentsInfo to be a
        ' PaymentReceiver, or the cast fails. Cash uses the debtor name. Permission fund leaves
        ' payer unset.
        Select Case info.ReceivingPaymentsInfo.TransferKind
            Case TransferKindEnum.ThirdPerson
                transaction.payer = CType(info.ReceivingPaymentsInfo, PaymentReceiver).Name
            Case TransferKindEnum.CashForDebtor
                transaction.payer = info.DebtorName
            Case TransferKindEnum.PermissonFund
            Case Else
                Throw New ArgumentException("Необработанное значение")
        End Select
        transaction.outcome_is_confirmed = info.IsConfirmed
        transaction.category = RepaymentCategory
        transaction.subcategory = RepaymentCategory
        transaction.is_outcome_on_procedure = False
        Dim manProcId As Guid
        If Not Guid.TryParse(info.ManProcId, manProcId) Then
            Throw New ArgumentException("Не валидный идентификатор процедуры!")
        End If
        Dim debtorId As Guid
        If Not Guid.TryParse(info.DebtorId, debtorId) Then
            Throw New ArgumentException("Не валидный идентификатор должника!")
        End If
        ' Only the debtor-funds group links a debtor account; the first row is used, and a missing
        ' account aborts with a message before any save.
        If info.ReceivingPaymentsInfo.AccountGroup = CInt(AccountingGroupsEnum.DebtorsFounds) Then
            Dim debtorAccount = Enumerable.FirstOrDefault(Of DeptorAccountDS.DeptorAccountRow)(DeptorAccountBO.GetByDeptorIdAndAccountType(debtorId, AccountingGroupsEnum.DebtorsFounds).DeptorAccount)
            If debtorAccount IsNot Nothing Then
                transaction.deptor_account_id = debtorAccount.deptor_account_id
            Else
                Return "Для создания расхода выбранного должника необходимо завести основной счет"
            End If
        End If
        ' If the procedure has no account in that group, account_id stays unset and the
        ' transaction is still saved.
        Dim account = Enumerable.FirstOrDefault(Of AccountDS.AccountRow)(AccountBO.GetByGroupAndManprocId(manProcId, CType(info.ReceivingPaymentsInfo.AccountGroup, AccountingGroupsEnum), Nothing).Account)
        If account IsNot Nothing Then
            transaction.account_id = account.account_id
        End If
        DBCommon.SetDbValue(transaction, "transaction_date", info.DocDate, DBCommon.DBTypeEnum.DateTime)
        DBCommon.SetDbValue(transaction, "payment_date", info.PaymentDate, DBCommon.DBTypeEnum.DateTime)
        ' Outcome amounts are stored negative by prefixing a minus, e.g. PaymentSum 1500 becomes
        ' "-1500" before conversion to Decimal.
        DBCommon.SetDbValue(transaction, "amount", String.Format("-{0}", info.PaymentSum), DBCommon.DBTypeEnum.Decimal)
        accountDs.AccountTransaction.AddAccountTransactionRow(transaction)
        ' The single new row is persisted in one Update call.
        AccountTransactionBO.Update(accountDs)
        Return String.Empty
    End Function

	''' <summary>
	''' Returns the edited debtor row only when the dialog closes with OK, otherwise Nothing. A
	''' non-empty groupTitle is passed to the form's second constructor.
	''' </summary>
	Public Function OpenDebtorProps(manProcId As Guid, signedManagerId As Guid, Optional groupTitle As String = Nothing, Optional owner As IWin32Window = Nothing) As DeptorDS.DeptorRow Implements IMassiveRepaymentBridge.OpenDebtorProps
		' This statistic is sent only when the receiving-payments group is requested.
		If groupTitle = "DebtorReceivingPayments" Then
			Interop.Datamart.DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, Interop.Datamart.DMStatisticSections.OpenReceivingPaymentsTab)
		End If
		Using form As DebtorForm = If(String.IsNullOrEmpty(groupTitle), New DebtorForm(manProcId), New DebtorForm(manProcId, groupTitle))
		Dim result = form.ShowDialog(owner)
		Dim debtorRow As DeptorDS.DeptorRow
		If result = DialogResult.OK Then
			debtorRow = form.DebtorRow
		Else
			debtorRow = Nothing
		End If
		Return debtorRow
		End Using
	End Function

	Public Function GetLivingWageBridge(manProcId As Guid, debtorId As Guid) As ILivingWageBridge Implements IMassiveRepaymentBridge.GetLivingWageBridge
		' A new bridge is created per call, bound to the given procedure and debtor.
		Return New LivingWageBridge(manProcId, debtorId)
	End Function

#End Region

	''' <summary>
	''' Returns living wage amounts keyed by region, or Nothing when the lookup yields none. Alerts
	''' are shown only once per instance.
	''' </summary>
	Public Function GetLivingWagesByRegionDic() As IDictionary(Of String, SubLevelBase) Implements IMassiveRepaymentBridge.GetLivingWagesByRegionDic

		Dim licenseEndDate = WorkspaceState.MaxTrialDate
		' Counts as licensed if either the support date or the trial date is today or later; Or
		' evaluates both sides.
		Dim isAuthLicense = WorkspaceState.MaxSupportDate >= Date.Now Or licenseEndDate >= Date.Now
		' Because both alerts share the latch, showing the license alert suppresses the later
		' credentials alert.
		If (Not isAuthLicense AndAlso Not livingWageAlertShown) Then
			livingWageAlertShown = True
			Alert.Info(AMABaseController.Instance.View, $"Для автоматического расчета сумм выплат,{Environment.NewLine}приобретите услугу тех. поддержки.")
		End If
		Dim livingWageInfo As OBVEVO.CaseBook.LivingWage.LivingWageInfo = New OBVEVO.CaseBook.LivingWage.LivingWageInfo(WorkspaceState.CurrentManagerId, LicenseManager2.CurrentLicense.license_id, LicenseManager2.DefaultContractNumber, WorkspaceState.ProductEdition, isAuthLicense)
		Dim dicByRegion As IDictionary(Of String, SubLevelBase) = livingWageInfo.GetLivingWageByRegions()
		' A Nothing result together with a failed last authorization leads to the credentials
		' alert.
		If dicByRegion Is Nothing AndAlso Not livingWageInfo.LastIsAuth AndAlso Not livingWageAlertShown Then
			livingWageAlertShown = True
			Alert.Info(AMABaseController.Instance.View, $"Суммы прожиточных минимумов не отображаются на данной форме.{Environment.NewLine}Для того, что бы отобразились корректные суммы, введите логин и пароль от Витрины данных LORDATEC на вкладке Учетные данные в форме свойств управляющего.")
		End If
		Return dicByRegion
	End Function


	''' <summary>
	''' Shows the calculation dialog and, on OK, copies its sums and the region into the same info
	''' object. On any other result info is returned unchanged.
	''' </summary>
	Public Function UpdateLivingWages(info As DebtorLivingWageInfo) As DebtorLivingWageInfo Implements IMassiveRepaymentBridge.UpdateLivingWages
		Dim manProcId As Guid
		If Not Guid.TryParse(info.ManProcId, manProcId) Then
			Throw New ArgumentException("Не валидный идентификатор процедуры!")
		End If
		Dim debtorId As Guid
		If Not Guid.TryParse(info.DebtorId, debtorId) Then
			Throw New ArgumentException("Не валидный идентификатор должника!")
		End If

		Dim debtorDs As DeptorDS = DeptorBO.GetById(debtorId)
		Using form As FormCalculationLivingWageMinimum = New FormCalculationLivingWageMinimum(manProcId, debtorDs, GetLivingWageBridge(manProcId, debtorId))
		form.ShowDialog()
		If form.DialogResult = DialogResult.OK Then
			info.PaymentSum = CDec(form.sumLivingWage)
			' Only Employable and Pensioner set the debtor sum; other statuses keep the existing
			' value.
			Select Case info.EmployeeStatus
				Case EmployeeStatus.Employable
                    info.DebtorLivingWageSum = CDec(form.sumForEmploable)
                Case EmployeeStatus.Pensioner
                    info.DebtorLivingWageSum = CDec(form.sumForPensioner)
            End Select
            info.DependentLivingWageSum = CDec(form.sumForKids)
            Dim debtorRow As DeptorDS.DeptorRow = debtorDs.Deptor.FirstOrDefault()
            If debtorRow IsNot Nothing Then
                ' The use_fact_region_for_living_wage flag selects region2 over region1.
                info.Region = If(debtorRow.use_fact_region_for_living_wage, debtorRow.region2, debtorRow.region1)
            End If
        End If
        Return info
        End Using
    End Function

	Public Function CheckIsRecursiveOwner(owner As Form) As Boolean Implements IMassiveRepaymentBridge.CheckIsRecursiveOwner
        ' Lets the caller detect that the owner is already a debtor form.
        Return TypeOf owner Is DebtorForm
	End Function

	''' <summary>
	''' Needs preambleParams from GetPreambleParams, kept through generation when IsAddMailOut is
	''' set. It fills a blank number with the reserved one and clears the cache after saving.
	''' </summary>
	Public Sub CreateMailOut(mailOut As MailOutInfo) Implements IMassiveRepaymentBridge.CreateMailOut
		If String.IsNullOrEmpty(mailOut.MailNumber) Then
			mailOut.MailNumber = preambleParams.MailOutNumber
		End If
        Dim manager As New MailOutManager(Nothing, preambleParams.ManagerProcedure.ManProcId)
		manager.SaveMailOutInfo(mailOut, Nothing, True)
		preambleParams = Nothing
	End Sub

#Region "Private"

	''' <summary>
	''' Writes the HTML under a temp subfolder named after the extensionless file name. Signature
	''' images are disposed afterwards, whether or not writing succeeds.
	''' </summary>
	Private Function WriteHtmlDocument(html As String, attachSign As Boolean, fileName As String) As String
		Dim tempPath = IO.Path.Combine(IO.Path.GetTempPath(), fileName)
		' The extensionless name is already used for the folder; only the file itself gets
		' ".html".
		fileName = IO.Path.ChangeExtension(fileName, ".html")
		Dim images As Dictionary(Of String, ImageWithSizeInfo) = If(attachSign, ImageDictionary, Nothing)
		Try
			Return printHtmlDocument.WriteDocument(html, tempPath, fileName, images)
		Finally
			If images IsNot Nothing Then
				For Each info In images.Values
					' Disposal happens after WriteDocument returns, so the writer must finish with
					' the images before then.
					info.Image?.Dispose()
				Next
			End If
		End Try
	End Function

	''' <summary>
	''' Builds a new dictionary on every access and the caller owns the images. It is empty when
	''' there is no cached preamble or no signature.
	''' </summary>
	Private ReadOnly Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
		Get
			Dim images As New Dictionary(Of String, ImageWithSizeInfo)
			If preambleParams IsNot Nothing AndAlso Not String.IsNullOrEmpty(preambleParams.Manager.ManagerSign) Then
				' The signature is stored as a Base64-encoded image.
				Dim signBytes = Convert.FromBase64String(preambleParams.Manager.ManagerSign)
				Using stream = New IO.MemoryStream(signBytes)
					Dim signImage As Drawing.Image
					Using original = Drawing.Image.FromStream(stream)
						' Copied into a new Bitmap because an image from FromStream needs its
						' stream kept open, and this stream is disposed right after.
						signImage = New Drawing.Bitmap(original)
					End Using
					Dim proportionalSize = GeneratorUtil.ProportionalScaleImage(signImage, SignMaxWidth, SignMaxHeight)
					' The key is the name under which the image is passed to WriteDocument.
					images.Add("manager_sign.png", New ImageWithSizeInfo With {.Image = signImage, .ProportionalSize = proportionalSize})
				End Using
			End If
			Return images
		End Get
	End Property

	''' <summary>
	''' Builds prefix, debtor short name with dots removed and spaces turned to underscores, the
	''' uppercase initials of the procedure-type words, and today's date. For example, type words "a
	''' b c" give "ABC".
	''' </summary>
	Private Function GetDocumentFileName() As String
		Dim words() As String = preambleParams.ManagerProcedure.ProcedureTypeDeclension.Nominative.Split(New Char() {" "c})
		Dim abbreviation As String = String.Join(String.Empty, words.Select(Function(word) word.Substring(0, 1).ToUpper()))
		Return "Разрешение_о_снятии_ДС_" & preambleParams.Debtor.ShortNames.Nominative.Replace(".", "").Replace(" ", "_") & "_" & abbreviation & "_" & Date.Now.ToString("yyyyMMdd")
	End Function

	Private Function GetSroNameDeclension(sroName As String) As Declension(Of String)
		' Each case is a separate call, and the prepositional form is requested without its
		' preposition.
		Return New Declension(Of String) With {.Nominative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Nominative), .Genitive = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Genitive), .Dative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Dative), .Accusative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Accusative), .Ablative = ManagerBO.GetSroNameToPadezh(sroName, Padezh.Ablative), .Prepositional = ManagerBO.GetSroNameToPadezh(sroName, Padezh.PrepositionalNoPreposition)}
	End Function

	''' <summary>
	''' Rebuilds the full address from index, subject, city and street, appends the house when
	''' present, and returns the same instance.
	''' </summary>
	Private Function FillFullAddress(address As AddressModel) As AddressModel
		address.полныйАдрес = StringUtils.GetFullAddress(address.индекс, address.субъект.text, address.город.text, address.улица.text)
		If Not String.IsNullOrEmpty(address.дом) Then
			address.полныйАдрес &= ", " & address.дом
		End If
		Return address
	End Function

#End Region

End Class
End Namespace
