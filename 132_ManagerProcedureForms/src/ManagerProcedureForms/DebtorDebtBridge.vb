' Implements the host bridge for the debtor-debt module: license and subscription checks, current
' user and project group, court and document dialogs, register extracts, contact mapping, income
' entry through the accounting transaction form, usage statistics, and exposure settings from the
' remote datamart service. Most calls read ids from the shared workspace state at the moment of
' the call instead of taking them as arguments. Each statistic goes through one private helper to
' the main controller. Exposure settings first authorize the datamart client, by password when
' possible for the current manager, otherwise by license token.
Imports GARTARO.Data.CS.DebitorDebt.Model
Imports Interop.Datamart
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup

Namespace ManagerProcedureForms

    Public Class DebtorDebtBridge
        Implements IDebtorDebtBridge

        ''' <summary>
        ''' One logger shared by all instances, used only for failures when opening the browser.
        ''' </summary>
        Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DebtorDebtBridge))

        Protected ReadOnly Property AMAState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' True only when mimelio_date_end parses under the current culture and falls on or after
        ''' today. Dates are compared without the time of day, so a subscription ending today still
        ''' counts. An empty or unparseable date gives False.
        ''' </summary>
        Public ReadOnly Property HasMimelioSubscribe As Boolean Implements IDebtorDebtBridge.HasMimelioSubscribe
            Get
                If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
                    Dim endDate As Date = Date.MinValue
                    If Date.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, endDate) Then
                        Return endDate.Date >= Date.Now.Date
                    End If
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' False for a trial host or for one whose support has expired; both flags come from the
        ''' launcher host.
        ''' </summary>
        Public ReadOnly Property HasSupportLicense As Boolean Implements IDebtorDebtBridge.HasSupportLicense
            Get
                Return Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired
            End Get
        End Property

        ''' <summary>
        ''' The license id, or String.Empty when there is no current license or its id is blank.
        ''' </summary>
        Public ReadOnly Property LicenseToken As String Implements IDebtorDebtBridge.LicenseToken
            Get
                Dim token As String = String.Empty
                If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.license_id) Then
                    token = LicenseManager2.CurrentLicense.license_id
                End If
                Return token
            End Get
        End Property

        Public Function GetCurrentUser() As GARTARO.Domain.User Implements IDebtorDebtBridge.GetCurrentUser
            Return WorkspaceState.CurrentUser
        End Function

        Public Function GetCurrentProjectGroup() As GARTARO.Domain.ProjectGroup Implements IDebtorDebtBridge.GetCurrentProjectGroup
            Return AMAState.ProjectGroup
        End Function

        ''' <summary>
        ''' Opens the document edit dialog with a callback. The callback shows the id-list dialog
        ''' for the "debitor" list, holding only this debtor's id.
        ''' </summary>
        Public Sub OpenDocumentForm(documentId As Guid, manProcId As Guid, procedureId As Guid, owner As Form, debtorId As Guid) Implements IDebtorDebtBridge.OpenDocumentForm
            Dim form As New ActionEditForm(procedureId, manProcId, documentId, owner, True, Nothing,
                                           Sub(editForm)
                                               Dim ids As New List(Of Guid)()
                                               ids.Add(debtorId)
                                               editForm.ShowIdListDialogLegacy("debitor", ids, 0)
                                           End Sub, "")
            form.ShowDialog(owner)
        End Sub

        Public Function OpenLookup() As String Implements IDebtorDebtBridge.OpenLookup
            ' Lists court contacts and ordinary contacts. Returns the chosen row's
            ' ContactFullName, or String.Empty when the dialog is cancelled or nothing is
            ' selected.
            Dim lookup As New FormLookup(New LookupSettings("Выбор суда", New LookupFilter() {LFilters.ContactsJudg, LFilters.Contacts}, TypeLookup.Lookup))
            If DirectCast(lookup, Form).ShowDialog() = DialogResult.OK AndAlso lookup.MyState.SelectItem IsNot Nothing Then
                Return CStr(lookup.MyState.SelectItem("ContactFullName"))
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' The license is reloaded before the support date is checked, so the check uses fresh
        ''' data. If support has expired, only the activation dialog is shown and nothing is
        ''' generated. At least one of OGRN or INN is required. With INN alone the user is warned
        ''' but the extract still runs. The file goes into the procedure folder of the current
        ''' manager, debtor and procedure from the workspace state, not from the arguments.
        ''' </summary>
        Public Sub OpenDocEGRUL(inn As String, ogrn As String, fileName As String, owner As Form) Implements IDebtorDebtBridge.OpenDocEGRUL
            WorkspaceState.InitializeLicense()
            If WorkspaceState.MaxSupportDate < Date.Now Then
                Dim supportForm As New SupportActivationForm() With {.StartPosition = FormStartPosition.CenterParent}
                supportForm.ShowDialog(Nothing)
                Return
            End If
            If String.IsNullOrEmpty(ogrn) AndAlso String.IsNullOrEmpty(inn) Then
                OBVEVO.Common.Alert.Info(owner, "Для получения выписки из ЕГРЮЛ нужно заполнить ОГРН или ИНН")
                Return
            End If
            If String.IsNullOrEmpty(ogrn) Then
                OBVEVO.Common.Alert.Info(owner, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
            End If
            Dim folder As String = FileStorageBO.GetProcedureFolderPath(WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, Nothing)
            ' A False result from the generator is reported to the user as no register data found
            ' for the given numbers.
            If Not OBVEVO.Common.ExtractFromEGRUL.GenerateExtract(inn, ogrn, folder, fileName) Then
                OBVEVO.Common.Alert.Info(owner, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & vbCrLf & "Проверьте правильность заполнения полей ОГРН и ИНН.")
            End If
        End Sub

        Public Function GetContactFull(values As Dictionary(Of String, Object)) As OBVEVO.Analytics.Serialization.ContactFull Implements IDebtorDebtBridge.GetContactFull
            Return CreditorMapper.ToContactFullFromDictionary(values)
        End Function

        ''' <summary>
        ''' Copies the mapped contact into the given row in place and returns the same row; with a
        ''' Nothing contact the row comes back unchanged. The contact is always typed as a company.
        ''' Region fills both region fields, and the address fills both fulladdress and a_address.
        ''' The short title is preferred for last name and full name, so stitle "ABC" with title
        ''' "ABC Limited" gives "ABC".
        ''' </summary>
        Public Function SetInfoContact(row As ContactDS.ContactRow, contact As OBVEVO.Analytics.Serialization.ContactFull, values As Dictionary(Of String, Object), name As String) As ContactDS.ContactRow Implements IDebtorDebtBridge.SetInfoContact
            If Not IsNothing(contact) Then
                row.email = contact.email
                row.fax = contact.fax
                row.fulladdress = contact.address
                row.inn = contact.inn
                row.director = contact.fio
                ' A non-empty KPP shorter than seven characters is blanked. A missing KPP, or one
                ' of seven or more characters, is copied as is. For example, "12345" becomes empty
                ' and "123456789" is kept.
                If Not String.IsNullOrEmpty(contact.kpp) AndAlso contact.kpp.Length < 7 Then
                    row.kpp = String.Empty
                Else
                    row.kpp = contact.kpp
                End If
                row.ogrn = contact.ogrn
                row.phone = contact.phone
                row.region1 = contact.region
                row.region2 = contact.region
                row.a_address = contact.address
                row.a_address2 = contact.addressf
                row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
                Dim title As String
                If String.IsNullOrEmpty(contact.stitle) Then
                    title = contact.title
                Else
                    title = contact.stitle
                End If
                row.lastname = title
                row.ContactFullName = title
                If row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) OrElse row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) OrElse row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Tax) Then
                    If row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                        row.middlename = contact.bank_korrschet
                        row.firstname = contact.bank_bik
                    End If
                End If
            End If
            Return row
        End Function

        ''' <summary>
        ''' Records the add-income statistic, then opens a new income transaction dialog with a
        ''' fixed purpose text. On OK, the first transaction row of the form's dataset becomes a
        ''' JSON object with status True, payment date, payer, amount and transaction id. On cancel
        ''' the result is an empty string.
        ''' </summary>
        Public Function AddIncome(debtId As Guid, owner As Form) As String Implements IDebtorDebtBridge.AddIncome
            SendStatisticsToDatamartAddIncome()
            Dim accounts As New AccountDS()
            Using form As New AccountTransactionForm(AMAState.ManProcId, Guid.Empty, AccountingModelBase.AccountingAccount, DBCommon.AccountingTypeEnum.Income, False, False, False, True, Nothing, Nothing, False, accounts, "Погашение дебиторской задолженности", Nothing, True)
                If form.ShowDialog() = DialogResult.OK Then
                    Dim row As AccountDS.AccountTransactionRow = form.BankCardAccounts.AccountTransaction(0)
                    ' A DBNull date or payer becomes an empty string. The amount uses the current
                    ' culture's ToString with any comma swapped for a dot, so 1500,50 is sent as
                    ' 1500.50.
                    Dim invoice As Object = New With {.status = True,
                        .payment_date = IIf(IsDBNull(row("payment_date")), String.Empty, DBCommon.StringDBValue(row, "payment_date", DBCommon.DBTypeEnum.DateTime)),
                        .payer = IIf(IsDBNull(row("payer")), String.Empty, DBCommon.StringDBValue(row, "payer", DBCommon.DBTypeEnum.String)),
                        .amount = row.amount.ToString().Replace(",", "."),
                        .transaction_id = row.transaction_id}
                    Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(invoice)
                End If
                Return ""
            End Using
        End Function

        ''' <summary>
        ''' Uses the same dialog as the JSON overload, but the caller supplies the purpose and gets
        ''' the first transaction row itself, or Nothing on cancel. The statistic sent is the
        ''' IncomeDebitor section, not DebtorDebtAddIncome.
        ''' </summary>
        Public Function AddIncome(owner As IWin32Window, Optional purpose As String = "") As AccountDS.AccountTransactionRow Implements IDebtorDebtBridge.AddIncome
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.IncomeDebitor, Nothing)
            Dim accounts As New AccountDS()
            Using form As New AccountTransactionForm(AMAState.ManProcId, Guid.Empty, AccountingModelBase.AccountingAccount, DBCommon.AccountingTypeEnum.Income, False, False, False, True, Nothing, Nothing, False, accounts, purpose, Nothing, True)
                If form.ShowDialog() = DialogResult.OK Then
                    Return form.BankCardAccounts.AccountTransaction(0)
                End If
                Return Nothing
            End Using
        End Function

        Public Sub OpenIncomeProps(transactionId As Guid, owner As Form) Implements IDebtorDebtBridge.OpenIncomeProps
            ' Loads the existing transaction by id and switches the form to read-only mode before
            ' showing it.
            Using form As New AccountTransactionForm(AMAState.ManProcId, transactionId, DBCommon.AccountingTypeEnum.Income, False, True, False, False, False, Nothing, Nothing, False, True, Nothing)
                form.FormSettings = New AccountTransactionForm.FormOptions()
                form.FormSettings.AddSettingFlag(AccountTransactionForm.AccountSettingFlags.ReadOnlyForm)
                form.ShowDialog()
            End Using
        End Sub

        Public Sub SendStatisticsToDatamartCreateDebtorDebt() Implements IDebtorDebtBridge.SendStatisticsToDatamartCreateDebtorDebt
            SendStatistic(DMStatisticSections.CreateDebtorDebt)
        End Sub

        Public Sub SendStatisticsToDatamartSpecifyRepaidSum() Implements IDebtorDebtBridge.SendStatisticsToDatamartSpecifyRepaidSum
            SendStatistic(DMStatisticSections.DebtorDebtSpecifyRepaidSum)
        End Sub

        Public Sub SendStatisticsToDatamartAddRepayment() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddRepayment
            SendStatistic(DMStatisticSections.DebtorDebtAddRepayment)
        End Sub

        Private Sub SendStatisticsToDatamartAddIncome() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddIncome
            SendStatistic(DMStatisticSections.DebtorDebtAddIncome)
        End Sub

        Private Sub SendStatisticsToDatamartSaveSelectedIncome() Implements IDebtorDebtBridge.SendStatisticsToDatamartSaveSelectedIncome
            SendStatistic(DMStatisticSections.DebtorDebtSaveSelectedIncome)
        End Sub

        Private Sub SendStatisticsToDatamartAddPhoto() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddPhoto
            SendStatistic(DMStatisticSections.DebtorDebtAddPhoto)
        End Sub

        ''' <summary>
        ''' Every statistic method ends here. The main controller sends the section with Nothing as
        ''' its second argument.
        ''' </summary>
        Private Sub SendStatistic(section As DMStatisticSections)
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
        End Sub

        ''' <summary>
        ''' The client is built from the configured datamart link. When authorization fails,
        ''' recipients is an empty list. When it succeeds but the service returns Nothing,
        ''' recipients keeps whatever value a new settings object starts with.
        ''' </summary>
        Public Function GetExposureSettings() As gartaro.datamart.Exposure_settings Implements IDebtorDebtBridge.GetExposureSettings
            Dim client As New gartaro.datamart.Client(OBVEVO.Common.Settings.Instance.DatamartAPILink)
            Dim exposureSettings As New gartaro.datamart.Exposure_settings()
            If TryAuthorize(client) Then
                Dim recipients As List(Of gartaro.datamart.ExposureRecipientPro) = client.GetExposureRecipientProList()
                If recipients IsNot Nothing Then
                    exposureSettings.recipients = recipients
                End If
            Else
                exposureSettings.recipients = New List(Of gartaro.datamart.ExposureRecipientPro)()
            End If
            Return exposureSettings
        End Function

        ''' <summary>
        ''' Password sign-in is used whenever the helper reports it is possible for the current
        ''' manager. Otherwise the token route sends the manager id, the current license id, and the
        ''' host's contract number as the workplace key.
        ''' </summary>
        Private Function TryAuthorize(client As gartaro.datamart.Client) As Boolean
            Dim authHelper As New DatamartAuthHelper(DB.g_Connection)
            If authHelper.CanAuthByPassword(WorkspaceState.CurrentManagerId) Then
                Return authHelper.TryAuthByPassword(client, WorkspaceState.CurrentManagerId)
            Else
                Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
                Dim workplaceKey As String = Launcher.Host.ContractNumber
                Return authHelper.TryAuthByTokenWithManagerData(client, WorkspaceState.CurrentManagerId, licenseId, workplaceKey)
            End If
        End Function

        ''' <summary>
        ''' Uses the configured site link unless both the login and password settings are filled, in
        ''' which case a purchase URL is built instead. The URL opens through the system's default
        ''' handler. Any failure is logged and shown as a warning over the active form.
        ''' </summary>
        Public Sub OpenDordadorRu() Implements IDebtorDebtBridge.OpenDordadorRu
            Dim url As String = OBVEVO.Common.Settings.Instance.DordadorLink
            If Not String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ADordadorLogin) AndAlso Not String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ADordadorPassword) Then
                url = LicenseManager3.BuildDordadorBuyUrl()
            End If
            Try
                Process.Start(url)
            Catch ex As Exception
                Log.Error("Произошла ошибка при открытии сайта dordador.ru в браузере по умолчанию.", ex)
                OBVEVO.Common.Alert.Warning(Form.ActiveForm, "Произошла ошибка при открытии сайта dordador.ru в браузере по умолчанию.")
            End Try
        End Sub

    End Class
End Namespace
