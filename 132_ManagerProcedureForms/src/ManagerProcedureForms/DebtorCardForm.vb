' Runs a dialog that adds or edits one debtor bank card through a web page hosted in a browser
' control, with the page calling back into this form's public methods. The page pulls bank
' contacts, measures, the current card and search settings as JSON. It then posts the edited card
' as JSON to SaveDebtorCardExternal. That method checks access, creates or updates the card row
' and writes an action-log entry. SaveData then syncs the matching debtor account's status flags,
' and the form closes with DialogResult.OK.
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Search
Imports log4net
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.ActionLog.Controllers
Namespace ManagerProcedureForms
<ComVisible(True)>
Partial Public Class DebtorCardForm
    Implements IExternalDebtorCard

    Private m_SearchPageAddress As String
    Private _idDebtor As Guid
    Private _idCard As Guid
    Private _idProcedure As Guid
    Private _idManagerProcedure As Guid
    Private _isNew As Boolean
    Private ReadOnly _accessGranted As Boolean
    ''' <summary>
    ''' Holds the raw JSON from the last save call. It is set before the duplicate check, so it is
    ''' filled even when the save is abandoned.
    ''' </summary>
    Public _savedBankCardNums As String
    ''' <summary>
    ''' Becomes True only when SaveData reaches the account update.
    ''' </summary>
    Public _accountUpdated As Boolean = False
    Private m_BankCardNums As String() = Nothing

    Public Shared Logger As ILog = LogManager.GetLogger(GetType(DebtorCardForm))

    Public Property BankCardNums As String()
        Get
            ' The debtor's card numbers are loaded once, reduced to digits only (for example "1234
            ' 5678-9012" becomes "123456789012"), and then cached. Cards stored later in this
            ' form's life are not seen unless the setter replaces the array.
            If IsNothing(m_BankCardNums) Then
                m_BankCardNums = DebtorBankCardBO.GetCardNums(_idDebtor).Select(Function(num) New String(num.Where(Function(c) Char.IsDigit(c)).ToArray())).ToArray()
            End If
            Return m_BankCardNums
        End Get
        Set(value As String())
            m_BankCardNums = value
        End Set
    End Property

    Public Sub New(ByVal idDebtor As Guid, ByVal idProcedure As Guid, ByVal idManagerProcedure As Guid, ByVal idCard As Guid, ByVal isNew As Boolean, ByVal accessGranted As Boolean)
        InitializeComponent()
        ' The script object is set before the constructor navigates, so page script can reach the
        ' form's public members as soon as the page loads.
        webBrowserCard.ObjectForScripting = Me
        m_SearchPageAddress = PathHelper.DebtorCardPropsIndexPath
        _idDebtor = idDebtor
        _idProcedure = idProcedure
        _idManagerProcedure = idManagerProcedure
        _idCard = idCard
        _isNew = isNew
        _accessGranted = accessGranted
        ' Navigation starts inside the constructor, so page callbacks may arrive before the Load
        ' event has run.
        NavigateToCard()
    End Sub

    Private Sub DebtorCardForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If _isNew Then
            Text = "Добавление банковской карты должника"
        End If
    End Sub

    Public Sub NavigateToCard()
        webBrowserCard.Navigate(New Uri(m_SearchPageAddress, UriKind.Absolute))
    End Sub

    Public Function LoadContacts() As String Implements IExternalDebtorCard.LoadContacts
        Dim contacts = ContactBO.GetNotPhysical(Nothing)
        Dim result As New List(Of Object)
        For Each contact In contacts.Contact
            ' Only contacts whose type is Bank are sent to the page.
            If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                result.Add(CreditorMapper.BuildContactSearchResult(contact, False))
            End If
        Next
        Return JsonConvert.SerializeObject(result)
    End Function

    Public Function LoadMeasures() As String Implements IExternalDebtorCard.LoadMeasures
        Dim measures = DebtorBankCardBO.GetMeasures()
        Return JsonConvert.SerializeObject(measures)
    End Function

    Public Function GetDebtorCardExternal() As String Implements IExternalDebtorCard.GetDebtorCardExternal
        ' An empty card id marks a new card, and the page receives an empty string instead of
        ' JSON.
        If _idCard = Guid.Empty Then Return String.Empty
        ' Item(0) throws if no row comes back for the id.
        Dim card = DebtorBankCardBO.GetById(_idCard).DebtorBankCard.Item(0)
        ' Null dates become empty strings. Set dates use the current culture's short date format.
        Dim statusChangedDate = If(card.Isstatus_changed_dateNull(), String.Empty, card.status_changed_date.ToShortDateString())
        Dim transferDate = If(card.IsNull("transfer_date"), String.Empty, card.transfer_date.ToShortDateString())
        Return (New JavaScriptSerializer).Serialize(New With {
                        card.bank_name,
                        card.bank_address,
                        card.account_num,
                        card.card_num,
                        card.card_exp_date,
                        card.card_status,
                        card.is_virtual,
                        .transferDate = transferDate,
                        .statusChangedDate = statusChangedDate,
                        card.comments
                        })
    End Function

    Public Sub SaveDebtorCardExternal(ByVal debtorCardContent As String) Implements IExternalDebtorCard.SaveDebtorCardExternal
        ' Without access, the user is warned and nothing is stored. The form stays open.
        If Not _accessGranted Then
            Alert.Warning(Me, "Недостаточно прав")
            Return
        End If
        _savedBankCardNums = debtorCardContent

        Dim serializer As New JavaScriptSerializer
        ' Deserialize(Of Object) yields a dictionary keyed by the page's field names. Every value
        ' below is read late-bound.
        Dim data = serializer.Deserialize(Of Object)(debtorCardContent)

        If _isNew Then
            Dim cardRow As DebtorBankCardDS.DebtorBankCardRow
            If Not String.IsNullOrEmpty(data.Item("cardNumber")) Then
                Dim cardNumber As String = data.Item("cardNumber").ToString()
                Dim cardDigits As String = New String(cardNumber.Where(AddressOf Char.IsDigit).ToArray)
                ' The duplicate check compares digits only, so spacing or dashes cannot hide a
                ' card that is already stored. Answering No abandons the save.
                If BankCardNums.Contains(cardDigits) AndAlso Not Alert.YesNo(Me, "Банковская карта " & data.Item("cardNumber") & " уже добавлена. Вы уверены, что хотите повторно добавить данную карту?") Then
                    Return
                End If
            End If
            Dim cardData = New DebtorBankCardDS
            cardRow = DebtorBankCardBO.NewDebtorBankCardRow(cardData)
            LoadPropertiesFromWebPage(cardRow, data)
            ' The debtor id is set after the page values, so the page cannot override it.
            cardRow.debtor_id = _idDebtor
            cardData.DebtorBankCard.AddDebtorBankCardRow(cardRow)
            ' An analytics event is sent only when the new card is virtual.
            If cardRow.is_virtual = True Then

                Dim category As String
                Dim action As String
                Dim label As String
                category = "Создание виртуальной карты."
                action = "Click"
                label = "Создание виртуальной карты."
                Dim analytics = New GoogleAnalytics()
                analytics.SendAction(category, action, label)
            End If
            DebtorBankCardBO.Create(cardData)
            ' A create entry has no previous row, so Nothing is passed.
            ActionLogController.TrySaveDebtorBankCardInfoInDB(_idProcedure, _idManagerProcedure, ActionType.CreateRecord, cardRow, Nothing)
        Else
            Dim cardData = DebtorBankCardBO.GetById(_idCard)
            Dim cardRow = cardData.DebtorBankCard.FirstOrDefault
            If cardRow Is Nothing Then Throw New Exception("Банковская карта не найдена!")
            ' A detached copy of the row is taken before editing, so the action log can compare
            ' old values with new ones.
            Dim oldCardRow = cardData.DebtorBankCard.NewDebtorBankCardRow()
            oldCardRow.ItemArray = CType(cardRow.ItemArray.Clone, Object())
            LoadPropertiesFromWebPage(cardRow, data)
            DebtorBankCardBO.Update(cardData)

            ActionLogController.TrySaveDebtorBankCardInfoInDB(_idProcedure, _idManagerProcedure, ActionType.EditRecord, cardRow, oldCardRow)
        End If
        ' Both paths reach SaveData after the card itself is already stored. If SaveData throws,
        ' the card change remains but the dialog does not close.
        SaveData(data)
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Public Sub CloseDebtorCardExternal() Implements IExternalDebtorCard.CloseDebtorCardExternal
        Close()
    End Sub

    Public Sub LogError(ByVal message As String, ByVal details As String) Implements IExternalDebtorCard.LogError
        Logger.Error(message, New Exception(details))
    End Sub

    Public Function GetAccessGranted() As Boolean Implements IExternalDebtorCard.GetAccessGranted
        Return _accessGranted
    End Function

    Private Sub LoadPropertiesFromWebPage(ByVal cardRow As DebtorBankCardDS.DebtorBankCardRow, ByVal _bankCardNums As Object)
        ' Bank name, bank address and card number are written only when non-empty, so an edit
        ' cannot blank them. The other fields are always overwritten.
        If Not _bankCardNums("bankName").Equals(String.Empty) Then
            cardRow.bank_name = _bankCardNums("bankName")
        End If

        If Not _bankCardNums("bankAddress").Equals(String.Empty) Then
            cardRow.bank_address = _bankCardNums("bankAddress")
        End If
        cardRow.account_num = _bankCardNums("bankAccount")

        If Not _bankCardNums("cardNumber").Equals(String.Empty) Then
            cardRow.card_num = _bankCardNums("cardNumber")
        End If
        cardRow.card_exp_date = _bankCardNums("cardValidDate")
        cardRow.card_status = _bankCardNums("cardStatus")
        cardRow.is_virtual = _bankCardNums("isCardVirtual")

        ' The transfer date is kept only when the given flag is true and a date is present.
        ' Otherwise it is set to null.
        If Not String.IsNullOrEmpty(_bankCardNums("cardGivenDate")) And _bankCardNums("isCardGiven") Then
            cardRow.transfer_date = Convert.ToDateTime(_bankCardNums("cardGivenDate"))
        Else
            cardRow.Settransfer_dateNull()
        End If
        cardRow.comments = _bankCardNums("notes")
        Dim result As DateTime = DateTime.MinValue
        ' An ACTIVE status, or a status date that does not parse, stores a null status-change
        ' date.
        If cardRow.card_status = CardStatus.ACTIVE OrElse Not DateTime.TryParse(_bankCardNums("statusChangedDate"), result) Then
            cardRow.Setstatus_changed_dateNull()
        Else
            cardRow.status_changed_date = result
        End If
    End Sub

    Private Sub SaveData(ByVal _bankCardNums As Object)
        Dim bankAccount As String = _bankCardNums("bankAccount")

        Dim cardState = CType(_bankCardNums("cardStatus"), CardStatus)
        Dim cards = DebtorBankCardBO.GetByAccountNumber(bankAccount, _idDebtor)
        ' The account is synced only when exactly one card of this debtor uses the account number.
        ' With none, or several, the account is left untouched.
        If cards.DebtorBankCard.Count <> 1 Then Exit Sub
        Dim accountData = DeptorAccountBO.GetByAccount(bankAccount, _idDebtor)
        Dim account = accountData.DeptorAccount.FirstOrDefault
        If account Is Nothing Then Exit Sub
        ' The three flags follow the card status and are mutually exclusive. Any other status
        ' leaves all three False.
        account.is_active = (cardState = CardStatus.ACTIVE)
        account.is_close = (cardState = CardStatus.CLOSED)
        account.is_blocked = (cardState = CardStatus.BLOCK)
        ' Both dates are cleared first and then set again only where the new status allows it.
        account.Setclose_dateNull()
        account.Setblocked_dateNull()
        Dim statusChangedDate As DateTime = DateTime.MinValue
        Dim parsedSuccessfully = DateTime.TryParse(_bankCardNums("statusChangedDate"), statusChangedDate)
        ' A blocked date is optional. It is taken only if the page sent a parseable date.
        If parsedSuccessfully AndAlso account.is_blocked Then account.blocked_date = statusChangedDate
        If account.is_close Then
            ' A closed account requires a parseable date. Otherwise this throws after the card was
            ' already saved.
            If Not parsedSuccessfully Then Throw New Exception("Отсутствует дата закрытия карты")
            account.close_date = statusChangedDate
        End If
        DeptorAccountBO.Update(accountData)
        _accountUpdated = True
    End Sub

    Public Function GetSearchOptions() As String Implements IExternalDebtorCard.GetSearchOptions
        Dim license_id = LicenseManager2.CurrentLicense.license_id

        ' The search URL appends "/rest/company" to the configured analytics link, and the license
        ' id serves as the token. Search is available only with a non-empty license id, and
        ' support counts as active while its end date has not passed.
        Return JsonConvert.SerializeObject(New SearchSettings With {.SearchUrl = String.Format("{0}/rest/company", Settings.Instance.ALinkAnalytics), .Token = license_id, .SupportIsActive = (WorkspaceState.MaxSupportDate >= Date.Now), .SearchAvailable = (Not String.IsNullOrEmpty(license_id)), .Version = Settings.Instance.PRODUCT_VERSION_FULL})
    End Function

    Public Sub OnCardStateChanged() Implements IExternalDebtorCard.OnCardStateChanged
        ' The cast assumes the running controller is a MainController. A different type would
        ' throw InvalidCastException.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormDebtorBankCardCardStateChanged, Nothing)
    End Sub

End Class
End Namespace
