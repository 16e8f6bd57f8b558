' Lets a web page hosted in the form's browser control load and save one bank card of a debtor,
' with this object acting as the page's scripting host. The page pulls data as JSON through
' LoadContacts, LoadMeasures, GetDebtorCardExternal and GetSearchOptions, and pushes the edited
' card back as JSON through SaveDebtorCardExternal. Saving either creates a row or edits the row
' named by _debtorBankCardId, depending on _isNewCard. It then writes an action-log entry and
' aligns the debtor's matching account record with the card status. After a save, callers can read
' _savedJson and _accountUpdated.
Option Explicit On
Imports GARTARO.Data.CS.ActionLog.Controllers
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Search
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports System.Web.Script.Serialization

Namespace CreditorClaims
''' <summary>
''' WinForms WebBrowser accepts only a COM-visible object as ObjectForScripting, so without this
''' attribute the page script could not reach the public members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class DebtorCardForm
    Implements IExternalDebtorCard

    Public Shared Log As ILog = LogManager.GetLogger(GetType(DebtorCardForm))
    Private _cardIndexPath As String
    Private _debtorId As Guid
    Private _managerId As Guid
    Private _processId As Guid
    Private _debtorBankCardId As Guid
    Private _isNewCard As Boolean
    Private ReadOnly _showRestrictedInfo As Boolean

    ''' <summary>
    ''' _savedJson is assigned only after the permission check passes. _accountUpdated turns True
    ''' only when UpdateContactStateByCard actually writes an account record.
    ''' </summary>
    Public _savedJson As String
    Public _accountUpdated As Boolean = False

    Private _bankCardNums As String() = Nothing
    ''' <summary>
    ''' Номера банковских карт, прикрепленных к данному должнику (только цифры)
    ''' </summary>
    Public Property BankCardNums As String()
        Get
            ' Loaded once on first read and cached, keeping digits only, so "4000 12-34" becomes
            ' "40001234". Setting the property first skips the database call.
            If IsNothing(_bankCardNums) Then _bankCardNums = (From f In DebtorBankCardBO.GetCardNums(_debtorId) Select New String((From ch In f Where Char.IsDigit(ch)).ToArray())).ToArray()
            Return _bankCardNums
        End Get
        Set(value As String())
            _bankCardNums = value
        End Set
    End Property

    ''' <summary>
    ''' ObjectForScripting is assigned before NavigateToPage so the page can already call back into
    ''' this form while it loads.
    ''' </summary>
    Public Sub New(debtorId As Guid, processId As Guid, managerId As Guid, debtorBankCardId As Guid, isNewCard As Boolean, showRestrictedInfo As Boolean)
        InitializeComponent()
        webBrowserCard.ObjectForScripting = Me
        Me._cardIndexPath = PathHelper.DebtorCardPropsIndexPath
        Me._debtorId = debtorId
        Me._managerId = managerId
        Me._processId = processId
        Me._debtorBankCardId = debtorBankCardId
        Me._isNewCard = isNewCard
        Me._showRestrictedInfo = showRestrictedInfo
        NavigateToPage()
    End Sub

    Private Sub FormDebtorCardProps_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' An existing card keeps the title set in the designer.
        If (_isNewCard) Then
            Text = "Добавление банковской карты должника"
        End If
    End Sub

    Public Sub NavigateToPage()
        webBrowserCard.Navigate(New Uri(_cardIndexPath, UriKind.Absolute))
    End Sub

    '''<summary>
    ''' загрузка информации о юрлицах для таблицы адресов
    '''</summary>
    Public Function LoadContacts() As String Implements IExternalDebtorCard.LoadContacts
        ' Only contacts whose type is Company are returned, and each is mapped to a search result.
        ' With no matches the JSON is an empty array.
        Dim contactDS = ContactBO.GetNotPhysical(Guid.Empty)
        Dim consts = New List(Of Object)()
        For Each cont In contactDS.Contact
            If cont.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company) Then
                consts.Add(ContactMapper.CreateContactSearchResult(cont, False))
            End If
        Next
        Return JsonConvert.SerializeObject(consts)
    End Function

    ''' <summary>
    ''' Загрузка мер по счету
    ''' </summary>
    ''' <returns>Строка, содержащая набор мер</returns>
    Public Function LoadMeasures() As String Implements IExternalDebtorCard.LoadMeasures
        Return JsonConvert.SerializeObject(DebtorBankCardBO.GetMeasures())
    End Function

    ''' <summary>
    ''' Загрузка объекта банковской карты
    ''' </summary>
    Public Function GetDebtorCardExternal() As String Implements IExternalDebtorCard.GetDebtorCardExternal
        ' With no card id the page receives an empty string rather than a JSON object.
        If _debtorBankCardId = Guid.Empty Then
            Return String.Empty
        End If
        Dim cardDS = DebtorBankCardBO.GetById(_debtorBankCardId)
        ' Takes the first row without checking, so a missing card makes this index throw.
        Dim card As DebtorBankCardDS.DebtorBankCardRow = cardDS.DebtorBankCard(0)
        Dim dateOpCard As String
        Dim dateOpcardStatus As String

        ' Dates are formatted with the current culture's short date pattern, and null dates become
        ' empty strings.
        If Not card.IsNull("transfer_date") Then
            dateOpCard = card.transfer_date.ToShortDateString()
        Else
            dateOpCard = String.Empty
        End If

        If Not card.Isstatus_changed_dateNull() Then
            dateOpcardStatus = card.status_changed_date.ToShortDateString()
        Else
            dateOpcardStatus = String.Empty
        End If

        ' The JSON keys come from the anonymous type's member names, for example bank_name,
        ' dateOpCard and comments.
        Dim userObject = New With {card.bank_name, card.bank_address, card.account_num, card.card_num, card.card_exp_date, card.card_status, card.is_virtual, dateOpCard, dateOpcardStatus, card.comments}

        Dim serializer = New JavaScriptSerializer()
        Dim userJsonString = serializer.Serialize(userObject)
        Return userJsonString
    End Function

    ''' <summary>
    ''' Сохранение банковской карты 
    ''' </summary>
    Public Sub SaveDebtorCardExternal(data As String) Implements IExternalDebtorCard.SaveDebtorCardExternal
        ' Without rights the form only shows a warning and stays open, and nothing is stored.
        If Not _showRestrictedInfo Then
            Alert.Warning(Me, "Недостаточно прав")
            Return
        End If
        _savedJson = data
        Dim serializer = New JavaScriptSerializer()
        ' Deserialize(Of Object) returns a dictionary for a JSON object, and this dictionary is
        ' indexed by key with late binding here and in the helpers.
        Dim deserializedResult = serializer.Deserialize(Of Object)(data)

        If _isNewCard Then

            ' проверка на добавление уже существующей карты
            If Not String.IsNullOrEmpty(deserializedResult("cardNumber")) Then
                Dim cardNumber = deserializedResult("cardNumber").ToString()
                Dim cardGroup = New String((From ch In cardNumber Where Char.IsDigit(ch)).ToArray())
                If BankCardNums.Contains(cardGroup) Then

                    ' выводим подтверждение
                    Dim confirm = Alert.YesNo(Me, ("Банковская карта " & deserializedResult("cardNumber")) & " уже добавлена. Вы уверены, что хотите повторно добавить данную карту?")
                    If Not confirm Then
                        Return
                    End If
                End If
            End If

            Dim ds As New DebtorBankCardDS()
            Dim cardRow As DebtorBankCardDS.DebtorBankCardRow = DebtorBankCardBO.NewDebtorBankCardRow(ds)
            UpdateBakCardRow(cardRow, deserializedResult)
            ' UpdateBakCardRow never sets debtor_id, so it has to be set here before the row is
            ' added.
            cardRow.debtor_id = _debtorId
            ds.DebtorBankCard.AddDebtorBankCardRow(cardRow)

            ' The analytics event is sent only for virtual cards, and it is sent before the row is
            ' created.
            If cardRow.is_virtual Then
                Dim googleAnalicts = New GoogleAnalytics()
                Dim title As String = "Создание виртуальной карты."
                Dim eventType As String = "Click"
                Dim EventValue As String = "Создание виртуальной карты."
                googleAnalicts.SendAction(title, eventType, EventValue)
            End If

            DebtorBankCardBO.Create(ds)

            ' Сохраняем состояние
            ActionLogController.TrySaveDebtorBankCardInfoInDB(_processId, _managerId, ActionType.CreateRecord, cardRow, Nothing)
        Else
            Dim cardDS As DebtorBankCardDS = DebtorBankCardBO.GetById(_debtorBankCardId)
            Dim debtorBankCardOldRow = cardDS.DebtorBankCard.FirstOrDefault()
            If debtorBankCardOldRow Is Nothing Then
                Throw New Exception("Банковская карта не найдена!")
            End If
            ' The old values are copied into a detached row before editing. Without this copy the
            ' log would receive the same edited row as both new and old state.
            Dim debtorBankCardOldCopyRow = cardDS.DebtorBankCard.NewDebtorBankCardRow()
            debtorBankCardOldCopyRow.ItemArray = CType(debtorBankCardOldRow.ItemArray.Clone(), Object())

            UpdateBakCardRow(debtorBankCardOldRow, deserializedResult)
            DebtorBankCardBO.Update(cardDS)
            ActionLogController.TrySaveDebtorBankCardInfoInDB(_processId, _managerId, ActionType.EditRecord, debtorBankCardOldRow, debtorBankCardOldCopyRow)
        End If
        ' Runs for both create and edit. If it throws (closed status with no date), the card is
        ' already saved but the dialog does not close.
        UpdateContactStateByCard(deserializedResult)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Public Sub CloseDebtorCardExternal() Implements IExternalDebtorCard.CloseDebtorCardExternal
        Me.Close()
    End Sub

    ''' <summary>
    ''' The page-supplied id becomes the log message and its text is wrapped in an exception.
    ''' </summary>
    Public Sub LogError(id As String, message As String) Implements IExternalDebtorCard.LogError
        Log.Error(id, New Exception(message))
    End Sub

    ''' <summary>
    ''' Returns the same flag that SaveDebtorCardExternal checks before saving.
    ''' </summary>
    Public Function GetAccessGranted() As Boolean Implements IExternalDebtorCard.GetAccessGranted
        Return _showRestrictedInfo
    End Function

    ''' <summary>
    ''' Empty bankName, bankAddress or cardNumber keep the row's current values. Account number,
    ''' expiry, status, virtual flag and notes are always overwritten. Each key must be present in
    ''' the dictionary.
    ''' </summary>
    Private Sub UpdateBakCardRow(bankCardRow As DebtorBankCardDS.DebtorBankCardRow, cardInfo As Object)

        If Not cardInfo("bankName").Equals(String.Empty) Then
            bankCardRow.bank_name = CStr(cardInfo("bankName"))
        End If

        If Not cardInfo("bankAddress").Equals(String.Empty) Then
            bankCardRow.bank_address = CStr(cardInfo("bankAddress"))
        End If

        bankCardRow.account_num = CStr(cardInfo("bankAccount"))

        If Not cardInfo("cardNumber").Equals(String.Empty) Then
            bankCardRow.card_num = CStr(cardInfo("cardNumber"))
        End If

        bankCardRow.card_exp_date = CStr(cardInfo("cardValidDate"))
        bankCardRow.card_status = CByte(cardInfo("cardStatus"))
        bankCardRow.is_virtual = CBool(cardInfo("isCardVirtual"))

        ' The non-short-circuit And evaluates both sides. A transfer date is stored only when the
        ' card is marked given and a date is supplied, and otherwise it is cleared.
        If Not String.IsNullOrEmpty(CStr(cardInfo("cardGivenDate"))) And cardInfo("isCardGiven") Then
            bankCardRow.transfer_date = Convert.ToDateTime(cardInfo("cardGivenDate"))
        Else
            bankCardRow.Settransfer_dateNull()
        End If
        bankCardRow.comments = CStr(cardInfo("notes"))

        Dim statusChangedDate As DateTime = Nothing

        ' Status 0 always clears the status date, and OrElse then skips parsing. An unparseable
        ' date also clears it.
        If bankCardRow.card_status = 0 OrElse Not DateTime.TryParse(CStr(cardInfo("statusChangedDate")), statusChangedDate) Then
            bankCardRow.Setstatus_changed_dateNull()
        Else
            bankCardRow.status_changed_date = statusChangedDate
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the card status onto the debtor account record that has the same account number.
    ''' </summary>
    Private Sub UpdateContactStateByCard(cardInfo As Object)
        Dim accountNumer = CStr(cardInfo("bankAccount"))

        Dim status As CardStatus = CType(CInt(cardInfo("cardStatus")), CardStatus)

        Dim dsCard = DebtorBankCardBO.GetByAccountNumber(accountNumer, _debtorId)
        ' Zero or several cards with this account number leave the account untouched and
        ' _accountUpdated False.
        If dsCard.DebtorBankCard.Count <> 1 Then
            ' проверка только на случай если вдруг появись несколько карт, тогда не обновляем
            Return
        End If

        Dim recordDs = DeptorAccountBO.GetByAccount(accountNumer, _debtorId)

        Dim recordRow = recordDs.DeptorAccount.FirstOrDefault()


        If recordRow Is Nothing Then
            Return
        End If

        ' At most one flag ends up True, and statuses other than active, closed and blocked leave
        ' all three False. Both dates are cleared first so a date from a previous status does not
        ' remain.
        recordRow.is_active = status = CardStatus.active
        recordRow.is_close = status = CardStatus.closed
        recordRow.is_blocked = status = CardStatus.blocked
        recordRow.Setclose_dateNull()
        recordRow.Setblocked_dateNull()

        Dim statusChangedDate As DateTime = Nothing

        Dim parsedDate As Boolean = DateTime.TryParse(CStr(cardInfo("statusChangedDate")), statusChangedDate)

        ' A blocked date is optional and stays null when it cannot be parsed, while a closed
        ' status requires a date.
        If parsedDate AndAlso recordRow.is_blocked Then
            recordRow.blocked_date = statusChangedDate
        End If

        If recordRow.is_close Then
            If Not parsedDate Then
                Throw New Exception("Отсутствует дата закрытия карты")
            End If
            recordRow.close_date = statusChangedDate
        End If
        DeptorAccountBO.Update(recordDs)
        _accountUpdated = True
    End Sub

    ''' <summary>
    ''' Загрузка параметров контекстного поиска
    ''' </summary>
    Public Function GetSearchOptions() As String Implements IExternalDebtorCard.GetSearchOptions
        ' The license id serves as the search token. An empty token turns SearchAvailable off.
        Dim token As String = LicenseManager2.CurrentLicense.license_id

        ' SupportIsActive compares the stored support end with the local current time.
        Dim searchSettings As New SearchSettings With {
            .SearchUrl = $"{Settings.Instance.ALinkAnalytics}/rest/company",
            .Token = token,
            .SupportIsActive = WorkspaceState.MaxSupportDate >= DateTime.Now,
            .SearchAvailable = Not String.IsNullOrEmpty(token),
            .Version = Settings.Instance.PRODUCT_VERSION_FULL
        }
        Return JsonConvert.SerializeObject(searchSettings)
    End Function

    Public Sub OnCardStateChanged() Implements IExternalDebtorCard.OnCardStateChanged
        ' DirectCast throws if the current controller instance is not a MainController. The
        ' statistic is sent with no payload.
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FormDebtorBankCardCardStateChanged, Nothing)
    End Sub
End Class
End Namespace
