' Backs a personal-property section that runs as a page in an embedded browser. The view loads
' that page, and its IExternalPersonalItem methods take and return JSON strings, handing storage
' to a PersonalPropertyController and sending statistics and analytics events along the way.
' Selling an item can register an income transaction. The transactions linked to an item are
' cached in _accountTransactionsSet by AskAboutDeleteItem or GetTransactionForPPItem, and
' UpdateIsSaleObject and UpdateInfoAboutSale act only on that cache. Attached photos live in
' per-item folders under the procedure folder. GetAttachedFiles sets _currentItemId, which the
' file, print and expense-claim methods then read, and files staged for an unsaved item are moved
' into the item's own folder when it is added.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Interfaces
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
Imports GARTARO.Data.CS.BankruptcyEstate.ReasonForObjectExclusion
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.SearchResult
Imports GARTARO.PersonalProperty.Core
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports Interop.Datamart
Imports log4net
Imports ManagerProcedureForms
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Domain
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
Imports OBVEVO.Domain.Search
Imports OBVEVO.Analytics
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.PersonalItem

Namespace [Assembly].Views
''' <summary>
''' Besides the browser bridge, the class answers permission checks through IUserPermissionChecker.
''' It keeps per-view state (current item id, cached transactions, file being printed) in fields, so
''' one instance serves one item context at a time.
''' </summary>
Public Class PersonalItemPage
    Inherits ManagerProcedureForms.BrowserContentView
    Implements IExternalPersonalItem
    Implements IUserPermissionChecker

#Region "fields"
    ''' <summary>
    ''' Built in the constructor and used for every item and group read or write. It is bound to the
    ''' global connection and to the user who was current at construction.
    ''' </summary>
    Private _personalPropertyController As IPersonalPropertyController
    ''' <summary>
    ''' Lowercase extensions without a leading dot. They build the open-dialog filter and are
    ''' checked again in OpenFileDialog_FileOk. This list is separate from AttachedFileInfo2's
    ''' dotted list, so a file can pass one check and fail the other.
    ''' </summary>
    Private _allowedPhotoExtensions As String() = {"jpg", "jpeg", "png", "tif", "tiff"}

    Protected Overrides Property Logger As ILog
    ''' <summary>
    ''' Set only by GetAttachedFiles. Guid.Empty stands for an item that has not been saved yet.
    ''' GetAttacedFilesPath, GetExpensesClaimList, OpenFormExpensesClaim and
    ''' PrepareAndMovePhotoFiles all depend on its current value.
    ''' </summary>
    Private _currentItemId As Guid
#End Region

#Region "Property"

    ''' <summary>
    ''' Root folder for this section's files: the procedure's storage folder plus one fixed
    ''' subfolder. Each item's files sit in a child folder named by the item's id, so the path
    ''' changes whenever ManProcId does.
    ''' </summary>
    Private ReadOnly Property _commonFolderPath As String
        Get
            Return Path.Combine(FileStorageBO.GetProcedureFolderPath(MyBase.AMAState.ManProcId), "Имущество гражданина")
        End Get
    End Property

    ''' <summary>
    ''' The getter ignores whatever was assigned and always returns the shared
    ''' PersonalItemController instance. The setter only stores the value in the base class, so
    ''' assigning a different controller does not change what ItemController returns.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return ManagerProcedureForms.PersonalItemController.PersonalItemControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Casts the shared controller instance to its concrete type, giving access to document, export
    ''' and procedure-type helpers.
    ''' </summary>
    Private ReadOnly Property ItemController As ManagerProcedureForms.PersonalItemController
        Get
            Return CType(Controller, ManagerProcedureForms.PersonalItemController)
        End Get
    End Property

    ''' <summary>
    ''' Folder for the current item's attachments. While _currentItemId is Guid.Empty, this is the
    ''' staging folder that every unsaved item shares.
    ''' </summary>
    Private ReadOnly Property GetAttacedFilesPath As String
        Get
            Return Path.Combine(_commonFolderPath, _currentItemId.ToString())
        End Get
    End Property

    ''' <summary>
    ''' A new state object is built on each read, so callers get a snapshot of the view and not a
    ''' live reference.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return (New PersonalItemViewState(Me))
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored base State cast to the personal-item state type. If State holds another
    ''' type, the cast throws.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return CType(State, PersonalItemViewState)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' WorkspaceState.CurrentUser must already be set, because its Id is read here to build the
    ''' property controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Logger = LogManager.GetLogger(GetType(PersonalItemPage))
        ' Starts with no cached transactions, so the first CreateIncomeForIG call can prompt and
        ' UpdateIsSaleObject defaults to allowing the change.
        _accountTransactionsSet = Nothing

        MyBase.IsShowInstruction = True
        _personalPropertyController = New PersonalPropertyController(DB.g_Connection, CreditorClaims.WorkspaceState.CurrentUser.Id)
    End Sub

    ''' <summary>
    ''' The reset flag is not used. Every load navigates the browser to the section page again and
    ''' reattaches the context-menu handler.
    ''' </summary>
    Public Overrides Sub LoadView(reset As Boolean)
        _browser.ScriptErrorsSuppressed = False
        _browser.Visible = True

        _browser.Navigate(PathHelper.PersonalPropertySection)
        MyBase.AttachContextMenuHandler()
    End Sub

    ''' <summary>
    ''' Saves a new item from the page's JSON and returns the stored item as JSON. The order
    ''' matters: the item is added first so it has an ItemId, then staged photos are moved to it,
    ''' then statistics are sent. After that, a sold item builds a description and document text and
    ''' offers to register an income.
    ''' </summary>
    Public Function AddNewPersonalPropertyItem(newItemJson As String) As String Implements IExternalPersonalItem.AddNewPersonalPropertyItem
        Dim procId = MyBase.AMAState.ManProcId
        Dim item = _personalPropertyController.AddNewItem(procId, newItemJson)

        ' Needs the ItemId assigned by AddNewItem, and relies on _currentItemId still being
        ' Guid.Empty from GetAttachedFiles so the staging folder gets moved.
        PrepareAndMovePhotoFiles(item)

        SendStatisticForSaveItem(item)

        Dim saleObjectName As String = String.Empty
        Dim saleDocument As String = String.Empty
        ' Clears the cache so the guard in CreateIncomeForIG, which skips the prompt when linked
        ' transactions exist, lets a brand-new item be asked about.
        _accountTransactionsSet = Nothing

        If item.IsExcluded Then
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ObjectIsExcludedFromKM, Nothing)
        End If

        ' Accounts-receivable items keep a different JSON payload (DebtorsDebtItem) in ItemInfo.
        ' Every other group is read as PersonalPropertySale.
        If item.GroupId <> PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP Then
            Dim itemSale = JsonConvert.DeserializeObject(Of PersonalPropertySale)(item.ItemInfo)
            Dim hasMortgagee As Boolean = False
            ' The mortgagee flag goes to the income transaction. It is set only when the mortgagee
            ' entry has a non-empty name.
            If Not String.IsNullOrEmpty(itemSale.MortgageeItem.Name) Then
                hasMortgagee = True
            End If

            If itemSale.IsSold Then
                ' Shares get no object name in the income description, even when the item has a
                ' name.
                If item.GroupId = PersonalPropertyGroupsHelper.SHARES_GROUP Then
                    saleObjectName = String.Empty
                ElseIf item.GroupId = PersonalPropertyGroupsHelper.OTHER_SECURITIES_GROUP Then
                    If Not String.IsNullOrEmpty(item.Name) Then
                        saleObjectName = item.Name
                    End If
                    Dim itemInfo = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(item.ItemInfo)
                    ' ItemInfo is read a second time as a loose dictionary because these keys are
                    ' not on PersonalPropertySale. A missing key or an empty value adds nothing.
                    If itemInfo.ContainsKey("person_released_security") AndAlso Not String.IsNullOrEmpty(CStr(itemInfo("person_released_security"))) Then
                        If Not String.IsNullOrEmpty(item.Name) Then
                            saleObjectName &= " "
                        End If
                        saleObjectName = CStr(saleObjectName + itemInfo("person_released_security"))
                    End If
                    ' The document text starts with a fixed contract-number prefix followed by the
                    ' number. A date part is appended after a space only when a number is already
                    ' present; otherwise the date part stands alone.
                    If Not String.IsNullOrEmpty(itemSale.DocumentNumber) Then
                        saleDocument = saleDocument & "договор № " & itemSale.DocumentNumber
                    End If
                    If itemInfo.ContainsKey("object_sale_date_dogovor") AndAlso Not String.IsNullOrEmpty(CStr(itemInfo("object_sale_date_dogovor"))) Then
                        If Not String.IsNullOrEmpty(saleDocument) Then
                            saleDocument &= " "
                        End If
                        saleDocument = CStr(saleDocument + ("от " + itemInfo("object_sale_date_dogovor")))
                    End If
                Else
                    ' For every other sold group the object name is the item name, and the
                    ' contract date comes from the dictionary key if it is filled.
                    If Not String.IsNullOrEmpty(item.Name) Then
                        saleObjectName = item.Name
                    End If
                    If Not String.IsNullOrEmpty(itemSale.DocumentNumber) Then
                        saleDocument = saleDocument & "договор № " & itemSale.DocumentNumber
                    End If
                    Dim itemInfo = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(item.ItemInfo)
                    If itemInfo.ContainsKey("object_sale_date_dogovor") AndAlso Not String.IsNullOrEmpty(CStr(itemInfo("object_sale_date_dogovor"))) Then
                        If Not String.IsNullOrEmpty(saleDocument) Then
                            saleDocument &= " "
                        End If
                        saleDocument = CStr(saleDocument + ("от " + itemInfo("object_sale_date_dogovor")))
                    ElseIf Not String.IsNullOrEmpty(itemSale.DocumentDate) Then
                        If Not String.IsNullOrEmpty(saleDocument) Then
                            saleDocument &= " "
                        End If
                        saleDocument = saleDocument & "от " & itemSale.DocumentDate
                    End If
                End If
                ' Runs only for items marked sold. The item id string must parse as a Guid inside
                ' CreateIncomeForIG.
                CreateIncomeForIG(itemSale.SaleAmount, item.ItemId.ToString(), hasMortgagee, saleObjectName, saleDocument)
            End If

            ' This statistic is sent whether or not the item was sold.
            If itemSale.OwnedByMortgagee Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormPersonalItemPropsObjectLeftToMorgagee, Nothing)
            End If
        Else
            ' Receivables use their own status field and not a sold flag, and their object name
            ' always starts with a fixed receivables label, with the item name appended after a
            ' space when present.
            Dim debtItem = JsonConvert.DeserializeObject(Of DebtorsDebtItem)(item.ItemInfo)
            Dim hasMortgagee As Boolean = False
            If Not String.IsNullOrEmpty(debtItem.MortgageeItem.Name) Then
                hasMortgagee = True
            End If

            If debtItem.AccountsReceivableStatus = AccountsReceivableStatuses.Sold Then
                saleObjectName = "Дебиторская задолженность"
                If Not String.IsNullOrEmpty(item.Name) Then
                    saleObjectName = saleObjectName & " " & item.Name
                End If
                If Not String.IsNullOrEmpty(debtItem.DocumentNumber) Then
                    saleDocument = saleDocument & "договор № " & debtItem.DocumentNumber
                End If
                If Not String.IsNullOrEmpty(debtItem.DocumentDate) Then
                    If Not String.IsNullOrEmpty(saleDocument) Then
                        saleDocument &= " "
                    End If
                    saleDocument = saleDocument & "от " & debtItem.DocumentDate
                End If
                ' Same income flow as above. The document text is built from DocumentNumber and
                ' DocumentDate only.
                CreateIncomeForIG(debtItem.SaleAmount, item.ItemId.ToString(), hasMortgagee, saleObjectName, saleDocument)
            End If

            If debtItem.AccountsReceivableStatus = AccountsReceivableStatuses.OwnedByMortgagee Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormPersonalItemPropsDebtorDebtsObjectLeftToMortgageeStatus, Nothing)
            End If

            ' NotIncluded is checked only for receivables. Other groups send the exclusion
            ' statistic through IsExcluded near the top.
            If debtItem.NotIncluded Then
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ObjectNotIncludedInKM, Nothing)
            End If
        End If

        ' Sent last. Its failures are only logged, so they cannot stop the item from being
        ' returned.
        SendGoogleAnalyticPersonalItemAdding()

        Return JsonConvert.SerializeObject(item)
    End Function

    ''' <summary>
    ''' Always sends the create statistic. A second statistic is sent only when ItemInfo has a
    ''' mortgagee object whose ClaimId is non-empty.
    ''' </summary>
    Private Sub SendStatisticForSaveItem(item As PersonalPropertyItem)
        Dim appController As MainController = CType(AMABaseController.Instance, MainController)
        appController.DoSendStatisticToDatamart(DMStatisticSections.CreatePersonalItem, Nothing)

        Dim dObj = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(item.ItemInfo)

        ' The mortgagee value is a nested JSON object, so its text is deserialized again into
        ' Mortgagee to reach ClaimId.
        If dObj.ContainsKey("mortgagee") AndAlso Not String.IsNullOrEmpty(JsonConvert.DeserializeObject(Of Mortgagee)(dObj("mortgagee").ToString()).ClaimId) Then
            appController.DoSendStatisticToDatamart(DMStatisticSections.CreatePersonalItemWithMortgagee, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The four analytics helpers share one pattern: the procedure type goes into the message, and
    ''' any exception is logged and swallowed so analytics can never break the user action.
    ''' </summary>
    Private Sub SendGoogleAnalyticPersonalItemAdding()
        Try
            Dim message = $"Новый объект ИГ в {GetProcedureType()}"
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Добавить новый объект ИГ", message)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при отправке события о создании нового объекта ИГ: {0}", ex)
        End Try
    End Sub

    Private Sub SendGoogleAnalyticPersonalItemDeleting()
        Try
            Dim message = $"Удаление объекта ИГ в {GetProcedureType()}"
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Удалить объект ИГ", message)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при отправке события об удалении объекта ИГ: {0}", ex)
        End Try
    End Sub

    Private Sub SendGoogleAnalyticPersonalItemAddFile()
        Try
            Dim message = $"Добавление файла к объекту ИГ в {GetProcedureType()}"
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Добавить файл к объекту ИГ", message)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при отправке события о добавлении файла к объекту ИГ: {0}", ex)
        End Try
    End Sub

    Private Sub SendGoogleAnalyticPersonalItemRemoveFile()
        Try
            Dim message = $"Удаление файла из объекта ИГ в {GetProcedureType()}"
            GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Удалить файл из объекта ИГ", message)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при отправке события об удалении файла у объекта ИГ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns every item for the current procedure as a JSON array.
    ''' </summary>
    Public Function GetPersonalPropertyList() As String Implements IExternalPersonalItem.GetPersonalPropertyList
        Dim items = _personalPropertyController.GetPersonalPropertyList(MyBase.AMAState.ManProcId)
        Return JsonConvert.SerializeObject(items)
    End Function

    ''' <summary>
    ''' Saves an edited item. The previous JSON is optional. If it is empty or unreadable, the
    ''' controller receives Nothing as the old item instead of failing the save.
    ''' </summary>
    Public Function UpdatePersonalPropertyItem(newItemJson As String, Optional previousItemJson As String = "") As Boolean Implements IExternalPersonalItem.UpdatePersonalPropertyItem
        Dim updatedItem = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(newItemJson)

        Dim oldItem As PersonalPropertyItem = Nothing
        ' A parse failure here is logged and swallowed. Errors in newItemJson are not caught and
        ' reach the caller.
        Try
            If Not String.IsNullOrEmpty(previousItemJson) Then
                oldItem = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(previousItemJson)
            End If
        Catch ex As Exception
            oldItem = Nothing
            Logger.Error("Произошла ошибка при десериализации старого объекта ИГ", ex)
        End Try

        ' The left-to-mortgagee statistic is sent on every save while the status is set, not only
        ' when it changes, because oldItem is not compared here.
        If updatedItem.GroupId <> PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP Then

            Dim itemSale = JsonConvert.DeserializeObject(Of PersonalPropertySale)(updatedItem.ItemInfo)

            If itemSale.OwnedByMortgagee Then
                Dim appController = DirectCast(AMABaseController.Instance, MainController)
                appController.DoSendStatisticToDatamart(DMStatisticSections.FormPersonalItemPropsObjectLeftToMorgagee, Nothing)
            End If
        Else

            Dim itemSale = JsonConvert.DeserializeObject(Of DebtorsDebtItem)(updatedItem.ItemInfo)

            If itemSale.AccountsReceivableStatus = AccountsReceivableStatuses.OwnedByMortgagee Then
                Dim appController = DirectCast(AMABaseController.Instance, MainController)
                appController.DoSendStatisticToDatamart(DMStatisticSections.FormPersonalItemPropsDebtorDebtsObjectLeftToMortgageeStatus, Nothing)
            End If

        End If

        ' The result of the save comes from the controller.
        Return _personalPropertyController.UpdatePersonalPropertyItem(updatedItem, oldItem)
    End Function

    ''' <summary>
    ''' Offers to register an income for a sold object. Parameters: nSumm is the amount text,
    ''' nParam1 is the item Guid, nParam2 is the mortgagee flag, nParam3 is the object description
    ''' and neparam2 is the document text. The transaction is created only when the user agrees.
    ''' </summary>
    Public Sub CreateIncomeForIG(nSumm As String, nParam1 As String, nParam2 As Boolean, nParam3 As String, _
        neparam2 As String) Implements IExternalPersonalItem.CreateIncomeForIG
        If Not String.IsNullOrEmpty(nSumm) Then
            ' If the cache already holds linked transactions, nothing is asked, which avoids a
            ' second income for the same item. An empty or cleared cache passes.
            If _accountTransactionsSet Is Nothing OrElse _accountTransactionsSet.AccountTransaction.Count <= 0 Then
                ' Parsed with the current culture. Text that is not a number throws
                ' FormatException, which is not caught here.
                Dim sum As Double = Convert.ToDouble(nSumm)
                ' A zero amount registers nothing. For example, "0" exits silently, while "150000"
                ' leads to the confirmation prompt.
                If sum <> 0 Then
                    If Alert.YesNo(Nothing, "Зарегистрировать доход от продажи объекта?") Then
                        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.KMSoldCreateIncome, Nothing)
                        Dim helper As SaleObjectKMBridge = New SaleObjectKMBridge()
                        Dim mName As String = "Поступление от реализации имущества Должника"
                        Dim MArch As String = nParam3
                        Dim SMar As String = neparam2
                        helper.AddTransactionForObjectKM(MyBase.AMAState.ManProcId, MyBase.AMAState.DebtorID, New Guid(nParam1), False, mName, _
                                                        MArch, SMar, sum, nParam2)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cache of the account transactions linked to one item. AskAboutDeleteItem and
    ''' GetTransactionForPPItem fill it, AddNewPersonalPropertyItem clears it, and
    ''' CreateIncomeForIG, UpdateIsSaleObject and UpdateInfoAboutSale read it. It is not tied to an
    ''' item id, so it reflects the last item loaded.
    ''' </summary>
    Private _accountTransactionsSet As AccountDS
    ''' <summary>
    ''' Decides whether the page may delete the item, and may delete its linked transactions first.
    ''' It returns True to let deletion go on.
    ''' </summary>
    Public Function AskAboutDeleteItem(newItemJson As String) As Boolean Implements IExternalPersonalItem.AskAboutDeleteItem
        Dim item = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(newItemJson)
        Dim itemId = item.ItemId
        ' Also refreshes the shared cache that later sale-update calls read.
        _accountTransactionsSet = AccountTransactionBO.GetRecordForItemId(itemId, Nothing)
        If Not _accountTransactionsSet Is Nothing Then
            If _accountTransactionsSet.AccountTransaction.Count = 0 Then
                'удаляем объект и все
                If Alert.YesNo(Nothing, "Вы уверены, что хотите удалить запись?") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Dim mess = String.Empty
                Dim btnMain = String.Empty
                Dim btnAdditional = String.Empty
                Dim haight As Integer = 468
                ' The wording and dialog height depend on the link count: exactly one link gets
                ' income wording and height 408, and two or more get generic wording and height
                ' 450.
                If _accountTransactionsSet.AccountTransaction.Count = 1 Then

                    mess = $"Вы действительно хотите удалить объект {item.Name}? {vbCrLf}У данного объекта есть связанный доход"
                    btnMain = $"Удалить объект"
                    btnAdditional = $"Удалить объект и доход"
                    haight = 408
                Else
                    mess = $"Вы действительно хотите удалить объект {item.Name}? {vbCrLf}У данного объекта есть связанные записи"
                    btnMain = $"Удалить только объект"
                    btnAdditional = $"Удалить объект и записи"
                    haight = 450
                End If
                Dim _formSearchSimple As New FormCustomDialog("Помощник арбитражного управляющего", mess, btnMain, btnAdditional, SystemIcons.Question, haight, 0, True, True)
                _formSearchSimple.ShowDialog()

                ' Cancel stops the deletion. The second button deletes every cached transaction,
                ' then allows deletion. Any other result falls through to True, so the item is
                ' deleted and its transactions are kept.
                Select Case _formSearchSimple.CustomDialogResult
                    Case FormCustomDialog.CustomDialogResults.Cancel
                        Return False
                    Case FormCustomDialog.CustomDialogResults.SecondButton
                        '2-случай  удаляем объект и доход
                        Dim deleteTransactionsGuid As New List(Of Guid)
                        ' All transaction ids are collected so they can be deleted in one call.
                        For Each data As AccountDS.AccountTransactionRow In _accountTransactionsSet.AccountTransaction
                            deleteTransactionsGuid.Add(data.transaction_id)
                        Next
                        AccountTransactionBO.Delete(deleteTransactionsGuid, Nothing)
                End Select
            End If
            ' Reached after either button. Deleting the item itself is left to
            ' DeletePersonalPropertyItem.
            Return True
        Else

            'удаляем объект и все
            If Alert.YesNo(Nothing, "Вы уверены, что хотите удалить запись?") Then
                Return True
            Else
                Return False
            End If

        End If
    End Function

    ''' <summary>
    ''' Deletes an item and, on success, its attachment folder. Any exception is logged and turned
    ''' into False, so the page only ever sees a Boolean.
    ''' </summary>
    Public Function DeletePersonalPropertyItem(newItemJson As String) As Boolean Implements IExternalPersonalItem.DeletePersonalPropertyItem
        Try
            Dim item = JsonConvert.DeserializeObject(Of PersonalPropertyItem)(newItemJson)
            ' The analytics event is sent before the delete and is sent even if the delete then
            ' fails.
            SendGoogleAnalyticPersonalItemDeleting()
            ' The folder is removed only when the controller reports success, so a failed delete
            ' keeps the files.
            If (_personalPropertyController.DeletePersonalPropertyItem(item)) Then
                'удаляем прикрепленные созданные папки с файлами если таковые имеются:

                AttachedFileHelper.TryDeleteFolder(AttachedFileHelper.GetCurrentFilesPath(item.ManProcId, item.ItemId, AttachedFilePath.PersonalItem), Me.AMAState.MainForm)

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при удалении объекта имущества гражданина: {0}", ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Lists an item's linked transactions as JSON for the page. An empty or empty-Guid id returns
    ''' an empty string. Errors also return an empty string, not "[]".
    ''' </summary>
    Public Function GetTransactionForPPItem(nParam As String) As String Implements IExternalPersonalItem.GetTransactionForPPItem
        Try
            If String.IsNullOrEmpty(nParam) Then Return String.Empty
            Dim itemId As Guid = New Guid(nParam)
            If itemId = Guid.Empty Then Return String.Empty
            ' Overwrites the shared cache, so UpdateIsSaleObject and UpdateInfoAboutSale then act
            ' on this item's transactions.
            _accountTransactionsSet = AccountTransactionBO.GetRecordForItemId(itemId, Nothing)
            Dim retList As New List(Of AccountTransactionForPPModel)
            For Each dataRow As AccountDS.AccountTransactionRow In _accountTransactionsSet.AccountTransaction
                Dim entry As New AccountTransactionForPPModel()
                entry.TransactionId = dataRow.transaction_id
                entry.TransactionType = dataRow.transaction_type
                ' Type 3 gets its own label and is never marked as a main account, and no account
                ' lookup is made for it.
                If dataRow.transaction_type = 3 Then
                    entry.TransactionTypetext = "Перенос задатка"
                    entry.IsAccountMain = False
                Else
                    entry.TransactionTypetext = "Доход"
                    ' For other types, IsAccountMain is True only when the account exists and its
                    ' group is 1 or 3. A missing account yields False.
                    Dim accountSet = AccountBO.GetById(dataRow.account_id)
                    If accountSet.Account.Count = 0 Then
                        entry.IsAccountMain = False
                    Else
                        If accountSet.Account(0).account_group = 1 OrElse accountSet.Account(0).account_group = 3 Then
                            entry.IsAccountMain = True
                        Else
                            entry.IsAccountMain = False
                        End If
                    End If
                End If
                retList.Add(entry)
            Next

            Return JsonConvert.SerializeObject(retList)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при получении записей из денежных операций для объекта имущества гражданина: {0}", ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Opens the transaction form modally for one entry. The JSON must carry TransactionId,
    ''' AccountId and TransactionType. Nothing is returned to the page.
    ''' </summary>
    Public Sub OpenEntryProperties(nParams As String) Implements IExternalPersonalItem.OpenEntryProperties
        Dim entry = JsonConvert.DeserializeObject(Of AccountTransactionForPPModel)(nParams)
        Dim _formAccountTransaction As New AccountTransactionForm(MyBase.AMAState.ManProcId, entry.TransactionId, entry.AccountId, entry.TransactionType, False, False, False, False,
                                                                  Nothing, New Guid(), True, Nothing, Nothing, Nothing, False)
        _formAccountTransaction.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sends a statistic each time the form opens. Cancelling returns the text passed in, so the
    ''' page can always store the result.
    ''' </summary>
    Public Function OpenReasonForExcluded(reasonForExcluded As String) As String Implements IExternalPersonalItem.OpenReasonForExcluded
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ReasonExcludedFromKM, Nothing)
        Dim formResonForExcluded = New FormReasonForObjectExclusion(reasonForExcluded, MyBase.AMAState.ManProcId)
        If formResonForExcluded.ShowDialog() = DialogResult.OK Then
            Return formResonForExcluded.ReasonForExclusion
        Else
            Return reasonForExcluded
        End If
    End Function

    ''' <summary>
    ''' Called when a sale flag is being turned off. With no cache or no cached transactions it
    ''' allows the change. Otherwise the user must agree to delete every linked transaction, or the
    ''' change is refused.
    ''' </summary>
    Public Function UpdateIsSaleObject() As Boolean Implements IExternalPersonalItem.UpdateIsSaleObject
        If (_accountTransactionsSet Is Nothing) Then
            Return True
        End If

        ' The message depends on the count, just as in AskAboutDeleteItem: a single income versus
        ' several records.
        If _accountTransactionsSet.AccountTransaction.Count > 0 Then
            Dim mess = String.Empty
            If _accountTransactionsSet.AccountTransaction.Count = 1 Then
                mess = "У данного объекта есть связанный доход" & vbCrLf &
                       "Удалить доход от продажи объекта?"
            Else
                mess = "У данного объекта есть связанные записи" & vbCrLf &
                       "Удалить записи о продаже объекта?"
            End If

            If Alert.YesNo(Me, mess) Then
                'удаляем транзакцию из денеж операций
                Dim deleteTransactionsGuid As New List(Of Guid)
                For Each data As AccountDS.AccountTransactionRow In _accountTransactionsSet.AccountTransaction
                    deleteTransactionsGuid.Add(data.transaction_id)
                Next
                AccountTransactionBO.Delete(deleteTransactionsGuid, Nothing)

                Return True
            Else
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Keeps a linked income in step with an edited sale price, using the cache filled earlier. The
    ''' isSale and isMortgagee flags are not read.
    ''' </summary>
    Public Sub UpdateInfoAboutSale(isSale As Boolean, isMortgagee As Boolean, totalSaleString As String,
                                   salePrice As String) Implements IExternalPersonalItem.UpdateInfoAboutSale
        If (_accountTransactionsSet Is Nothing) Then
            Return
        End If

        If _accountTransactionsSet.AccountTransaction.Count <= 0 Then
            Return
        End If

        ' An empty string counts as 0, so an empty value and "0" compare as equal and trigger
        ' nothing. Text that is not a number throws.
        Dim totalSum As Double = 0
        Dim salePriceSum As Double = 0

        If Not String.IsNullOrEmpty(totalSaleString) Then
            totalSum = Convert.ToDouble(totalSaleString)
        End If

        If Not String.IsNullOrEmpty(salePrice) Then
            salePriceSum = Convert.ToDouble(salePrice)
        End If

        ' Acts only when the two values differ. For example, totalSaleString "120000" with
        ' salePrice "100000" leads to an update.
        If salePriceSum <> totalSum Then
            If _accountTransactionsSet.AccountTransaction.Count = 1 Then
                Dim resAl = Alert.OkCancelInfo(Me, "Вы изменили Цену продажи объекта" & vbCrLf &
                                               "В связанный доход будут внесены изменения")
                If resAl Then
                    ' The single transaction receives the totalSaleString value and is saved only
                    ' after the user confirms.
                    _accountTransactionsSet.AccountTransaction(0).amount = CType(totalSum, Decimal)
                    AccountTransactionBO.Update(_accountTransactionsSet)
                End If
            ElseIf _accountTransactionsSet.AccountTransaction.Count > 1 Then
                Dim msg = New FormMessageboxWithLink()

                msg.ShowDialog()
                If msg.DialogResult = DialogResult.Ignore Then
                    DirectCast(AMABaseController.Instance, MainController).ShowAccountingSummarySection()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the Title from the JSON is used. The returned group comes from the controller.
    ''' </summary>
    Public Function AddNewGroup(newGroupJson As String) As String Implements IExternalPersonalItem.AddNewGroup

        Dim groupData = JsonConvert.DeserializeObject(Of PersonalPropertyGroup)(newGroupJson)

        Dim group = _personalPropertyController.AddNewGroup(groupData.Title)

        Return JsonConvert.SerializeObject(group)
    End Function

    Public Function GetPersonalPropertyGroups() As String Implements IExternalPersonalItem.GetPersonalPropertyGroups

        Dim groups = _personalPropertyController.GetPersonalPropertyGroups()

        Return JsonConvert.SerializeObject(groups)
    End Function

    ''' <summary>
    ''' Claims for the current procedure, serialized as they are for the page's mortgagee picker.
    ''' </summary>
    Public Function GetMortgageeClaims() As String Implements IExternalPersonalItem.GetMortgageeClaims

        Dim claims = OBVEVO.DataUtils.GetCreditorClaimForPersonalItem(MyBase.AMAState.ManProcId)

        Return JsonConvert.SerializeObject(claims)
    End Function

    ''' <summary>
    ''' An id that is not a Guid, an unknown creditor or a failed query all return a CreditorInfo
    ''' with null fields. The method never throws to the page.
    ''' </summary>
    Public Function GetCreditorInfo(creditorId As String) As String Implements IExternalPersonalItem.GetCreditorInfo
        Dim result As New CreditorInfo()
        Try
            Dim cpDs As New CreditorRegistryDS()
            CreditorRegistryBO.GetById(Guid.Parse(creditorId), cpDs, Nothing)

            If cpDs.CreditorRegistry.Count > 0 Then
                result.Name = cpDs.CreditorRegistry(0)._name
                result.Inn = cpDs.CreditorRegistry(0)._inn
                result.PostIndex = cpDs.CreditorRegistry(0)._post_index
                result.Region = cpDs.CreditorRegistry(0)._region1
                result.City = cpDs.CreditorRegistry(0)._city
                result.Address = cpDs.CreditorRegistry(0)._a_address
            End If

        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при получении данных о кредиторе-залогодержателе: {0}", ex)
        End Try
        ' Serialized even after an error, so the page always receives an object.
        Return JsonConvert.SerializeObject(result)
    End Function

    Public Overrides Function GetViewContent() As String
        Return String.Empty
    End Function

    Public Overrides Function GetViewName() As String
        Return "SPersonalItem"
    End Function

    Public Sub PrintDocument(nParams As String) Implements IExternalPersonalItem.PrintDocument
        ItemController.OpenDocumentForm(nParams)
    End Sub

    Public Sub ExportToExcel(newItemJson As String) Implements IExternalPersonalItem.ExportToExcel
        ItemController.ExportHtmlToExcel(newItemJson)
    End Sub

    ''' <summary>
    ''' Uses a fixed fallback label when no procedure is set. The label also ends up in every
    ''' analytics message.
    ''' </summary>
    Public Function GetProcedureType() As String Implements IExternalPersonalItem.GetProcedureType
        If MyBase.AMAState.ProcedureID <> Guid.Empty Then
            Return ItemController.GetProcedureTypeName(MyBase.AMAState.ProcedureID)
        End If
        Return "РД"
    End Function

    Public Function IsVisiblePrintDocument() As Boolean Implements IExternalPersonalItem.IsVisiblePrintDocument
        Return ItemController.IsRestrictedProcedure()
    End Function

    ''' <summary>
    ''' Lets the page record its own call failures in this view's log.
    ''' </summary>
    Public Sub LogAjaxError(funcName As String, errorJson As String) Implements IExternalPersonalItem.LogAjaxError
        Logger.ErrorFormat("{0}, errorJson: {1}", funcName, errorJson)
    End Sub

    ''' <summary>
    ''' Returns the debtor's accounts as JSON, ordered for display.
    ''' </summary>
    Public Function GetDeptorAccounts() As String Implements IExternalPersonalItem.GetDeptorAccounts
        Dim deptorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(MyBase.AMAState.DebtorID, Nothing)
        Dim bankFullNamesFilter = {"""", "(", ")"}
        ' Sort key: for accounts whose type is not 1, it is the bank name with quotes and
        ' parentheses removed. "Alpha" (West), with its quotes, splits into Alpha, a space and
        ' West, which join as Alpha West. Type 1 accounts use the text "1" as their key.
        Dim sortedData = deptorAccounts.DeptorAccount.OrderBy(Function(c) If(c.account_type <> 1, String.Join("", c.bank_fullname.Split(bankFullNamesFilter, StringSplitOptions.RemoveEmptyEntries)).Trim(), c.account_type.ToString()))
        Return JsonConvert.SerializeObject(sortedData.Select(Function(c) DebtorAccountHelper.GetDebtorBankAccount(c)))
    End Function

    ''' <summary>
    ''' Opens the debtor-account form modally. It returns the new account as JSON, or an empty
    ''' string when the form is not confirmed with OK.
    ''' </summary>
    Public Function OpenAddingAccountForm() As String Implements IExternalPersonalItem.OpenAddingAccountForm
        Dim deptorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(MyBase.AMAState.DebtorID, Nothing)
        Dim currentBridge As New DebtorAccountBridge()
        Dim newAccountJson As String = String.Empty
        Dim formAccount As New FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, CreditorClaims.WorkspaceState.MaxSupportDate, currentBridge, deptorAccounts, MyBase.AMAState.ManProcId, MyBase.AMAState.DebtorID, CreditorClaims.WorkspaceState.CurrentUser.Id, False, False, False)
        If formAccount.ShowDialog() = DialogResult.OK Then
            newAccountJson = JsonConvert.SerializeObject(formAccount.DebtorBankAccount)
        End If
        Return newAccountJson
    End Function

    ''' <summary>
    ''' Loads non-physical contacts and keeps only those whose type is the bank contact type.
    ''' </summary>
    Public Function GetBanks() As String Implements IExternalPersonalItem.GetBanks
        Dim contacts = ContactBO.GetNotPhysical(Guid.Empty).Contact
        Dim banks = contacts.Where(Function(c) c.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank))
        Dim result = banks.Select(Function(c) CreditorMapper.BuildBankSearchResult(c))
        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' Runs the contact search with the flag True. If that gives fewer than 10 rows, the results of
    ''' the same search with False are merged in.
    ''' </summary>
    Public Function GetContacts(text As String) As String Implements IExternalPersonalItem.GetContacts
        Dim contactsDS = ContactBO.FindContactByString(text, True)
        If contactsDS.Contact.Count < 10 Then
            contactsDS.Merge(ContactBO.FindContactByString(text, False))
        End If

        Return SearchResultMapper.GetJsonResults(contactsDS)
    End Function

    ''' <summary>
    ''' Builds the settings for the page's company search. Any failure falls back to an object with
    ''' an empty token and URL and with search and support off.
    ''' </summary>
    Public Function GetSearchOptions() As String Implements IExternalPersonalItem.GetSearchOptions
        Try
            Dim searchToken = String.Empty
            Dim searchAvailable As Boolean = True
            ' If the license cannot be read, the search is marked unavailable but the rest is
            ' still built.
            Try
                searchToken = LicenseManager2.CurrentLicense.license_id
            Catch
                searchAvailable = False
            End Try

            Dim searchUrl As String = $"{Settings.Instance.ALinkAnalytics}/rest/company"
            ' Support counts as active while the support end date is not earlier than the current
            ' time.
            Dim supportIsActive As Boolean = CreditorClaims.WorkspaceState.MaxSupportDate >= Date.Now


            Return JsonConvert.SerializeObject(New SearchSettings With {.Token = searchToken, _
                                                                        .SearchUrl = searchUrl, _
                                                                        .SupportIsActive = supportIsActive, _
                                                                        .SearchAvailable = searchAvailable, _
                                                                        .Version = Settings.Instance.PRODUCT_VERSION_FULL})
        Catch

        End Try

        Return JsonConvert.SerializeObject(New SearchSettings With {.Token = String.Empty, _
                                                                    .SearchUrl = String.Empty, _
                                                                    .SupportIsActive = False, _
                                                                    .SearchAvailable = False, _
                                                                    .Version = Settings.Instance.PRODUCT_VERSION_FULL})
    End Function

    ''' <summary>
    ''' Works on _currentItemId, so GetAttachedFiles must have been called for the item first.
    ''' Errors return an empty string.
    ''' </summary>
    Public Function GetExpensesClaimList() As String Implements IExternalPersonalItem.GetExpensesClaimList
        Try
            Dim itemList = ExpensesForSecuringCollateralPropertyController.GetInfoClaimPaidByClaimList(ExpensesForSecuringCollateralPropertyController.GetClaimListByItemId(_currentItemId))

            Return JsonConvert.SerializeObject(itemList)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The result depends on the current ProcedureID. Any error returns an empty string.
    ''' </summary>
    Public Function CheckAvailableForThisProcedure() As String Implements IExternalPersonalItem.CheckAvailableForThisProcedure
        Try
            Dim result = GARTARO.Data.CS.ItemListCreditorClaim.Controllers.ItemListCreditorClaimController.CheckAvailableForThisProcedure(MyBase.AMAState.ProcedureID)

            Return JsonConvert.SerializeObject(result)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Opens the collateral-expense form for the current item and returns the resulting claim as
    ''' JSON, or an empty string if the form returns nothing or an error occurs.
    ''' </summary>
    Public Function OpenFormExpensesClaim(claimData As String) As String Implements IExternalPersonalItem.OpenFormExpensesClaim
        Try
            Dim claim = JsonConvert.DeserializeObject(Of InfoForClaimPaidModel)(claimData)

            Dim helper = New CollateralClaimProvider()

            ' An empty license id is passed when no license is loaded, rather than failing.
            Dim licenseId = ""
            If LicenseManager2.CurrentLicense IsNot Nothing Then
                licenseId = LicenseManager2.CurrentLicense.license_id
            End If

            Dim maxSupportDate = CreditorClaims.WorkspaceState.MaxSupportDate

            Dim currentDebtorBridge = New DebtorAccountBridge()

            Dim resultClaim = ExpensesForSecuringCollateralPropertyController.OpenFormExpensesForSecuringCollateralProperty(MyBase.AMAState.ManProcId, _currentItemId, claim, helper, licenseId, maxSupportDate, currentDebtorBridge, MyBase.AMAState.DebtorID, CreditorClaims.WorkspaceState.CurrentUser.Id, Me)

            If resultClaim Is Nothing Then
                Return String.Empty
            End If

            Return JsonConvert.SerializeObject(resultClaim)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы расходов на обеспечение сохранности залогового имущества: {0}", ex)
            Return String.Empty
        End Try
    End Function

#Region "Проверка лицензии на PRO+"
    ''' <summary>
    ''' Outside PRO+ mode every operation is allowed. In PRO+ mode the current user and project
    ''' group are checked against the serialized operation.
    ''' </summary>
    Public Function IsOperationAvailable(operationSerialized As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        If Not OBVEVO.Common.Common.g_IsProPlus Then
            Return True
        End If
        Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, operationSerialized)
    End Function
#End Region

    Public Overrides Sub SaveToAMA(data As String)
    End Sub

    ''' <summary>
    ''' Sets _currentItemId from the id string and lists that item's attachments as JSON. An id that
    ''' is not a Guid throws before the assignment, so the old id stays and "[]" is returned.
    ''' </summary>
    Public Function GetAttachedFiles(newItemJson As String) As String Implements IExternalPersonalItem.GetAttachedFiles
        Try
            If String.IsNullOrEmpty(newItemJson) Then
                _currentItemId = Guid.Empty
            Else
                _currentItemId = New Guid(newItemJson)
            End If

            Dim itemList As New List(Of AttachedFileInfo2)

            Dim folder As New DirectoryInfo(GetAttacedFilesPath())

            ' An empty id means a new item is being created. The staging folder is deleted
            ' recursively so files left from an earlier unsaved item do not carry over.
            If _currentItemId = Guid.Empty Then
                If folder.Exists Then folder.Delete(True)
            Else
                If folder.Exists Then
                    itemList = folder.GetFiles().Select(Function(fileItem) New AttachedFileInfo2(GetAttacedFilesPath(), fileItem.Name)).ToList()
                End If
            End If

            Return JsonConvert.SerializeObject(itemList)
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при подготовке данных 'Имущества гражданина', для вкладки 'Фотографии': {0}", ex)
            Return "[]"
        End Try
    End Function

    ''' <summary>
    ''' Private shape for GetCreditorInfo's JSON. The property names are serialized exactly as
    ''' written.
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
    ''' A file entry for the page: its name, plus inline base64 content for image extensions.
    ''' </summary>
    Public Class AttachedFileInfo2
        Sub New(folderPath As String, name As String)
            Dim sourceFileInfo As FileInfo = New FileInfo(Path.Combine(folderPath, name))
            Me.FileName = name
            Base64Content = String.Empty

            ' Only these extensions get inline base64 content; any other file is listed with an
            ' empty string. The list has both ".tif" and ".tiff", so either spelling gets content.
            ' The whole file is held in memory, and base64 adds a third: a 3 MB photo becomes a 4
            ' MB string.
            If GetFileExtensions.FindIndex(Function(ext) ext = sourceFileInfo.Extension.ToLower()) >= 0 Then
                Dim fileArray = File.ReadAllBytes(Path.Combine(folderPath, name))
                Dim base64String As String = Convert.ToBase64String(fileArray)
                Base64Content = base64String
            End If
        End Sub
        ''' <summary>
        ''' The JSON names are fixed here, so the page reads fileName and base64 whatever the field
        ''' names are.
        ''' </summary>
        <JsonProperty("fileName")>
        Public FileName As String
        <JsonProperty("base64")>
        Public Base64Content As String
        ''' <summary>
        ''' Lowercase, dot-prefixed extensions created on first use and shared across instances.
        ''' PrintAttachedFile also uses them to choose how to print.
        ''' </summary>
        Private Shared FileExtensions As List(Of String)
        Public Shared ReadOnly Property GetFileExtensions() As List(Of String)
            Get
                If FileExtensions Is Nothing Then
                    FileExtensions = New List(Of String) From {".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tif", ".tiff", ".tga"}
                End If
                Return FileExtensions
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shows a multi-select file dialog and copies the chosen files into the current item's folder.
    ''' It returns their entries as JSON, or an empty string when cancelled.
    ''' </summary>
    Public Function AddAttachedFile() As String Implements IExternalPersonalItem.AddAttachedFile
        ' Builds the filter from the allowed list. jpg and jpeg become "*.jpg;*.jpeg", and the
        ' same text is used both as the label and as the pattern.
        Dim extFiles As String() = (From item In _allowedPhotoExtensions Select "*." & item).ToArray()
        Dim extFilesString As String = String.Join(";", extFiles)
        Dim openFileDialog As OpenFileDialog = New OpenFileDialog With {.Multiselect = True, _
                                                                        .Filter = $"Изображения ({extFilesString})|{extFilesString}|Все файлы (*.*)|*.*"}
        ' The handler checks the files again on OK, so choosing the all-files filter still cannot
        ' bring in other extensions.
        AddHandler openFileDialog.FileOk, AddressOf OpenFileDialog_FileOk

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            Return CopyFilesToFolder(openFileDialog.FileNames)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Copies the files into the current item's folder, or into the staging folder for an unsaved
    ''' item. It sends one statistic and one analytics event per batch, not per file.
    ''' </summary>
    Private Function CopyFilesToFolder(ByVal filesNamesArray As String()) As String
        Dim attachedFiles As New List(Of AttachedFileInfo2)
        ' Creating the folder first keeps each file's save from failing on a missing folder.
        ' Nothing changes if the folder already exists.
        Directory.CreateDirectory(GetAttacedFilesPath())
        For Each filePath As String In filesNamesArray
            Dim attachedFile As New ItemListFile(filePath)
            ' The entry uses attachedFile.FileName after Save, so it names whatever file Save
            ' wrote.
            attachedFile.Save(GetAttacedFilesPath())
            attachedFiles.Add(New AttachedFileInfo2(GetAttacedFilesPath(), attachedFile.FileName))
        Next

        Dim appController = DirectCast(AMABaseController.Instance, MainController)
        appController.DoSendStatisticToDatamart(DMStatisticSections.AttachFilePersonalProperty, Nothing)

        SendGoogleAnalyticPersonalItemAddFile()

        Return JsonConvert.SerializeObject(attachedFiles)
    End Function

    ''' <summary>
    ''' One disallowed file cancels the whole selection and keeps the dialog open.
    ''' </summary>
    Private Sub OpenFileDialog_FileOk(ByVal sender As Object, ByVal e As CancelEventArgs)
        For Each selectedFile As String In CType(sender, OpenFileDialog).FileNames
            Dim extension As String = Path.GetExtension(selectedFile).ToLower().TrimStart(New Char() {"."c})
            If Not _allowedPhotoExtensions.Contains(extension) Then
                Dim allowedPhotoExtensionsString As String = String.Join(", ", _allowedPhotoExtensions)
                Alert.Warning(MyBase.AMAState.MainForm, String.Format("Выбран недопустимый файл! Допустимые расширения файла: {0}", allowedPhotoExtensionsString))
                e.Cancel = True
                ' Stops at the first bad file, so only one warning is shown.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes one file from the current item's folder after confirmation. Declining returns False,
    ''' and errors are logged and return False.
    ''' </summary>
    Public Function RemoveAttachedFile(nParam As String) As Boolean Implements IExternalPersonalItem.RemoveAttachedFile
        Try
            Dim result = Alert.YesNoWarning(Me, "Вы действительно хотите удалить этот файл?")
            If result = True Then
                Dim info = New FileInfo(Path.Combine(GetAttacedFilesPath(), nParam))
                info.Delete()

                SendGoogleAnalyticPersonalItemRemoveFile()
                Return Not info.Exists
            Else
                Return result
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при удалении файла на форме 'Свойства процедуры', вкладка 'Общая информация': {0}", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the folder if needed, then opens it through the shell. For an unsaved item this is
    ''' the staging folder.
    ''' </summary>
    Public Sub OpenAttachedFileFolder() Implements IExternalPersonalItem.OpenAttachedFileFolder
        Dim attachedFilesFolder = New DirectoryInfo(GetAttacedFilesPath())
        If (Not attachedFilesFolder.Exists) Then
            attachedFilesFolder.Create()
        End If
        Process.Start(GetAttacedFilesPath())
    End Sub

    ''' <summary>
    ''' Holds the file being printed because pDoc_PrintPage runs as an event handler and cannot take
    ''' it as a parameter.
    ''' </summary>
    Private _fileInfoForPrint As FileInfo
    ''' <summary>
    ''' Image extensions are drawn through a PrintDocument. Other files are handed to the shell's
    ''' PrintTo verb with the chosen printer name in quotes. An empty name does nothing, and errors
    ''' are only logged.
    ''' </summary>
    Public Sub PrintAttachedFile(nParam As String) Implements IExternalPersonalItem.PrintAttachedFile
        If Not String.IsNullOrEmpty(nParam) Then
            Try
                _fileInfoForPrint = New FileInfo(Path.Combine(GetAttacedFilesPath(), nParam))
                Using printDialogBox As New PrintDialog
                    If (printDialogBox.ShowDialog() = DialogResult.OK) Then
                        ' Uses AttachedFileInfo2's dotted extension list, so .bmp or .gif files
                        ' are drawn directly even though the attach dialog rejects them.
                        If (AttachedFileInfo2.GetFileExtensions.FindIndex(Function(ext) ext = _fileInfoForPrint.Extension.ToLower()) >= 0) Then
                            Dim pDoc = New Drawing.Printing.PrintDocument() With {.PrinterSettings = printDialogBox.PrinterSettings}
                            printDialogBox.Document = pDoc
                            AddHandler pDoc.PrintPage, AddressOf pDoc_PrintPage
                            pDoc.Print()
                        Else
                            ' PrintTo relies on the application registered for the file type. The
                            ' printer name is quoted so names containing spaces stay one argument.
                            Dim psi As New ProcessStartInfo With {.FileName = _fileInfoForPrint.FullName,
                                                             .Arguments = """" & printDialogBox.PrinterSettings.PrinterName & """",
                                                             .CreateNoWindow = True,
                                                             .WindowStyle = ProcessWindowStyle.Hidden,
                                                             .UseShellExecute = True,
                                                             .Verb = "PrintTo"}

                            Process.Start(psi)
                        End If
                    End If
                End Using
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при попытки напечатать файл в объекте ИГ: {0}", ex)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Draws the image at the page origin at its own size, without scaling. HasMorePages is never
    ''' set, so exactly one page prints.
    ''' </summary>
    Private Sub pDoc_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Using img As Image = Image.FromFile(_fileInfoForPrint.FullName)
            e.Graphics.DrawImage(img, New Point(0, 0))
        End Using
    End Sub

    ''' <summary>
    ''' Reads the folder of the item id passed in, not _currentItemId, and counts only top-level
    ''' files.
    ''' </summary>
    Public Function CheckPinnedFiles(itemId As String) As Boolean Implements IExternalPersonalItem.CheckPinnedFiles
        If String.IsNullOrEmpty(itemId) Then Return False
        Dim itemFolder As DirectoryInfo = New DirectoryInfo(Path.Combine(_commonFolderPath, itemId))
        If itemFolder.Exists Then
            Return itemFolder.GetFiles().Count > 0
        End If
        Return False
    End Function

    ''' <summary>
    ''' Moves a new item's staged attachments into the folder named by its saved ItemId and records
    ''' that the item has files. It runs only while _currentItemId is Guid.Empty.
    ''' </summary>
    Private Sub PrepareAndMovePhotoFiles(nParam As PersonalPropertyItem)
        'при создании объекта мы можем поработать с файлами из временной папки
        If (_currentItemId = Guid.Empty) Then
            Dim _newAttachFolder = New DirectoryInfo(GetAttacedFilesPath())

            Dim targetFolder As New DirectoryInfo(Path.Combine(_commonFolderPath, nParam.ItemId.ToString()))

            If _newAttachFolder.Exists Then

                ' The whole staging folder is moved, so it no longer exists and the next new item
                ' starts empty.
                _newAttachFolder.MoveTo(targetFolder.FullName)

                ' The flag is saved through a second update only when files actually arrived.
                ' Otherwise the item stays as AddNewItem stored it.
                nParam.HasPinnedFile = targetFolder.GetFiles().Count > 0

                If nParam.HasPinnedFile Then
                    _personalPropertyController.UpdatePersonalPropertyItem(nParam, Nothing)
                End If
            End If
        End If
    End Sub

End Class
End Namespace
