' Implements IDebtorDebtBridge, which connects the debtor debt screens to the host application. It
' covers license and subscription status, the current user and project group, and the document,
' lookup and income forms. It also covers EGRUL extract download, contact row filling, usage
' statistics and exposure recipient settings. Most members read WorkspaceState, AMAState or
' LicenseManager2 at call time, so results follow the current procedure and license. Every
' statistics call goes through one private helper that forwards a section code to the main
' controller, and GetExposureSettings requests data from the client only after AuthToDatamart
' succeeds.
Imports GARTARO.Domain
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports GARTARO.Data.CS.DebitorDebt.Model

Namespace CreditorClaims
    Public Class DebtorDebtBridge
        Implements IDebtorDebtBridge

        ''' <summary>
        ''' Shared logger; in this class it is written to only when opening the browser link fails.
        ''' </summary>
        Private Shared logger As log4net.ILog =
            log4net.LogManager.GetLogger(GetType(DebtorDebtBridge))

        ''' <summary>
        ''' Workspace state of the running main controller; the cast requires the base controller
        ''' instance to be a MainController.
        ''' </summary>
        Protected ReadOnly Property AMAState As WorkspaceState
            Get
                Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' True only when mimelio_date_end parses as a date no earlier than today. Only dates are
        ''' compared, so the end day itself still counts. A missing or unparsable value gives False.
        ''' TryParse uses the current culture.
        ''' </summary>
        Public ReadOnly Property HasMimelioSubscribe As Boolean Implements IDebtorDebtBridge.HasMimelioSubscribe
            Get
                If LicenseManager2.CurrentLicense IsNot Nothing _
                    AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
                    ' MinValue is only a placeholder; if TryParse fails, the getter returns False
                    ' without using it.
                    Dim expirationDate As Date = Date.MinValue ' Примерная дата в прошлом.
                    If Date.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, expirationDate) Then
                        ' Example: an end value that parses to today at midnight, checked at 15:00
                        ' the same day, compares equal after .Date and gives True. A value for
                        ' yesterday gives False.
                        Return expirationDate.Date >= Date.Now.Date
                    End If
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property HasSupportLicense As Boolean Implements IDebtorDebtBridge.HasSupportLicense
            Get
                ' True only when the host is neither a trial nor past its support period.
                Return Not Launcher.Host.IsTrial AndAlso Not Launcher.Host.IsSupportExpired
            End Get
        End Property

        Public ReadOnly Property LicenseToken As String Implements IDebtorDebtBridge.LicenseToken
            Get
                ' Same rule as GetLicenseToken in DebtorAccountsTabBridge: the token stays empty
                ' unless there is a current license with a non-empty license_id.
                Dim token As String = String.Empty
                If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.license_id) Then
                    token = LicenseManager2.CurrentLicense.license_id
                End If
                Return token
            End Get
        End Property

        Public Function GetCurrentUser() As User Implements IDebtorDebtBridge.GetCurrentUser
            Return WorkspaceState.CurrentUser
        End Function

        Public Function GetCurrentProjectGroup() As ProjectGroup Implements IDebtorDebtBridge.GetCurrentProjectGroup
            ' Read from AMAState on each call, so it reflects the procedure that is current at
            ' that moment.
            Return AMAState.ProjectGroup
        End Function

        Public Sub OpenDocumentForm(actionId As Guid, doc_id As Guid, debtor_id As Guid, owner As System.Windows.Forms.Form,
                                     creditor_request_id As Guid) Implements IDebtorDebtBridge.OpenDocumentForm

            ' The form is opened for the given debtor, document and action. The callback hands it
            ' creditor_request_id as a one-item Guid list under the key debitor, with 0 as the
            ' last argument.
            Dim documentForm As New ActionDocumentForm(debtor_id, doc_id, actionId, owner, True, Nothing,
                                                       Sub(docForm As ActionDocumentForm)
                                                           docForm.ApplyGuidSelectionCopy("debitor", New List(Of Guid) From {creditor_request_id}, 0)
                                                       End Sub, "")
            documentForm.ShowDialog(owner)
        End Sub

        Public Function OpenLookup() As String Implements IDebtorDebtBridge.OpenLookup
            ' The lookup uses the ContactsJudg and Contacts filters. The result is the selected
            ' row's ContactFullName, not an id, and an empty string on cancel or when nothing is
            ' selected.
            Dim frm As New FormLookup(New OBVEVO.UIBase.Lookup.LookupSettings(
                                          "Выбор суда",
                                          {OBVEVO.UIBase.Lookup.LFilters.ContactsJudg,
                                           OBVEVO.UIBase.Lookup.LFilters.Contacts}))
            If frm.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso (Not frm.MyState.SelectItem Is Nothing) Then
                Return frm.MyState.SelectItem("ContactFullName")
            End If
            Return String.Empty
        End Function

        Public Sub OpenDocEGRUL(inn As String, ogrn As String, title As String, owner As System.Windows.Forms.Form
                                ) Implements IDebtorDebtBridge.OpenDocEGRUL

            ' The license is reloaded before MaxSupportDate is read, so the check uses current
            ' license data.
            WorkspaceState.InitializeLicense()
            Dim CriticalDate As Date = WorkspaceState.MaxSupportDate
            ' With support ended, only the activation form is shown, with no owner window, and no
            ' extract is requested.
            If CriticalDate < Date.Now Then
                Dim par As New SupportActivationForm
                par.StartPosition = FormStartPosition.CenterParent
                par.ShowDialog(Nothing)
                Return
            End If
            ' At least one of ogrn and inn is required. With only inn present, the user is told
            ' the result may be imprecise and the request still goes ahead.
            If String.IsNullOrEmpty(ogrn) AndAlso String.IsNullOrEmpty(inn) Then
                OBVEVO.Common.Alert.Info(owner, "Для получения выписки из ЕГРЮЛ нужно заполнить ОГРН или ИНН")
                Exit Sub
            End If
            If String.IsNullOrEmpty(ogrn) Then
                OBVEVO.Common.Alert.Info(owner, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
            End If
            ' The extract is stored in the file storage folder of the current manager, debtor and
            ' procedure.
            Dim FolderPath As String = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, Nothing)
            Dim RefResult As Boolean = OBVEVO.Common.ExtractFromEGRUL.GenerateExtract(inn, ogrn, FolderPath, title)
            ' GenerateExtract returning False is reported to the user as no data found for the
            ' given OGRN and INN.
            If Not RefResult Then
                OBVEVO.Common.Alert.Info(owner,
                                          "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " &
                                          vbCrLf &
                                          "Проверьте правильность заполнения полей ОГРН и ИНН.")
            End If
        End Sub

        Public Function GetContactFull(values As System.Collections.Generic.Dictionary(Of String, Object)) As OBVEVO.Analytics.Serialization.ContactFull Implements IDebtorDebtBridge.GetContactFull
            ' Converts the raw values dictionary into a ContactFull through ContactMapper.
            Return ContactMapper.CreateContactFullFromDictionary(values)
        End Function

        ''' <summary>
        ''' Copies parsed company data from info onto row and returns the same row object. When info
        ''' is Nothing, the row comes back untouched.
        ''' </summary>
        Public Function SetInfoContact(row As OBVEVO.Data.ContactDS.ContactRow,
                                       info As OBVEVO.Analytics.Serialization.ContactFull,
                                       values As System.Collections.Generic.Dictionary(Of String, Object),
                                       operation As String) As OBVEVO.Data.ContactDS.ContactRow _
            Implements IDebtorDebtBridge.SetInfoContact

            If Not IsNothing(info) Then
                row.email = info.email
                row.fax = info.fax
                row.fulladdress = info.address
                row.inn = info.inn
                row.director = info.fio
                ' Не отдаём, т.к. это ошибка парсинга (короткий КПП), будет затёрта.
                If Not String.IsNullOrEmpty(info.kpp) AndAlso info.kpp.Length < 7 Then
                    row.kpp = String.Empty
                Else
                    row.kpp = info.kpp
                End If
                row.ogrn = info.ogrn
                row.phone = info.phone
                ' The single region value fills both region columns. The address goes to both
                ' fulladdress and a_address, while addressf goes to a_address2.
                row.region1 = info.region
                row.region2 = info.region
                row.a_address = info.address
                row.a_address2 = info.addressf
                ' The contact type is always overwritten with Company, whatever it was before.
                row.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Company)
                Dim Name As String
                ' The short title is preferred for the name; the full title is used only when
                ' stitle is null or empty.
                If String.IsNullOrEmpty(info.stitle) Then
                    Name = info.title
                Else
                    Name = info.stitle
                End If
                row.lastname = Name
                row.ContactFullName = Name
                If row.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Person) OrElse row.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Bank) OrElse row.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Tax) Then
                    If row.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Bank) Then
                        row.middlename = info.bank_korrschet
                        row.firstname = info.bank_bik
                    End If
                End If
            End If
            Return row
        End Function

        Public Function AddIncome(debitorDebtId As Guid, ByVal owner As System.Windows.Forms.Form) As String _
            Implements IDebtorDebtBridge.AddIncome

            ' The statistic is sent before the dialog opens, so it is recorded even if the user
            ' cancels.
            SendStatisticsToDatamartAddIncome()

            Dim dsAccount As New OBVEVO.Data.AccountDS
            ' The transaction form opens for the current procedure with a new empty AccountDS and
            ' a fixed income title; only OK produces a result.
            Using frm As New AccountTransactionForm(AMAState.ManProcId, Guid.Empty,
                                                    AccountingViewState.AccountingAccount,
                                                    OBVEVO.Data.DBCommon.AccountingTypeEnum.Income,
                                                    False, False, False, True, Nothing, Nothing,
                                                    False,
                                                    dsAccount,
                                                    "Погашение дебиторской задолженности",
                                                    Nothing, True)
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' After OK, the first AccountTransaction row of the form's AccountSet is taken
                    ' as the new income.
                    Dim accTr As OBVEVO.Data.AccountDS.AccountTransactionRow = frm.AccountSet.AccountTransaction(0)

                    ' A DBNull payment_date or payer becomes an empty string. In amount, commas
                    ' are swapped for dots, so 1500,5 under a comma-decimal culture becomes
                    ' 1500.5. status is always True.
                    Dim value = New With {.status = True,
                        .payment_date = IIf(IsDBNull(accTr("payment_date")), String.Empty,
                                            OBVEVO.Data.DBCommon.StringDBValue(accTr, "payment_date", OBVEVO.Data.DBCommon.DBTypeEnum.Date)),
                        .payer = IIf(IsDBNull(accTr("payer")), String.Empty,
                                     OBVEVO.Data.DBCommon.StringDBValue(accTr, "payer", OBVEVO.Data.DBCommon.DBTypeEnum.String)),
                        .amount = accTr.amount.ToString().Replace(",", "."),
                        .transaction_id = accTr.transaction_id
                    }
                    ' JavaScriptSerializer turns the anonymous object into a JSON object with
                    ' status, payment_date, payer, amount and transaction_id; cancel returns an
                    ' empty string instead.
                    Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(value)
                Else
                    Return ""
                End If
            End Using
        End Function

        ''' <summary>
        ''' Variant that returns the saved row itself, or Nothing on cancel, and lets the caller
        ''' choose the form title.
        ''' </summary>
        Public Function AddIncome(owner As System.Windows.Forms.IWin32Window, Optional title As String = "") As OBVEVO.Data.AccountDS.AccountTransactionRow Implements IDebtorDebtBridge.AddIncome

            ' This overload records the IncomeDebitor section through the controller directly,
            ' rather than the DebtorDebtAddIncome section used by the other overload.
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.IncomeDebitor, Nothing)

            Dim dsAccount As New OBVEVO.Data.AccountDS
            Using frm As New AccountTransactionForm(AMAState.ManProcId, Guid.Empty,
                                                    AccountingViewState.AccountingAccount,
                                                    OBVEVO.Data.DBCommon.AccountingTypeEnum.Income,
                                                    False, False, False, True, Nothing, Nothing,
                                                    False,
                                                    dsAccount,
                                                    title,
                                                    Nothing, True)
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim accTr As OBVEVO.Data.AccountDS.AccountTransactionRow = frm.AccountSet.AccountTransaction(0)
                    Return accTr
                Else
                    Return Nothing
                End If
            End Using
        End Function

        Public Sub OpenIncomeProps(transactionId As Guid, owner As System.Windows.Forms.Form) _
            Implements IDebtorDebtBridge.OpenIncomeProps

            ' Opens an existing transaction by id for the current procedure.
            Using frm As New AccountTransactionForm(AMAState.ManProcId, transactionId,
                                                          OBVEVO.Data.DBCommon.AccountingTypeEnum.Income, False, True, False, False, False, Nothing,
                                                          Nothing, False,
                                                          True, Nothing)
                ' The settings object is replaced and given the ReadOnlyForm flag before
                ' ShowDialog, so the dialog is shown with those settings.
                frm.FormSettings = New AccountTransactionForm.FormOptions()
                frm.FormSettings.AddSettingFlag(AccountTransactionForm.FieldOptions.ReadOnlyForm)
                frm.ShowDialog()
            End Using
        End Sub

        ''' <summary>
        ''' Each SendStatisticsToDatamart member maps one user action to its own section code. The
        ''' private ones can still be called through the IDebtorDebtBridge interface because they
        ''' implement its members.
        ''' </summary>
        Public Sub SendStatisticsToDatamartCreateDebtorDebt() Implements IDebtorDebtBridge.SendStatisticsToDatamartCreateDebtorDebt
            SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.CreateDebtorDebt)
        End Sub

        Public Sub SendStatisticsToDatamartSpecifyRepaidSum() Implements IDebtorDebtBridge.SendStatisticsToDatamartSpecifyRepaidSum
            SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.DebtorDebtSpecifyRepaidSum)
        End Sub

        Public Sub SendStatisticsToDatamartAddRepayment() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddRepayment
            SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.DebtorDebtAddRepayment)
        End Sub

        Private Sub SendStatisticsToDatamartAddIncome() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddIncome
            SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.DebtorDebtAddIncome)
        End Sub

        Private Sub SendStatisticsToDatamartSaveSelectedIncome() Implements IDebtorDebtBridge.SendStatisticsToDatamartSaveSelectedIncome
            SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.DebtorDebtSaveSelectedIncome)
        End Sub

        Private Sub SendStatisticsToDatamartAddPhoto() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddPhoto
            SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.DebtorDebtAddPhoto)
        End Sub

        Private Sub SendStatisticsToDatamart(sectionCode As Interop.Datamart.DMStatisticSections)
            ' Forwards the section to the main controller, with Nothing as the second argument.
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(sectionCode, Nothing)
        End Sub

        Public Function GetExposureSettings() As gartaro.datamart.Exposure_settings Implements IDebtorDebtBridge.GetExposureSettings
            ' The client points at the configured DatamartAPILink; nothing is requested from it
            ' until authentication succeeds.
            Dim client As gartaro.datamart.Client = New gartaro.datamart.Client(OBVEVO.Common.Settings.Instance.DatamartAPILink)
            Dim ds As gartaro.datamart.Exposure_settings = New gartaro.datamart.Exposure_settings()
            If AuthToDatamart(client) Then
                Dim recipientsList = client.GetExposureRecipientProList()
                ' A null list from the client leaves recipients as a new Exposure_settings has it,
                ' while failed authentication gives an empty list instead.
                If Not recipientsList Is Nothing Then
                    ds.recipients = recipientsList
                End If
            Else
                ds.recipients = New List(Of gartaro.datamart.ExposureRecipientPro)()
            End If
            Return ds
        End Function
        Private Function AuthToDatamart(client As gartaro.datamart.Client) As Boolean
            Dim authHelper As New Interop.Datamart.DatamartAuthHelper(OBVEVO.Data.DB.g_Connection)
            ' Password authentication is used when it is available for the current manager.
            ' Otherwise a token login is tried with the license id and the host contract number.
            If authHelper.CanAuthByPassword(WorkspaceState.CurrentManagerId) Then
                Return authHelper.TryAuthByPassword(client, WorkspaceState.CurrentManagerId)
            Else
                Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
                Dim licenseKey As String = Launcher.Host.ContractNumber
                Return authHelper.TryAuthByTokenWithManagerData(client, WorkspaceState.CurrentManagerId, licenseId, licenseKey)
            End If
        End Function

        Public Sub OpenDordadorRu() Implements IDebtorDebtBridge.OpenDordadorRu
            Dim linkDordador As String = OBVEVO.Common.Settings.Instance.DordadorLink
            ' The configured link is replaced by the buy URL from LicenseManager only when both
            ' the login and password settings are non-empty.
            If Not String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ADordadorLogin) AndAlso Not String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ADordadorPassword) Then
                linkDordador = LicenseManager.GetDordadorBuyUrl()
            End If
            Try
                ' Process.Start opens the link with the system's default handler. Any failure is
                ' logged and reported as a warning over the currently active form.
                Process.Start(linkDordador)
            Catch exp As Exception
                logger.Error("Произошла ошибка при открытии сайта dordador.ru в браузере по умолчанию.", exp)
                OBVEVO.Common.Alert.Warning(Form.ActiveForm, "Произошла ошибка при открытии сайта dordador.ru в браузере по умолчанию.")
            End Try
        End Sub

    End Class
End Namespace
