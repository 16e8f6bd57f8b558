' Connects an embedded browser page about a debtor's personal property to the desktop application.
' The page calls the public interface methods with JSON strings; each one deserializes its input,
' hands the work to the property controller, business objects or modal dialogs, and returns JSON,
' a flag or an empty string. Two fields carry state between calls, so their order matters.
' `transaction` holds the account rows linked to an item, loaded by AskAboutDeleteItem or
' GetTransactionForPPItem, and is read later by UpdateIsSaleObject, UpdateInfoAboutSale and
' CreateIncomeForIG. `_attacedFilesId`, set by GetAttachedFiles, picks the attachment folder that
' the file, print and expenses-claim calls work on.
Imports System.Drawing.Printing
Imports System.IO
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces
Imports GARTARO.Data.CS.BankruptcyEstate.ReasonForObjectExclusion
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.ItemListCreditorClaim.Controllers
Imports GARTARO.Data.CS.SearchResult
Imports GARTARO.PersonalProperty.Core
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
Imports OBVEVO.Domain.Search
Imports OBVEVO.UIBase


Namespace Collections
Public Class PersonalItemPage
    Inherits CreditorClaims.BrowserContentView
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem
    Implements OBVEVO.WebForms.IUserPermissionChecker
    ''' <summary>
    ''' Created once in the constructor and bound to the global connection and current user id.
    ''' Every item and group read or write goes through it.
    ''' </summary>
    Private _controller As IPersonalPropertyController
    Private _logger As ILog
    ''' <summary>
    ''' Id of the item whose attachment folder is current. Only GetAttachedFiles sets it. Guid.Empty
    ''' stands for an item that is not saved yet; its files collect under the empty Guid's folder
    ''' name until MoveAttachedFiles renames that folder after the item is created.
    ''' </summary>
    Private _attacedFilesId As Guid
    ''' <summary>
    ''' Account transaction rows linked to the item last examined. Later calls rely on it still
    ''' describing the same item, and each of them first checks that it is an AccountDS.
    ''' </summary>
    Private transaction As OBVEVO.Data.AccountDS

    ''' <summary>
    ''' Recomputed on every read from AMAState.ManProcId, so the attachment root follows whichever
    ''' procedure is current. It is a fixed subfolder under the procedure's storage folder.
    ''' </summary>
    Private ReadOnly Property _commonFolderPath As String
        Get
            Return System.IO.Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(AMAState.ManProcId), "Имущество гражданина")
        End Get
    End Property

    ''' <summary>
    ''' Folder of the current item. For id X it is the common folder plus X.ToString(), Guid's
    ''' lowercase hyphenated form. CheckPinnedFiles builds the same path from its raw string, so the
    ''' two match only when the page passes ids in that form.
    ''' </summary>
    Private ReadOnly Property GetAttacedFilesPath As String
        Get
            Return System.IO.Path.Combine(_commonFolderPath, _attacedFilesId.ToString())
        End Get
    End Property

    ''' <summary>
    ''' Backs the base class logger with the field filled in the constructor, so base and page log
    ''' through the same ILog.
    ''' </summary>
    Protected Overrides Property _log As ILog
        Get
            Return _logger
        End Get
        Set
            _logger = Value
        End Set
    End Property

#Region "Fields"

    ''' <summary>
    ''' The image chosen in PrintAttachedFile. It is kept in a field because the PrintPage event
    ''' handler has no other way to learn which file to draw.
    ''' </summary>
    Private PictureToPrint As FileInfo

#End Region

#Region "Constructors"

    Public Sub New()
        ' The logger must be assigned before anything else here can fail and try to log.
        _log = LogManager.GetLogger(GetType(PersonalItemPage))
        ' No linked transactions are known until the page asks about a specific item.
        transaction = Nothing
        IsShowInstruction = True
        ' The connection and user are captured at construction. A user change later does not reach
        ' this controller.
        _controller = New PersonalPropertyController(OBVEVO.Data.DB.g_Connection, CreditorClaims.WorkspaceState.CurrentUser.Id)
    End Sub

#End Region

    ''' <summary>
    ''' The getter always returns the shared PersonalItemControllerInstance and ignores whatever the
    ''' setter stored in the base class.
    ''' </summary>
    Public Overrides Property Controller As OBVEVO.UIBase.IController
        Get
            Return CreditorClaims.PersonalItemController.PersonalItemControllerInstance
        End Get
        Set(value As OBVEVO.UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Typed view of Controller, used for document printing, Excel export, procedure names and the
    ''' print-visibility check.
    ''' </summary>
    Private ReadOnly Property PersonalItemController As CreditorClaims.PersonalItemController
        Get
            Return CType(Controller, CreditorClaims.PersonalItemController)
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh ContentViewState2 around this page on every read; nothing is cached.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As CreditorClaims.GridViewState
        Get
            Return New CreditorClaims.ContentViewState2(Me)
        End Get
    End Property

    ''' <summary>
    ''' Reinterprets the base State as ContentViewState2. The cast throws if State holds a different
    ''' GridViewState type.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As CreditorClaims.GridViewState
        Get
            Return CType(State, CreditorClaims.ContentViewState2)
        End Get
    End Property

    ''' <summary>
    ''' The refresh flag is not used; the browser navigates to the personal property section page on
    ''' every load. Script errors are left visible, and the context menu handler is attached after
    ''' navigation starts.
    ''' </summary>
    Public Overrides Sub LoadView(refresh As Boolean)
        _browser.ScriptErrorsSuppressed = False
        _browser.Visible = True
        _browser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.PersonalPropertySection)
        MyBase.AttachContextMenuHandler()
    End Sub

    ''' <summary>
    ''' Creates an item from the page's JSON and returns the stored item as JSON. After saving, it
    ''' moves any attachments, records statistics and may offer to register sale income. Groups
    ''' other than accounts receivable read ItemInfo as PersonalPropertySale; receivables read it as
    ''' DebtorsDebtItem.
    ''' </summary>
    Public Function AddNewPersonalPropertyItem(json As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.AddNewPersonalPropertyItem
        Dim manProcId = AMAState.ManProcId
        Dim itm = _controller.AddNewItem(manProcId, json)
        ' Runs after AddNewItem because it needs the new ItemId, and before serialization so the
        ' returned JSON carries the updated HasPinnedFile.
        MoveAttachedFiles(itm)
        SaveDatamartStatistic(itm)
        Dim title = String.Empty
        Dim comment = String.Empty
        ' Drops any rows left from an item examined earlier. Otherwise CreateIncomeForIG's guard
        ' would see them and skip the income prompt for this new item.
        transaction = Nothing
        If (itm.IsExcluded) Then CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.ObjectIsExcludedFromKM, Nothing)
        If itm.GroupId <> PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP Then
            Dim propertyItem As PersonalPropertySale = JsonConvert.DeserializeObject(Of PersonalPropertySale)(itm.ItemInfo)
            Dim hasMortgage = False
            ' A mortgagee counts as present when its name is non-empty. The flag is passed on to
            ' the income record.
            If Not String.IsNullOrEmpty(propertyItem.MortgageeItem.Name) Then hasMortgage = True
            If propertyItem.IsSold Then
                ' Sold shares get an empty title; only the comment describes the contract.
                If itm.GroupId = PersonalPropertyGroupsHelper.SHARES_GROUP Then
                    title = String.Empty
                ElseIf itm.GroupId = PersonalPropertyGroupsHelper.OTHER_SECURITIES_GROUP Then
                    If Not String.IsNullOrEmpty(itm.Name) Then title = itm.Name
                    Dim secList = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(itm.ItemInfo)
                    If secList.ContainsKey("person_released_security") Then
                        If Not String.IsNullOrEmpty(secList("person_released_security")) Then
                            If Not String.IsNullOrEmpty(itm.Name) Then title &= " "
                            title += secList("person_released_security")
                        End If
                    End If
                    ' Comment example: document number "12" and sale date field "D" give "договор
                    ' № 12 от D". When there is no number, the comment starts with "от D".
                    If Not String.IsNullOrEmpty(propertyItem.DocumentNumber) Then comment &= "договор № " & propertyItem.DocumentNumber
                    If secList.ContainsKey("object_sale_date_dogovor") AndAlso Not String.IsNullOrEmpty(secList("object_sale_date_dogovor")) Then
                        If Not String.IsNullOrEmpty(comment) Then comment &= " "
                        comment += "от " + secList("object_sale_date_dogovor")
                    End If
                Else
                    ' For other goods, the sale date stored in ItemInfo wins; DocumentDate is used
                    ' only when that key is missing or empty.
                    If Not String.IsNullOrEmpty(itm.Name) Then title = itm.Name
                    If Not String.IsNullOrEmpty(propertyItem.DocumentNumber) Then comment &= "договор № " & propertyItem.DocumentNumber
                    Dim saleObjectInfo = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(itm.ItemInfo)
                    If saleObjectInfo.ContainsKey("object_sale_date_dogovor") AndAlso Not String.IsNullOrEmpty(saleObjectInfo("object_sale_date_dogovor")) Then
                        If Not String.IsNullOrEmpty(comment) Then comment &= " "
                        comment += "от " + saleObjectInfo("object_sale_date_dogovor")
                    ElseIf Not String.IsNullOrEmpty(propertyItem.DocumentDate) Then
                        If Not String.IsNullOrEmpty(comment) Then comment &= " "
                        comment &= "от " & propertyItem.DocumentDate
                    End If
                End If
                ' Income is only offered here. CreateIncomeForIG can still exit on an empty or
                ' zero amount or when the user declines.
                CreateIncomeForIG(propertyItem.SaleAmount, itm.ItemId.ToString(), hasMortgage, title, comment)
            End If
            ' Sent whether or not the item was sold.
            If propertyItem.OwnedByMortgagee Then
                CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.FormPersonalItemPropsObjectLeftToMorgagee, Nothing)
            End If
        Else
            Dim propertyItem As DebtorsDebtItem = JsonConvert.DeserializeObject(Of DebtorsDebtItem)(itm.ItemInfo)
            Dim hasMortgage = False
            If Not String.IsNullOrEmpty(propertyItem.MortgageeItem.Name) Then hasMortgage = True
            If propertyItem.AccountsReceivableStatus = AccountsReceivableStatuses.Sold Then
                ' Receivable title example: fixed prefix plus Name "LLC Z" gives "Дебиторская
                ' задолженность LLC Z". The comment is built the same way as for goods, but only
                ' from DocumentDate.
                title = "Дебиторская задолженность"
                If Not String.IsNullOrEmpty(itm.Name) Then title &= " " & itm.Name
                If Not String.IsNullOrEmpty(propertyItem.DocumentNumber) Then comment &= "договор № " & propertyItem.DocumentNumber
                If Not String.IsNullOrEmpty(propertyItem.DocumentDate) Then
                    If Not String.IsNullOrEmpty(comment) Then comment &= " "
                    comment &= "от " & propertyItem.DocumentDate
                End If

                CreateIncomeForIG(propertyItem.SaleAmount, itm.ItemId.ToString(), hasMortgage, title, comment)
            End If
            ' The operated and not-included statistics are sent independently of each other and of
            ' the sale branch.
            If propertyItem.AccountsReceivableStatus = AccountsReceivableStatuses.Operated Then
                CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.PP_dz_operated, Nothing)
            End If
            If propertyItem.NotIncluded Then
                CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.ObjectNotIncludedInKM, Nothing)
            End If
        End If
        ' The analytics event is sent last, once the item and its side records exist.
        SendAddNewIgPersonalItemEvent()
        Return JsonConvert.SerializeObject(itm)
    End Function

    ''' <summary>
    ''' Always records item creation. It records a second statistic only when ItemInfo has a
    ''' "mortgagee" object whose ClaimId is non-empty, meaning the mortgagee has a claim attached.
    ''' </summary>
    Private Sub SaveDatamartStatistic(item As PersonalPropertyItem)
        Dim dmUtils As ManagerProcedureForms.MainController = CType(AMABaseController.Instance, ManagerProcedureForms.MainController)
        dmUtils.DoSendStatisticToDatamart(DMStatisticSections.CreatePersonalItem, Nothing)
        Dim itemInfo = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(item.ItemInfo)
        If itemInfo.ContainsKey("mortgagee") Then
            ' The dictionary holds the nested object as a Json.NET token. ToString turns it back
            ' into JSON text so it can be read as a Mortgagee.
            Dim mortgagee = JsonConvert.DeserializeObject(Of Mortgagee)(itemInfo("mortgagee").ToString())
            If Not String.IsNullOrEmpty(mortgagee.ClaimId) Then
                dmUtils.DoSendStatisticToDatamart(DMStatisticSections.CreatePersonalItemWithMortgagee, Nothing) ' объекты, принадлежащие заложнедержателям, для которых указано требование
            End If
        End If
    End Sub

    ''' <summary>
    ''' The analytics senders catch and log every exception, so a failed event never interrupts the
    ''' add, delete or file action that triggered it. The label includes the procedure type from
    ''' GetProcedureType.
    ''' </summary>
    Private Sub SendAddNewIgPersonalItemEvent()
        Try
            Dim label = String.Format("Новый объект ИГ в {0}", GetProcedureType())
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Добавить новый объект ИГ", label)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправке события о создании нового объекта ИГ: {0}", ex)
        End Try
    End Sub

    Private Sub SendDeleteIgPersonalItemEvent()
        Try
            Dim label = String.Format("Удаление объекта ИГ в {0}", GetProcedureType())
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Удалить объект ИГ", label)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправке события об удалении объекта ИГ: {0}", ex)
        End Try
    End Sub

    Private Sub SendAddFileEvent()
        Try
            Dim label = String.Format("Добавление файла к объекту ИГ в {0}", GetProcedureType())
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Добавить файл к объекту ИГ", label)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправке события о добавлении файла к объекту ИГ: {0}", ex)
        End Try
    End Sub

    Private Sub SendRemovePinnedFileEvent()
        Try
            Dim label = String.Format("Удаление файла из объекта ИГ в {0}", GetProcedureType())
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Удалить файл из объекта ИГ", label)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправке события об удалении файла у объекта ИГ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the items of the current procedure only.
    ''' </summary>
    Public Function GetPersonalPropertyList() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetPersonalPropertyList
        Return JsonConvert.SerializeObject(_controller.GetPersonalPropertyList(AMAState.ManProcId))
    End Function

    ''' <summary>
    ''' Returns the controller's update result. The previous version is optional: when it is empty
    ''' or fails to parse, Nothing is passed and the failure is only logged, so the update still
    ''' proceeds.
    ''' </summary>
    Public Function UpdatePersonalPropertyItem(json As String, Optional lastIgPersonalItem As String = "") As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.UpdatePersonalPropertyItem
        Dim itm = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(json)
        Dim oldItem As PersonalPropertyItem = Nothing
        Try
            If Not String.IsNullOrEmpty(lastIgPersonalItem) Then
                oldItem = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(lastIgPersonalItem)
            End If
        Catch ex As Exception
            oldItem = Nothing
            _log.Error("Произошла ошибка при десериализации старого объекта ИГ", ex)
        End Try

        ' Only statistics are sent here; unlike adding, updating never offers sale income.
        If itm.GroupId <> PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP Then
            Dim propertyItem As PersonalPropertySale = JsonConvert.DeserializeObject(Of PersonalPropertySale)(itm.ItemInfo)
            If propertyItem.OwnedByMortgagee Then
                CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.FormPersonalItemPropsObjectLeftToMorgagee, Nothing)
            End If
        Else
            Dim propertyItem As DebtorsDebtItem = JsonConvert.DeserializeObject(Of DebtorsDebtItem)(itm.ItemInfo)
            If propertyItem.AccountsReceivableStatus = AccountsReceivableStatuses.Operated Then
                CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.PP_dz_operated, Nothing)
            End If
        End If
        Return _controller.UpdatePersonalPropertyItem(itm, oldItem)
    End Function

    ''' <summary>
    ''' Offers to register the sale price as income. It exits silently on an empty amount, when
    ''' `transaction` already holds linked rows (so one sale does not get two incomes), or on a zero
    ''' amount. Example: "0" stops here; "1500" reaches the prompt.
    ''' </summary>
    Public Sub CreateIncomeForIG(ByVal saleAmount As String, ByVal itemId As String, ByVal hasMortgage As Boolean, ByVal title As String, ByVal comment As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.CreateIncomeForIG

        If String.IsNullOrEmpty(saleAmount) Then Exit Sub
        If transaction IsNot Nothing AndAlso
           transaction.AccountTransaction.Count > 0 Then Exit Sub

        Dim totalPrice As Double = Convert.ToDouble(saleAmount)
        If totalPrice = 0 Then Exit Sub

        If Common.Alert.YesNo(Nothing, "Зарегистрировать доход от продажи объекта?") Then
            CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.KMSoldCreateIncome, Nothing)
            Dim bridge As New CreditorClaims.SaleObjectKmBridge()
            ' itemId must be a Guid string, because New Guid throws on anything else. The item is
            ' recorded as the source of the new transaction.
            bridge.AddTransactionForObjectKM(
                AMAState.ManProcId, AMAState.DebtorID,
                New Guid(itemId), False,
                "Поступление от реализации имущества Должника",
                title, comment, totalPrice, hasMortgage)

        End If
    End Sub

    ''' <summary>
    ''' Loads the item's linked transactions into the shared field, then asks for confirmation. With
    ''' no rows it shows a plain yes/no prompt. With rows it shows a custom dialog: Cancel returns
    ''' False, Button2 deletes every linked row and returns True, and any other result keeps the
    ''' rows and returns True. The actual item deletion is left to the caller.
    ''' </summary>
    Public Function AskAboutDeleteItem(json As String) As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.AskAboutDeleteItem
        Dim itm = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(json)
        Dim transactionId = itm.ItemId

        transaction = AccountTransactionBO.GetRecordForItemId(transactionId, Nothing)

        ' Anything other than an AccountDS, such as Nothing, falls through to the plain
        ' confirmation at the end.
        If TypeOf transaction Is AccountDS Then
            If transaction.AccountTransaction.Count = 0 Then
                If Common.Alert.YesNo(Nothing, "Вы уверены, что хотите удалить запись?") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Dim messageText = String.Empty
                Dim button1 = String.Empty
                Dim button2 = String.Empty
                ' Starting height; both branches below replace it, with 408 for one income and 450
                ' for several records.
                Dim messageHeight = 468
                If transaction.AccountTransaction.Count = 1 Then
                    messageText = String.Format("Вы действительно хотите удалить объект {0}? {1}У данного объекта есть связанный доход", itm.Name, vbNewLine)
                    button1 = "Удалить объект"
                    button2 = "Удалить объект и доход"
                    messageHeight = 408
                Else
                    messageText = String.Format("Вы действительно хотите удалить объект {0}? {1}У данного объекта есть связанные записи", itm.Name, vbNewLine)
                    button1 = "Удалить только объект"
                    button2 = "Удалить объект и записи"
                    messageHeight = 450
                End If

                Dim messageBox As New OBVEVO.Common.FormCustomDialog("Помощник арбитражного управляющего", messageText, button1, button2, System.Drawing.SystemIcons.Question, messageHeight, 0, True, True)
                messageBox.ShowDialog()
                If messageBox.CustomDialogResult = Common.FormCustomDialog.CustomDialogResults.Cancel Then Return False
                If messageBox.CustomDialogResult = Common.FormCustomDialog.CustomDialogResults.Button2 Then
                    Dim idsForDelete As New List(Of Guid)
                    ' Gathers the ids of all linked rows so they are removed in one Delete call
                    ' before the item itself is deleted.
                    For Each transactionRow As AccountDS.AccountTransactionRow In transaction.AccountTransaction
                        idsForDelete.Add(transactionRow.transaction_id)
                    Next
                    AccountTransactionBO.Delete(idsForDelete, Nothing)
                End If
                Return True
            End If
        Else
            If Common.Alert.YesNo(Nothing, "Вы уверены, что хотите удалить запись?") Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The delete event is sent before deletion, whatever the outcome. The attachment folder is
    ''' removed only when the controller reports success. Exceptions are logged and turn into False.
    ''' </summary>
    Public Function DeletePersonalPropertyItem(json As String) As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.DeletePersonalPropertyItem
        Try
            Dim ppItem = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(json)
            SendDeleteIgPersonalItemEvent()
            If _controller.DeletePersonalPropertyItem(ppItem) Then
                GARTARO.Data.CS.AttachedFile.AttachedFileHelper.TryDeleteFolder(GARTARO.Data.CS.AttachedFile.AttachedFileHelper.GetCurrentFilesPath(ppItem.ManProcId, ppItem.ItemId, GARTARO.Data.CS.AttachedFile.AttachedFilePath.PersonalItem), AMAState.MainForm)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при удалении объекта имущества гражданина: {0}", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Converts the item's linked transactions into page models and also leaves them in
    ''' `transaction` for later sale-update calls. An empty string or Guid.Empty returns "" without
    ''' querying. A malformed id throws inside the Try and also yields "".
    ''' </summary>
    Public Function GetTransactionForPPItem(itemId As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetTransactionForPPItem
        Try
            If String.IsNullOrEmpty(itemId) Then Return String.Empty
            Dim id = New Guid(itemId)
            If id = Guid.Empty Then Return String.Empty
            transaction = AccountTransactionBO.GetRecordForItemId(id, Nothing)
            Dim transactions = New List(Of AccountTransactionForPPModel)
            For Each transactionRow As AccountDS.AccountTransactionRow In transaction.AccountTransaction
                Dim transactionForPP = New AccountTransactionForPPModel()
                transactionForPP.TransactionId = transactionRow.transaction_id
                transactionForPP.TransactionType = transactionRow.transaction_type
                ' Transfer rows are always marked as not on the main account. Other rows count as
                ' main only when their account exists and belongs to the main or deposit group; a
                ' missing account gives False.
                If transactionRow.transaction_type = DBCommon.AccountingTypeEnum.Transfer Then
                    transactionForPP.TransactionTypetext = "Перенос задатка"
                    transactionForPP.IsAccountMain = False
                Else
                    transactionForPP.TransactionTypetext = "Доход"

                    Dim accounts = AccountBO.GetById(transactionRow.account_id)
                    If accounts.Account.Count = 0 Then
                        transactionForPP.IsAccountMain = False
                    Else
                        If accounts.Account(0).account_group = DBCommon.AccountGroupEnum.MainAccount OrElse
                           accounts.Account(0).account_group = DBCommon.AccountGroupEnum.DepositAccount Then

                            transactionForPP.IsAccountMain = True
                        Else
                            transactionForPP.IsAccountMain = False
                        End If
                    End If
                End If
                transactions.Add(transactionForPP)

            Next

            Return JsonConvert.SerializeObject(transactions)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении записей из денежных операций для объекта имущества гражданина: {0}", ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Opens the transaction form for the row the page picked, using its ids and type. The form
    ''' runs modally and nothing is returned to the page.
    ''' </summary>
    Public Sub OpenEntryProperties(json As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.OpenEntryProperties
        Dim itemInfo = JsonConvert.DeserializeObject(Of AccountTransactionForPPModel)(json)
        Dim operationForm As CreditorClaims.AccountTransactionForm
        Dim manProcId As Guid = AMAState.ManProcId
        Dim accountDS As AccountDS = Nothing
        Dim transactionId As Guid = itemInfo.TransactionId
        Dim accountId As Guid = itemInfo.AccountId
        Dim transactionType As Integer = itemInfo.TransactionType
        operationForm = New CreditorClaims.AccountTransactionForm(manProcId,
                transactionId, accountId, transactionType,
                False, False, False,
                False, Nothing, Nothing, True,
                accountDS, Nothing, Guid.Empty, False)
        operationForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Returns the edited reason only when the dialog closes with OK; any other result gives back
    ''' the original text unchanged.
    ''' </summary>
    Public Function OpenReasonForExcluded(reason As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.OpenReasonForExcluded
        CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.ReasonExcludedFromKM, Nothing)
        Dim form = New FormReasonForObjectExclusion(reason, AMAState.ManProcId)
        If form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Return form.ReasonForExclusion
        End If
        Return reason
    End Function

    ''' <summary>
    ''' Called when the page changes the sale state. It works on the rows loaded earlier into
    ''' `transaction`. It returns True when there is nothing to clean up or the user agreed to
    ''' delete the linked rows, and False when rows exist and the user refused.
    ''' </summary>
    Public Function UpdateIsSaleObject() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.UpdateIsSaleObject
        If Not TypeOf transaction Is AccountDS Then Return True
        If transaction.AccountTransaction.Count > 0 Then
            Dim messageText = String.Empty
            If transaction.AccountTransaction.Count = 1 Then
                messageText = "У данного объекта есть связанный доход" & vbNewLine &
                              "Удалить доход от продажи объекта?"
            Else
                messageText = "У данного объекта есть связанные записи" & vbNewLine &
                              "Удалить записи о продаже объекта?"
            End If
            If Common.Alert.YesNo(Me, messageText) Then
                Dim idsForDelete As New List(Of Guid)
                For Each transactionRow As AccountDS.AccountTransactionRow In transaction.AccountTransaction
                    idsForDelete.Add(transactionRow.transaction_id)
                Next
                AccountTransactionBO.Delete(idsForDelete, Nothing)
                Return True
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Uses the rows loaded earlier. It does nothing unless at least one exists. Empty prices count
    ''' as 0, and equal prices stop here; for example "100" and "100" make no change. With one row,
    ''' after confirmation, that row's amount is set from the value parsed from `price` and saved.
    ''' With several rows it only shows a message, and an Ignore result opens the accounting
    ''' summary.
    ''' </summary>
    Public Sub UpdateInfoAboutSale(ByVal isSaleObject As Boolean, isSaleObjectChanged As Boolean, ByVal price As String, ByVal newPrice As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.UpdateInfoAboutSale
        If Not TypeOf transaction Is AccountDS OrElse transaction.AccountTransaction.Count <= 0 Then Exit Sub

        Dim totalPrice As Double = 0
        Dim newTotalPrice As Double = 0
        If Not String.IsNullOrEmpty(price) Then
            totalPrice = Convert.ToDouble(price)
        End If
        If Not String.IsNullOrEmpty(newPrice) Then
            newTotalPrice = Convert.ToDouble(newPrice)
        End If

        If newTotalPrice = totalPrice Then Exit Sub

        If transaction.AccountTransaction.Count = 1 Then
            If Common.Alert.OkCancelInfo(Me, "Вы изменили Цену продажи объекта" & vbNewLine &
                                         "В связанный доход будут внесены изменения") Then

                transaction.AccountTransaction(0).amount = CType(totalPrice, Decimal)
                AccountTransactionBO.Update(transaction)
            End If
        ElseIf transaction.AccountTransaction.Count > 1 Then
            Dim linkForm As Form = New OBVEVO.Common.FormMessageboxWithLink()
            linkForm.ShowDialog()
            If linkForm.DialogResult = DialogResult.Ignore Then
                CType(AMABaseController.Instance, ManagerProcedureForms.MainController).ShowAccountingSummarySection()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the Title of the posted group is used; the controller creates the group and returns it.
    ''' </summary>
    Public Function AddNewGroup(json As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.AddNewGroup
        Dim pm = JsonConvert.DeserializeObject(Of PersonalPropertyGroup)(json)
        Return JsonConvert.SerializeObject(_controller.AddNewGroup(pm.Title))
    End Function

    Public Function GetPersonalPropertyGroups() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetPersonalPropertyGroups
        Return JsonConvert.SerializeObject(_controller.GetPersonalPropertyGroups())
    End Function

    Public Function GetMortgageeClaims() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetMortgageeClaims
        Return JsonConvert.SerializeObject(DataUtils.GetCreditorClaimForPersonalItem(AMAState.ManProcId))
    End Function

    ''' <summary>
    ''' On a malformed id or lookup failure the error is logged and an empty CreditorInfo, with all
    ''' properties null, is still returned as JSON. Only the first matching registry row is used.
    ''' </summary>
    Public Function GetCreditorInfo(creditorId As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetCreditorInfo
        Dim pm = New CreditorInfo()
        Try
            Dim creditorRegistryDs = New CreditorRegistryDS()
            CreditorRegistryBO.GetById(Guid.Parse(creditorId), creditorRegistryDs, Nothing)
            If creditorRegistryDs.CreditorRegistry.Count > 0 Then
                pm.Name = creditorRegistryDs.CreditorRegistry(0)._name
                pm.Inn = creditorRegistryDs.CreditorRegistry(0)._inn
                pm.PostIndex = creditorRegistryDs.CreditorRegistry(0)._post_index
                pm.Region = creditorRegistryDs.CreditorRegistry(0)._region1
                pm.City = creditorRegistryDs.CreditorRegistry(0)._city
                pm.Address = creditorRegistryDs.CreditorRegistry(0)._a_address
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных о кредиторе-залогодержателе: {0}", ex)
        End Try
        Return JsonConvert.SerializeObject(pm)
    End Function

    Public Overrides Function GetViewContent() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Fixed name that identifies this view to the base class.
    ''' </summary>
    Public Overrides Function GetViewName() As String
        Return "SPersonalItem"
    End Function

    Public Sub PrintDocument(content As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.PrintDocument
        PersonalItemController.ShowDocumentDialog(content)
    End Sub

    Public Sub ExportToExcel(html As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.ExportToExcel
        PersonalItemController.OpenHtmlInExcel(html)
    End Sub

    ''' <summary>
    ''' Uses the procedure's short name when a procedure is selected; otherwise it returns the fixed
    ''' "РД".
    ''' </summary>
    Public Function GetProcedureType() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetProcedureType
        If AMAState.ProcedureID <> Guid.Empty Then
            Return PersonalItemController.GetProcedureShortName(AMAState.ProcedureID)
        End If
        Return "РД"
    End Function

    ''' <summary>
    ''' Visibility depends only on the manager procedure type check in PersonalItemController.
    ''' </summary>
    Public Function IsVisiblePrintDocument() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.IsVisiblePrintDocument
        Return PersonalItemController.IsManagerProcedureOfType()
    End Function

    ''' <summary>
    ''' Lets the page write its failed AJAX calls into the desktop log.
    ''' </summary>
    Public Sub LogAjaxError(message As String, errorJson As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.LogAjaxError
        _log.ErrorFormat("{0}, errorJson: {1}", message, errorJson)
    End Sub

    ''' <summary>
    ''' Orders the debtor's accounts before mapping them. Rows with account_type 1 sort by the key
    ''' "1". Other rows sort by bank name with quotes and parentheses removed. Example: "\"Bank\"
    ''' (branch)" splits into "Bank", " " and "branch", which join and trim to "Bank branch".
    ''' </summary>
    Public Function GetDeptorAccounts() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetDeptorAccounts
        Dim data = DeptorAccountBO.GetByDeptorId(AMAState.DebtorID)

        Dim filterType() = New String() {"""", "(", ")"}
        Dim sortedData = data.DeptorAccount.OrderBy(Function(row)
                                                        If row.account_type = 1 Then
                                                            Return row.account_type.ToString()
                                                        End If
                                                        Return String.Join("", row.bank_fullname.Split(filterType, StringSplitOptions.RemoveEmptyEntries)).Trim()
                                                    End Function)
        Dim result = sortedData.Select(AddressOf DebtorAccountHelper.GetDebtorBankAccount)
        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' Returns the new bank account as JSON when the form closes with OK, otherwise an empty
    ''' string.
    ''' </summary>
    Public Function OpenAddingAccountForm() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.OpenAddingAccountForm
        Dim data = DeptorAccountBO.GetByDeptorId(AMAState.DebtorID)
        Dim bridge = New ManagerProcedureForms.DebtorAccountBridge()
        Dim result = String.Empty

        Dim formDebtorAccount = New FormDebtorAccount(CreditorClaims.LicenseManager2.CurrentLicense.license_id, CreditorClaims.WorkspaceState.MaxSupportDate, bridge,
                                                      data, AMAState.ManProcId, AMAState.DebtorID, CreditorClaims.WorkspaceState.CurrentUser.Id, False, False, False)
        If (formDebtorAccount.ShowDialog() = DialogResult.OK) Then
            result = JsonConvert.SerializeObject(formDebtorAccount.DebtorBankAccount)
        End If
        Return result
    End Function

    Public Function GetBanks() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetBanks
        ' Reads the non-physical contacts, keeps only those whose type is Bank, and maps each to a
        ' search result.
        Dim data = ContactBO.GetNotPhysical(Guid.Empty).Contact
        Dim bankList = data.Where(Function(contact) contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank)).Select(AddressOf CreditorClaims.ContactMapper.CreateBankSearchResult)
        Return JsonConvert.SerializeObject(bankList)
    End Function

    ''' <summary>
    ''' Runs the search with the flag set to True first. Example: when it finds 4 contacts, fewer
    ''' than 10, the results of the same search with the flag set to False are merged in.
    ''' </summary>
    Public Function GetContacts(searchText As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetContacts
        Dim data = ContactBO.FindContactByString(searchText, True)
        If data.Contact.Count < 10 Then
            data.Merge(ContactBO.FindContactByString(searchText, False))
        End If
        Return SearchResultMapper.GetJsonResults(data)
    End Function

    ''' <summary>
    ''' A missing license only switches search off and leaves the other settings filled. Any other
    ''' failure returns settings with empty token and URL and everything disabled, so the page
    ''' always gets valid JSON.
    ''' </summary>
    Public Function GetSearchOptions() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetSearchOptions
        Try
            Dim token = String.Empty
            Dim searchAvailable = True
            Try
                token = CreditorClaims.LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                searchAvailable = False
            End Try

            Dim staticLinkPath = String.Format("{0}/rest/company", Common.Settings.Instance.ALinkAnalytics)

            ' Support counts as active while the maximum support date has not passed.
            Dim isSupportActivePath = CreditorClaims.WorkspaceState.MaxSupportDate >= Date.Now

            Return JsonConvert.SerializeObject(New SearchSettings() With {
                                                   .Token = token,
                                                   .SearchUrl = staticLinkPath,
                                                   .SupportIsActive = isSupportActivePath,
                                                   .SearchAvailable = searchAvailable,
                                                   .Version = Common.Settings.Instance.PRODUCT_VERSION_FULL
                                               })
        Catch ex As Exception
            Return JsonConvert.SerializeObject(New SearchSettings() With {
                                                   .Token = String.Empty,
                                                   .SearchUrl = String.Empty,
                                                   .SupportIsActive = False,
                                                   .SearchAvailable = False,
                                                   .Version = Common.Settings.Instance.PRODUCT_VERSION_FULL
                                               })
        End Try
    End Function

    ''' <summary>
    ''' Uses `_attacedFilesId` as the item id, so it reflects the item most recently opened through
    ''' GetAttachedFiles. Any failure gives an empty string.
    ''' </summary>
    Public Function GetExpensesClaimList() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetExpensesClaimList
        Try
            Return JsonConvert.SerializeObject(ExpensesForSecuringCollateralPropertyController.GetInfoClaimPaidByClaimList(
                                               ExpensesForSecuringCollateralPropertyController.GetClaimListByItemId(_attacedFilesId)))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function CheckAvailableForThisProcedure() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.CheckAvailableForThisProcedure
        Try
            Return JsonConvert.SerializeObject(ItemListCreditorClaimController.CheckAvailableForThisProcedure(AMAState.ProcedureID))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Opens the expenses form for the current item, again identified by `_attacedFilesId`. The
    ''' license id stays empty when no license is loaded. A Nothing result or an exception gives an
    ''' empty string; exceptions are also logged.
    ''' </summary>
    Public Function OpenFormExpensesClaim(json As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.OpenFormExpensesClaim
        Try
            Dim infoForClaimPaidModel = JsonConvert.DeserializeObject(Of InfoForClaimPaidModel)(json)
            Dim myPropertyForm = New CreditorClaims.CurrentClaimProvider()
            Dim licenseId As String = String.Empty
            If CreditorClaims.LicenseManager2.CurrentLicense IsNot Nothing Then licenseId = CreditorClaims.LicenseManager2.CurrentLicense.license_id
            Dim maxSupportDate = CreditorClaims.WorkspaceState.MaxSupportDate
            Dim debtorAccountForm = New ManagerProcedureForms.DebtorAccountBridge()
            Dim modelResult = ExpensesForSecuringCollateralPropertyController.OpenFormExpensesForSecuringCollateralProperty(AMAState.ManProcId, _attacedFilesId, infoForClaimPaidModel,
                                                                                                             CType(myPropertyForm,
                                                                                                             IExpensesForSecuringCollateralProperty),
                                                                                                             licenseId, maxSupportDate,
                                                                                                             CType(debtorAccountForm, IDebtorAccountBridge),
                                                                                                             AMAState.DebtorID, CreditorClaims.WorkspaceState.CurrentUser.Id, Me)
            If modelResult Is Nothing Then Return String.Empty
            Return JsonConvert.SerializeObject(modelResult)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при открытии формы расходов на обеспечение сохранности залогового имущества: {0}", ex)
            Return String.Empty
        End Try
    End Function

    Public Function IsOperationAvailable(operation As String) As Boolean Implements OBVEVO.WebForms.IUserPermissionChecker.IsOperationAvailable
        ' Outside the enterprise edition every operation is allowed; otherwise the checker decides
        ' from the user, project group and operation.
        If Not Common.Common.g_IsEnterprise Then Return True
        Return PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, operation)
    End Function

    Public Overrides Sub SaveToAMA(value As String)
    End Sub

    ''' <summary>
    ''' Sets the current item id and returns its files as JSON, with images base64 encoded. An empty
    ''' id means a new item: the leftover empty-Guid folder and everything in it is deleted, so
    ''' files from an abandoned earlier draft do not end up on the next new item. Errors are logged
    ''' and give "[]".
    ''' </summary>
    Public Function GetAttachedFiles(itemId As String) As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.GetAttachedFiles
        Try
            If (String.IsNullOrEmpty(itemId)) Then
                _attacedFilesId = Guid.Empty
            Else
                _attacedFilesId = New Guid(itemId)
            End If

            Dim listOfFiles As New List(Of AttachedFile2)
            Dim dirInfo = New DirectoryInfo(GetAttacedFilesPath)

            If (_attacedFilesId = Guid.Empty) Then
                If dirInfo.Exists Then dirInfo.Delete(True)
            Else
                If dirInfo.Exists Then
                    listOfFiles = dirInfo.GetFiles().Select(Function(file) New AttachedFile2(GetAttacedFilesPath, file.Name)).ToList()
                End If
            End If

            Return JsonConvert.SerializeObject(listOfFiles)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при подготовке данных 'Имущества гражданина', для вкладки 'Фотографии': {0}", ex)
        End Try
        Return "[]"
    End Function

    ''' <summary>
    ''' Copies the chosen files into the current item's folder, creating it first if needed, and
    ''' returns only the newly added files. Cancel returns an empty string, and no statistic or
    ''' event is sent in that case.
    ''' </summary>
    Public Function AddAttachedFile() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.AddAttachedFile
        Dim dialog = New OpenFileDialog With {
            .Multiselect = True
        }
        If dialog.ShowDialog() = DialogResult.OK Then
            Dim itemList As New List(Of AttachedFile2)
            Directory.CreateDirectory(GetAttacedFilesPath)
            For Each fileName In dialog.FileNames
                Dim file = New OBVEVO.Data.BO.Mail.ItemListFile(fileName)
                file.Save(GetAttacedFilesPath)
                itemList.Add(New AttachedFile2(GetAttacedFilesPath, file.FileName))
            Next

            CType(AMABaseController.Instance, ManagerProcedureForms.MainController).DoSendStatisticToDatamart(DMStatisticSections.AttachFilePersonalProperty, Nothing)
            SendAddFileEvent()

            Return JsonConvert.SerializeObject(itemList)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns False when the user declines or deletion throws. Otherwise it returns whether the
    ''' file no longer exists.
    ''' </summary>
    Public Function RemoveAttachedFile(fileName As String) As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.RemoveAttachedFile
        Try
            Dim result As Boolean = Common.Alert.YesNoWarning(Me, "Вы действительно хотите удалить этот файл?")
            If (result) Then
                Dim fInfo = New FileInfo(Path.Combine(GetAttacedFilesPath, fileName))
                fInfo.Delete()
                SendRemovePinnedFileEvent()
                Return Not fInfo.Exists
            Else
                Return result
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при удалении файла на форме 'Свойства процедуры', вкладка 'Общая информация': {0}", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the folder when missing so the shell always has something to open, then opens it in
    ''' the system file browser.
    ''' </summary>
    Public Sub OpenAttachedFileFolder() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.OpenAttachedFileFolder
        Dim dirInfo = New DirectoryInfo(GetAttacedFilesPath)
        If Not (dirInfo.Exists) Then dirInfo.Create()
        Process.Start(GetAttacedFilesPath)
    End Sub

    ''' <summary>
    ''' Image extensions are printed through a PrintDocument whose PrintPage handler draws
    ''' PictureToPrint. Other files go to their shell PrintTo verb with the chosen printer name in
    ''' quotes. Errors are logged only.
    ''' </summary>
    Public Sub PrintAttachedFile(fileName As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.PrintAttachedFile
        If String.IsNullOrEmpty(fileName) Then Exit Sub

        Try
            PictureToPrint = New FileInfo(Path.Combine(GetAttacedFilesPath, fileName))

            Using dialog = New PrintDialog()
                If dialog.ShowDialog() = DialogResult.OK Then
                    If AttachedFile2.GetFileExtensions.FindIndex(Function(extension) extension = PictureToPrint.Extension.ToLower()) >= 0 Then
                        dialog.Document = New System.Drawing.Printing.PrintDocument() With {.PrinterSettings = dialog.PrinterSettings}
                        AddHandler dialog.Document.PrintPage, AddressOf PrintPage
                        dialog.Document.Print()
                    Else
                        Dim info = New ProcessStartInfo(PictureToPrint.FullName)
                        info.Arguments = """" + dialog.PrinterSettings.PrinterName + """"
                        info.CreateNoWindow = True
                        info.WindowStyle = ProcessWindowStyle.Hidden
                        info.UseShellExecute = True
                        info.Verb = "PrintTo"

                        Process.Start(info)
                    End If
                End If
            End Using
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при попытки напечатать файл в объекте ИГ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the image unscaled at the page origin on a single page. Disposing it releases the lock
    ''' that Image.FromFile holds on the file.
    ''' </summary>
    Private Sub PrintPage(sender As Object, e As PrintPageEventArgs)
        Using img As Image = Image.FromFile(PictureToPrint.FullName)
            e.Graphics.DrawImage(img, New Point(0, 0))
        End Using
    End Sub

    ''' <summary>
    ''' Checks the folder named by the raw itemId string without changing `_attacedFilesId`. A
    ''' missing folder or an empty folder gives False.
    ''' </summary>
    Public Function CheckPinnedFiles(itemId As String) As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem.IExternalPersonalItem.CheckPinnedFiles
        If String.IsNullOrEmpty(itemId) Then Return False
        Dim dirInfo = New DirectoryInfo(Path.Combine(_commonFolderPath, itemId))
        If dirInfo.Exists Then
            Return dirInfo.GetFiles().Count > 0
        End If
        Return False
    End Function

    ''' <summary>
    ''' Acts only when files were attached during a new-item session (`_attacedFilesId` is
    ''' Guid.Empty). It renames that folder to the new item's id. The item is written again only
    ''' when the moved folder actually holds files, so HasPinnedFile is saved.
    ''' </summary>
    Private Sub MoveAttachedFiles(item As PersonalPropertyItem)
        If _attacedFilesId = Guid.Empty Then
            Dim sourcePath As DirectoryInfo = New DirectoryInfo(GetAttacedFilesPath)
            Dim destinationPath = New DirectoryInfo(Path.Combine(_commonFolderPath, item.ItemId.ToString()))
            If (sourcePath.Exists) Then
                sourcePath.MoveTo(destinationPath.FullName)
                item.HasPinnedFile = destinationPath.GetFiles().Count > 0
                If item.HasPinnedFile Then
                    _controller.UpdatePersonalPropertyItem(item, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shape of the mortgagee data returned by GetCreditorInfo.
    ''' </summary>
    Private Class CreditorInfo
        Public Property Name As String
        Public Property Inn As String
        Public Property PostIndex As String
        Public Property Region As String
        Public Property City As String
        Public Property Address As String
    End Class

    ''' <summary>
    ''' One attachment as sent to the page. The name is always filled; the base64 content is filled
    ''' only for image extensions and left empty for other files.
    ''' </summary>
    Public Class AttachedFile2

        <JsonProperty("fileName")>
        Public _fileName As String

        <JsonProperty("base64")>
        Public _base64Content As String

        Private Shared _fileExtensions As List(Of String)

        ''' <summary>
        ''' Lazily built, shared list of lowercase image extensions with leading dots. Callers
        ''' compare it against the lowercased FileInfo.Extension, so "photo.JPG" matches ".jpg".
        ''' </summary>
        Public Shared ReadOnly Property GetFileExtensions As List(Of String)
            Get
                If _fileExtensions Is Nothing Then _fileExtensions = New List(Of String) From {".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tif", ".tiff", ".tga"}
                Return _fileExtensions
            End Get
        End Property

        ''' <summary>
        ''' Reads the whole image into memory to encode it, so large pictures make the JSON sent to
        ''' the page large.
        ''' </summary>
        Public Sub New(folderPath As String, fileName As String)
            Dim fInfo = New FileInfo(Path.Combine(folderPath, fileName))
            _fileName = fileName
            _base64Content = String.Empty
            If GetFileExtensions.FindIndex(Function(extension) extension = fInfo.Extension.ToLower()) >= 0 Then
                Dim bytes As Byte() = File.ReadAllBytes(Path.Combine(folderPath, fileName))
                _base64Content = Convert.ToBase64String(bytes)
            End If
        End Sub
    End Class
End Class
End Namespace
