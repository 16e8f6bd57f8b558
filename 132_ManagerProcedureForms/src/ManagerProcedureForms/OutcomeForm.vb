' Backs an outcome (expense) form whose page runs in the embedded web browser and calls this
' COM-visible class through the IAccountTransactionOutcome methods. Those methods return JSON
' lists of categories, purposes, accounts, debtor bank accounts and contacts, and can return a
' saved transaction as JSON. CreateOutcome takes the page's JSON model, checks permissions when
' the pro flag is set, fills a transaction row (plus an optional commission row) in a fresh
' AccountDS and saves it. When a payment queue other than "не добавлять" is chosen, it then calls
' SaveClaim, which builds a creditor claim and, through SaveCreditor, finds or adds the creditor's
' registry row in the shared m_CreditorRegistryDS. TransactionId separates create mode from edit
' mode and is set to the saved row's id after each save.
#Region " Imports "

Imports OBVEVO.Data
Imports OBVEVO.Controls
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Controls
Imports System.ComponentModel
Imports OBVEVO.WebForms
Imports System.IO
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
Imports OBVEVO.UIBase
Imports System.Web.Script.Serialization

#End Region




Namespace ManagerProcedureForms
''' <summary>
''' Представляет форму свойств расхода
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class OutcomeForm
    Inherits OBVEVO.WebForms.WebBrowserFormBase
    Implements IAccountTransactionOutcome

#Region " Private Fields "

    ''' <summary>
    ''' Procedure id from the constructor; used for the permission group lookup, registry and claim
    ''' numbering, the creditor registry search and contact logging.
    ''' </summary>
    Private m_ManagerProcedureId As Guid
    ''' <summary>
    ''' The constructor replaces this empty dataset with its third argument, and SaveClaim recreates
    ''' it if that argument was Nothing. SaveClaim and SaveCreditor add claim, history and registry
    ''' rows to it, and those rows stay in it across saves on the same form.
    ''' </summary>
    Private m_CreditorRegistryDS As OBVEVO.Data.CreditorRegistryDS = New CreditorRegistryDS
    ''' <summary>
    ''' Contact used as the creditor of a saved claim. It is set from a matched recipient in
    ''' CreateOutcome, or in SaveClaim from the manager's contact or the payment name, and it keeps
    ''' its last value between saves.
    ''' </summary>
    Private m_ContactID As Guid
    Private m_ClaimContactID As Guid
    Private m_AccountDS As OBVEVO.Data.AccountDS
    ''' <summary>
    ''' Guid.Empty means a new outcome. NewOutcome, GetOutcomeModel and CreateOutcome all branch on
    ''' this value, and CreateOutcome sets it to the saved row's id.
    ''' </summary>
    Public TransactionId As Guid = Guid.Empty

    Private m_new_claim_id As Guid = Guid.Empty

    ''' <summary>
    ''' Display labels for claim queue codes 11 to 15. BuildOutcomeJson picks the Company or
    ''' Physical variant from CurrentState.IsPhysicalDeptor, and only the company set has a fifth
    ''' queue.
    ''' </summary>
    Public QueueOneLabelCompany As String = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public QueueTwoLabelCompany As String = "в 2-ю очередь (заработная плата)"
    Public QueueThreeLabelCompany As String = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)"
    Public QueueFourLabelCompany As String = "в 4-ю очередь (эксплуатационные платежи)"
    Public QueueFiveLabelCompany As String = "в 5-ю очередь (иные платежи)"

    'Для текущих требований к собственнику
    Public QueueOneLabelPhysical As String = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public QueueTwoLabelPhysical As String = "в 2-ю очередь (заработная плата)"
    Public QueueThreeLabelPhysical As String = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)"
    Public QueueFourLabelPhysical As String = "в 4-ю очередь (иные платежи)"

    'для окнак текущих требований
    Public QueueOneHintPhysical As String = "(1 очередь, это: алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public QueueTwoHintPhysical As String = "(2 очередь, это: заработная плата)"
    Public QueueThreeHintPhysical As String = "(3 очередь, это: плата за жилое помещение и коммунальные услуги)"
    Public QueueFourHintPhysical As String = "(4 очередь, это: иные платежи)"

    ''' <summary>
    ''' Company variants of the queue hints; like the company labels, they include a fifth queue.
    ''' </summary>
    Public QueueOneHintCompany As String = "(1 очередь, это: судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public QueueTwoHintCompany As String = "(2 очередь, это: заработная плата)"
    Public QueueThreeHintCompany As String = "(3 очередь, это: оплата деятельности лиц, привлеченных АУ)"
    Public QueueFourHintCompany As String = "(4 очередь, это: эксплуатационные платежи)"
    Public QueueFiveHintCompany As String = "(5 очередь, это: иные платежи)"

#End Region

#Region " Properties "

    ''' <summary>
    ''' Casts the shared controller instance to MainController on every read, so an instance of any
    ''' other type makes this getter throw InvalidCastException.
    ''' </summary>
    Private ReadOnly Property CurrentState As WorkspaceState
        Get
            Return DirectCast(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The third argument is a CreditorRegistryDS whatever its name says; it becomes
    ''' m_CreditorRegistryDS, and SaveClaim handles a Nothing passed here.
    ''' </summary>
    Public Sub New(ByVal _manProcId As Guid, ByVal _accountTransactionId As Guid, ByVal _accountDS As OBVEVO.Data.CreditorRegistryDS)
        MyBase.New()

        m_ManagerProcedureId = _manProcId
        TransactionId = _accountTransactionId

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_CreditorRegistryDS = _accountDS

    End Sub

#End Region
#Region " Methods "
    ''' <summary>
    ''' Загружает форму расхода
    ''' </summary>
    Public Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Loads the outcome page; from then on that page drives the form by calling the interface
        ' methods below.
        WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.AccountTransactionOutcomePath)
        Me.SetContextMenuItemForInputElement()


        SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    ''' <summary>
    ''' Returns a JSON array holding only the category names of categories of type "E", for example
    ''' ["Name1","Name2"]; an empty table gives "[]".
    ''' </summary>
    Public Function GetOutcomeType() As String Implements IAccountTransactionOutcome.GetOutcomeType
        Dim _accountCategoryDS As AccountDS = AccountCategoryBO.GetByType("E")
        Dim _result As New List(Of Object)()
        For Each _accountCategory In _accountCategoryDS.AccountCategory
            _result.Add(_accountCategory.category_name)
        Next
        Dim json As New JavaScriptSerializer
        Return json.Serialize(_result)
    End Function


    ''' <summary>
    ''' Returns one JSON object per bank account of the current debtor, each with Bank, Account and
    ''' deptor_account_id fields.
    ''' </summary>
    Public Function GetBankAccounts() As String Implements IAccountTransactionOutcome.GetBankAccounts
        Dim _deptorAccsDS As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(CurrentState.DebtorID, Nothing)
        Dim _result As New List(Of Object)()
        For Each _deptorAccountRow In _deptorAccsDS.DeptorAccount
            _result.Add(New With
            {
                .Bank = _deptorAccountRow.bank_fullname,
                .Account = _deptorAccountRow.account,
                .deptor_account_id = _deptorAccountRow.deptor_account_id
            })
        Next
        Dim json As New JavaScriptSerializer
        Return json.Serialize(_result)
    End Function

    ''' <summary>
    ''' Lists the accounts of CurrentState.ManProcId as Name/Id pairs. That is the workspace's
    ''' procedure, not the m_ManagerProcedureId given to the constructor.
    ''' </summary>
    Public Function GetAccounts() As String Implements IAccountTransactionOutcome.GetAccounts
        Dim _accounts As AccountDS = AccountBO.GetAll(CurrentState.ManProcId, Nothing, Nothing)
        Dim _result As New List(Of Object)()
        For Each _deptorAccountRow In _accounts.Account
            _result.Add(New With
            {
                .Name = _deptorAccountRow.account_name,
                .Id = _deptorAccountRow.account_id
            })
        Next
        Dim json As New JavaScriptSerializer
        Return json.Serialize(_result)
    End Function

    ''' <summary>
    ''' Same as GetOutcomeType, but for categories of type "D"; these names fill the purpose list.
    ''' </summary>
    Public Function GetOutcomePurpose() As String Implements IAccountTransactionOutcome.GetOutcomePurpose
        Dim _account_categories As AccountDS = AccountCategoryBO.GetByType("D")
        Dim _result As New List(Of String)()
        For Each _account_category In _account_categories.AccountCategory
            _result.Add(_account_category.category_name)
        Next
        Dim json As New JavaScriptSerializer
        Return json.Serialize(_result)
    End Function

    ''' <summary>
    ''' Expects a model with top-level keys "outcome", "payment" and "commission". "outcome" needs
    ''' accountGroup{id,name} and reason, and may have type, purpose, recipient and bankAccount.
    ''' "payment" needs sum and claimQueue{name}, and may have isProcExpense and doc{num,name,date}.
    ''' A missing required key throws KeyNotFoundException. The method returns False only when the
    ''' permission check refuses.
    ''' </summary>
    Public Function CreateOutcome(model As String) As Boolean Implements IAccountTransactionOutcome.CreateOutcome


        ' The check runs only when Common.g_IsProPlus is set. It asks for Create when
        ' TransactionId is empty and Update otherwise. An exception thrown inside this block is
        ' caught, and the save then goes ahead.
        Try
            If Common.g_IsProPlus Then
                Dim accept = False

                Dim isCrate As Boolean = TransactionId = Guid.Empty
                Dim projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(m_ManagerProcedureId, Nothing)
                If isCrate Then
                    accept = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                  WorkspaceState.CurrentUser,
                  projectGroup,
                  GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                Else
                    accept = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                  WorkspaceState.CurrentUser,
                  projectGroup,
                  GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                End If
                If Not accept Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return False
                End If
            End If
        Catch ex As Exception

        End Try



        Dim serializer As New JavaScriptSerializer()
        ' JavaScriptSerializer.DeserializeObject turns JSON objects into Dictionary(Of String,
        ' Object), so these casts require each named value to be a JSON object.
        Dim outcome = DirectCast(serializer.DeserializeObject(model), IDictionary(Of String, Object))

        Dim _outcome = DirectCast(outcome("outcome"), IDictionary(Of String, Object))
        m_AccountDS = New AccountDS
        Dim owner As AccountDS.AccountTransactionRow

        ' In edit mode the row is reloaded into a new dataset, and AccountTransaction(0) requires
        ' that the id still exists.
        If Not Me.TransactionId.Equals(Guid.Empty) Then
            'Изменение расхода
            m_AccountDS = AccountTransactionBO.GetById(TransactionId, Nothing)
            owner = m_AccountDS.AccountTransaction(0)
        Else
            'Создание расхода
            owner = AccountTransactionBO.NewAccountTransactionRow(m_AccountDS)
        End If


        owner.account_id = m_ClaimContactID
        ' This id is replaced again when a queue is chosen and m_new_claim_id is empty. The final
        ' value goes both into cur_claim_id and, through SaveClaim, into the claim row's claim_id,
        ' which is what links the transaction to its claim.
        Dim m_ClaimId As Guid = Guid.NewGuid()
        Dim _account = DirectCast(_outcome("accountGroup"), IDictionary(Of String, Object))
        Dim _payment = DirectCast(outcome("payment"), IDictionary(Of String, Object))
        Dim rqueue = DirectCast(_payment("claimQueue"), IDictionary(Of String, Object))

        DBCommon.SetDbValue(owner, "account_id", _account("id"), DBCommon.DBTypeEnum.Guid)
        ' The amount is stored as a negative value: the sum is parsed with currency style under
        ' the current culture, then prefixed with "-". For example, "1500.50" becomes 1500.5 and
        ' is saved as -1500.5. BuildOutcomeJson applies Math.Abs to show it as positive again.
        DBCommon.SetDbValue(owner, "amount", "-" + Double.Parse(_payment("sum"), Globalization.NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.Decimal)
        If _outcome.ContainsKey("type") Then
            DBCommon.SetDbValue(owner, "category", _outcome("type"), DBCommon.DBTypeEnum.String)
        End If
        If _outcome.ContainsKey("purpose") Then
            DBCommon.SetDbValue(owner, "subcategory", _outcome("purpose"), DBCommon.DBTypeEnum.String)
        End If
        owner.transaction_type = 2

        ' A queue named "не добавлять" means no creditor claim: cur_claim_id is left as it is and
        ' SaveClaim is not called.
        If Not rqueue("name").Equals("не добавлять") Then
            If Me.m_new_claim_id.Equals(Guid.Empty) Then
                m_ClaimId = Guid.NewGuid()
                DBCommon.SetDbValue(owner, "cur_claim_id", m_ClaimId.ToString, DBCommon.DBTypeEnum.Guid)
            End If
        End If

        ' An absent isProcExpense saves False; a present one is stored as sent.
        If _payment.ContainsKey("isProcExpense") Then
            DBCommon.SetDbValue(owner, "is_outcome_on_procedure", _payment("isProcExpense"), DBCommon.DBTypeEnum.Boolean)
        Else
            DBCommon.SetDbValue(owner, "is_outcome_on_procedure", False, DBCommon.DBTypeEnum.Boolean)
        End If

        ' With a doc date, docdate, payment_date and transaction_date all take that date. With a
        ' doc but no date, payment and transaction dates take the current time. With no doc at
        ' all, none of the date columns are written, so an edited row keeps its earlier dates.
        If _payment.ContainsKey("doc") Then
            Dim _doc = DirectCast(_payment("doc"), IDictionary(Of String, Object))
            If _doc.ContainsKey("num") Then
                DBCommon.SetDbValue(owner, "docnum", _doc("num"), DBCommon.DBTypeEnum.String)
            End If

            If _doc.ContainsKey("name") Then
                DBCommon.SetDbValue(owner, "doctype", _doc("name"), DBCommon.DBTypeEnum.String)
            End If

            If _doc.ContainsKey("date") Then
                DBCommon.SetDbValue(owner, "docdate", _doc("date"), DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(owner, "payment_date", _doc("date"), DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(owner, "transaction_date", _doc("date"), DBCommon.DBTypeEnum.DateTime)

            Else
                DBCommon.SetDbValue(owner, "payment_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(owner, "transaction_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
            End If
        End If


        ' "reason" is read without a ContainsKey check, so the model must carry it.
        DBCommon.SetDbValue(owner, "notes", _outcome("reason"), DBCommon.DBTypeEnum.String)

        Dim claimContacts As New ContactDS
        ' The recipient's "Наименование" goes into payer and is also used to look up an existing
        ' contact by name. A match found here becomes the creditor contact after the save.
        If _outcome.ContainsKey("recipient") Then
            Dim _contact = DirectCast(_outcome("recipient"), IDictionary(Of String, Object))
            Dim name As String = _contact("Наименование")
            DBCommon.SetDbValue(owner, "payer", _contact("Наименование"), DBCommon.DBTypeEnum.String)
            claimContacts = ContactBO.ExistsByName(name, Guid.Empty, Nothing)
        End If


        ' A bankAccount key with a null value clears deptor_account_id; when the key is absent,
        ' the column keeps its current value.
        If _outcome.ContainsKey("bankAccount") Then
            Dim _bankAccount = DirectCast(_outcome("bankAccount"), IDictionary(Of String, Object))
            If _bankAccount Is Nothing Then
                owner.Setdeptor_account_idNull()
            Else
                DBCommon.SetDbValue(owner, "deptor_account_id", _bankAccount("id"), DBCommon.DBTypeEnum.Guid)
            End If
        End If

        ' Only a new row is added; in edit mode the row already belongs to m_AccountDS from
        ' GetById.
        If TransactionId.Equals(Guid.Empty) Then
            m_AccountDS.AccountTransaction.AddAccountTransactionRow(owner)
        End If


        ' "commission" must be present. When thereIs is true, a separate row is created with the
        ' commission sum; this happens on every such save, including edits, and it is saved in the
        ' same Update as the main row.
        Dim _commission = DirectCast(outcome("commission"), IDictionary(Of String, Object))
        If _commission.ContainsKey("thereIs") AndAlso _commission("thereIs") Then
            Dim owner1 As AccountDS.AccountTransactionRow
            owner1 = AccountTransactionBO.NewAccountTransactionRow(m_AccountDS)
            DBCommon.SetDbValue(owner1, "account_id", _account("id"), DBCommon.DBTypeEnum.Guid)
            ' The commission sum is negated the same way as the payment sum.
            DBCommon.SetDbValue(owner1, "amount", "-" + Double.Parse(_commission("sum"), Globalization.NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.Decimal)
            If _outcome.ContainsKey("type") Then
                DBCommon.SetDbValue(owner1, "category", _outcome("type"), DBCommon.DBTypeEnum.String)
            End If
            If _outcome.ContainsKey("purpose") Then
                DBCommon.SetDbValue(owner1, "subcategory", _outcome("purpose"), DBCommon.DBTypeEnum.String)
            End If
            owner1.transaction_type = 2

            ' The procedure flag and document fields come from the commission section, not from
            ' the payment section.
            If _commission.ContainsKey("isProcExpense") Then
                DBCommon.SetDbValue(owner1, "is_outcome_on_procedure", _commission("isProcExpense"), DBCommon.DBTypeEnum.Boolean)
            Else
                DBCommon.SetDbValue(owner1, "is_outcome_on_procedure", False, DBCommon.DBTypeEnum.Boolean)
            End If

            If _commission.ContainsKey("doc") Then
                Dim _doc = DirectCast(_commission("doc"), IDictionary(Of String, Object))
                If _doc.ContainsKey("num") Then
                    DBCommon.SetDbValue(owner1, "docnum", _doc("num"), DBCommon.DBTypeEnum.String)
                End If

                If _doc.ContainsKey("name") Then
                    DBCommon.SetDbValue(owner1, "doctype", _doc("name"), DBCommon.DBTypeEnum.String)
                End If

                If _doc.ContainsKey("date") Then
                    DBCommon.SetDbValue(owner1, "docdate", _doc("date"), DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(owner1, "transaction_date", _doc("date"), DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(owner1, "payment_date", _doc("date"), DBCommon.DBTypeEnum.DateTime)
                Else
                    DBCommon.SetDbValue(owner1, "transaction_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(owner1, "payment_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
                End If
            End If

            ' Notes, payer and bank account for the commission row are copied from the outcome
            ' section, so both rows share the same reason, recipient and account.
            DBCommon.SetDbValue(owner1, "notes", _outcome("reason"), DBCommon.DBTypeEnum.String)
            If _outcome.ContainsKey("recipient") Then
                Dim _contact = DirectCast(_outcome("recipient"), IDictionary(Of String, Object))
                DBCommon.SetDbValue(owner1, "payer", _contact("Наименование"), DBCommon.DBTypeEnum.String)
            End If

            If _outcome.ContainsKey("bankAccount") Then
                Dim _bankAccount = DirectCast(_outcome("bankAccount"), IDictionary(Of String, Object))
                If _bankAccount Is Nothing Then
                    owner1.Setdeptor_account_idNull()
                Else
                    DBCommon.SetDbValue(owner1, "deptor_account_id", _bankAccount("id"), DBCommon.DBTypeEnum.Guid)
                End If


            End If

            m_AccountDS.AccountTransaction.AddAccountTransactionRow(owner1)
        End If

        ' A single Update saves the main row and any commission row together.
        AccountTransactionBO.Update(m_AccountDS)

        ' From here on, NewOutcome returns False and GetOutcomeModel returns this row, so the page
        ' treats the form as editing.
        TransactionId = owner.transaction_id
        OBVEVO.Data.BO.UserBO.SetOpenCreateFormClaimCur(WorkspaceState.CurrentUser.Id, True, Nothing)

        ' If no contact matched the recipient, the user is only informed, and only for account
        ' groups other than "Собственные средства АУ" when a queue is chosen. SaveClaim still
        ' runs, using whatever m_ContactID already holds.
        If claimContacts.Contact.Count > 0 Then
            m_ContactID = claimContacts.Contact(0).contact_id
        Else
            If Not _account("name").Equals("Собственные средства АУ") Then
                If Not rqueue("name").Equals("не добавлять") Then
                    Alert.Info(Me, "Для сохранения расхода с отражением его в текущих требованиях, необходимо выбрать получателя из списков контрагентов")
                End If

            End If
        End If

        ' Maps the short queue texts to claim queue codes, for example "в 3-ю очередь" gives 13.
        ' Any other text, including the long labels defined above, leaves 0, and "0" is passed on.
        If Not rqueue("name").Equals("не добавлять") Then
            Dim _creditor_queue As Integer
            Select Case rqueue("name").ToString
                Case "в 1-ю очередь"
                    _creditor_queue = 11
                Case "в 2-ю очередь"
                    _creditor_queue = 12
                Case "в 3-ю очередь"
                    _creditor_queue = 13
                Case "в 4-ю очередь"
                    _creditor_queue = 14
                Case "в 5-ю очередь"
                    _creditor_queue = 15
            End Select

            ' Passes the whole model; SaveClaim reads the outcome and payment sections from it
            ' again.
            SaveClaim(CStr(_creditor_queue), m_ClaimId, owner.transaction_id, outcome)
        End If



        Return True
    End Function

    ''' <summary>
    ''' Lists only contacts that are not physical persons, serialized by CreditorMapper.
    ''' </summary>
    Public Function LoadContacts() As String Implements IAccountTransactionOutcome.LoadContacts
        Dim contactds As ContactDS = ContactBO.GetNotPhysical(Guid.Empty)
        Return CreditorMapper.SerializeContacts(contactds)
    End Function

    Public Function NewOutcome() As Boolean Implements IAccountTransactionOutcome.NewOutcome
        Return TransactionId.Equals(Guid.Empty)
    End Function

    ''' <summary>
    ''' Returns an empty string for a new outcome; otherwise returns the saved row as built by
    ''' BuildOutcomeJson.
    ''' </summary>
    Public Function GetOutcomeModel() As String Implements IAccountTransactionOutcome.GetOutcomeModel
        Dim result As String = String.Empty
        If Not TransactionId.Equals(Guid.Empty) Then
            Dim ads As AccountDS.AccountTransactionRow = AccountTransactionBO.GetById(TransactionId, Nothing).AccountTransaction(0)
            result = BuildOutcomeJson(ads)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the JSON that the page reads to fill an existing outcome. With no claim, or with a
    ''' queue code outside 11 to 15, the queue stays "не добавлять" with Number 1. For example, a
    ''' claim with _queue 13 for a company debtor gives Name and Caption QueueThreeLabelCompany and
    ''' Number 3.
    ''' </summary>
    Public Function BuildOutcomeJson(ByVal _account_transaction As AccountDS.AccountTransactionRow) As String
        Dim queue As String = "не добавлять"
        Dim queue_int As Integer = 1
        If Not _account_transaction.Iscur_claim_idNull Then
            Dim creditor_claim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.GetById(_account_transaction.cur_claim_id, Nothing)
            If Not creditor_claim Is Nothing Then
                If creditor_claim._queue = 11 Then
                    If CurrentState.IsPhysicalDeptor Then
                        queue = QueueOneLabelPhysical
                    Else
                        queue = QueueOneLabelCompany
                    End If
                    queue_int = 1
                ElseIf creditor_claim._queue = 12 Then
                    If CurrentState.IsPhysicalDeptor Then
                        queue = QueueTwoLabelPhysical
                    Else
                        queue = QueueTwoLabelCompany
                    End If
                    queue_int = 2
                ElseIf creditor_claim._queue = 13 Then
                    If CurrentState.IsPhysicalDeptor Then
                        queue = QueueThreeLabelPhysical
                    Else
                        queue = QueueThreeLabelCompany
                    End If
                    queue_int = 3
                ElseIf creditor_claim._queue = 14 Then
                    If CurrentState.IsPhysicalDeptor Then
                        queue = QueueFourLabelPhysical
                    Else
                        queue = QueueFourLabelCompany
                    End If
                    queue_int = 4
                ElseIf creditor_claim._queue = 15 Then
                    queue = QueueFiveLabelCompany
                    queue_int = 5
                End If
            End If
        End If

        Dim _accDs As New DeptorAccountDS
        Dim bankName As String = String.Empty
        Dim bankAccount As String = String.Empty
        ' The bank name and account number are looked up only when deptor_account_id is set;
        ' otherwise both stay empty strings.
        If Not _account_transaction.Isdeptor_account_idNull Then
            _accDs = DeptorAccountBO.GetById(_account_transaction.deptor_account_id, Nothing)
            bankName = _accDs.DeptorAccount(0).bank_fullname
            bankAccount = _accDs.DeptorAccount(0).account
        End If

        'Дебиторка
        Dim result = New With {
                .IsOutcome = True,
                .Amount = Math.Abs(_account_transaction.amount),
                .Document = New With {
                    .Type = IIf(IsDBNull(_account_transaction("doctype")), "", _account_transaction("doctype")),
                    .Num = IIf(IsDBNull(_account_transaction("docnum")), "", _account_transaction("docnum")),
                    .DocDate = IIf(IsDBNull(_account_transaction("docdate")), "", _account_transaction("docdate"))
                },
                .Proc = IIf(IsDBNull(_account_transaction("is_outcome_on_procedure")), True, _account_transaction("is_outcome_on_procedure")),
                .PaymentQueue = New With {.Name = queue, .Number = queue_int, .Caption = queue},
                .Creditor = New With {.Qr1 = False, .Qr10 = 0, .Qr12 = New With {.Q121 = "", .Q122 = "", .Q123 = ""}, .Q13 = False, .Q3 = False},
                .Account = New With {
                    .Name = "",
                    .IdAnal = New With {
                        .Render = AccountBO.GetById(_account_transaction.account_id).Account(0).account_name,
                        .Value = _account_transaction.account_id
                    },
                    .IdRschet = New With {
                        .Render = bankName,
                        .Val1 = bankAccount,
                        .Val2 = _account_transaction.deptor_account_id
                    },
                    .Vid = IIf(IsDBNull(_account_transaction("category")), "", _account_transaction("category")),
                    .Naznach = IIf(IsDBNull(_account_transaction("subcategory")), "", _account_transaction("subcategory")),
                    .Note = IIf(IsDBNull(_account_transaction("notes")), "", _account_transaction("notes"))
                }
            }
        ' In the object above, IIf replaces DBNull text columns with "", and a null
        ' is_outcome_on_procedure becomes True. The Creditor block holds fixed values, and
        ' IdAnal's Render needs the account to exist.
        Dim json As New JavaScriptSerializer
        Return json.Serialize(result)
    End Function

    ''' <summary>
    ''' Сохраняет требование кредитора
    ''' </summary>
    Private Sub SaveClaim(ByVal reditorClaim As String, ByVal claim_id As Guid, ByVal account_transaction_id As Guid, _bankCardNums As IDictionary(Of String, Object))

        ' reditorClaim is the queue code as text, such as "13". It is parsed as an Integer for
        ' SaveCreditor and as a Byte for claim numbering.
        If m_CreditorRegistryDS Is Nothing Then m_CreditorRegistryDS = New CreditorRegistryDS()
        Dim c_claim As CreditorRegistryDS.CreditorClaimRow
        c_claim = CreditorClaimBO.NewCreditorClaimRow(Me.m_CreditorRegistryDS)

        c_claim.claim_id = claim_id
        c_claim.transaction_id = account_transaction_id

        Dim _claim As String = String.Empty
        ' _bankCardNums is the full page model. "bankAccount" is read here by direct index, so
        ' that key must be present when a claim is saved.
        Dim _account = DirectCast(_bankCardNums("outcome"), IDictionary(Of String, Object))
        Dim accountGroup = DirectCast(_account("accountGroup"), IDictionary(Of String, Object))
        Dim bankAccount = DirectCast(_account("bankAccount"), IDictionary(Of String, Object))
        Dim payment = DirectCast(_bankCardNums("payment"), IDictionary(Of String, Object))
        If _account.ContainsKey("reason") Then
            _claim = _account("reason")
        End If
        Dim _claim_date As String
        ' For the manager's own funds, the creditor is the manager's contact. It is found by the
        ' manager's name, or created from the manager record and logged. The claim text then gets
        ' a suffix, so a reason "X" is saved as "X, оплата за счет средств АУ". This overrides any
        ' contact matched from the recipient.
        If accountGroup("name").Equals("Собственные средства АУ") OrElse accountGroup("name").Equals("Средства АУ") Then
            Dim arbitrCont As ContactDS = ContactBO.ExistsByName(ManagerBO.GetManagerName(WorkspaceState.CurrentManagerId, False, Nothing, False, Nothing), Guid.Empty, Nothing)
            If arbitrCont.Contact.Count > 0 Then
                m_ContactID = arbitrCont.Contact(0).contact_id
            Else
                Dim _manager_contact_id = ContactBO.CreateContactOnBasisManager(ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0), Nothing)
                arbitrCont = ContactBO.GetById(_manager_contact_id, Nothing, Nothing)
                m_ContactID = arbitrCont.Contact(0).contact_id
                ContactController.AddLogsForDataSet(arbitrCont, "Создана запись ", m_ManagerProcedureId, Nothing)
            End If
            DBCommon.SetDbValue(c_claim, "claim", _claim + ", оплата за счет средств АУ", DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(c_claim, "claim", _claim, DBCommon.DBTypeEnum.String)
        End If

        ' The last fallback looks up payment.name; if nothing matches, m_ContactID stays
        ' Guid.Empty.
        If Me.m_ContactID.Equals(Guid.Empty) Then
            Dim _claim_cont = ContactBO.ExistsByName(DirectCast(payment("name"), String), Guid.Empty, Nothing)
            If _claim_cont.Contact.Count > 0 Then
                m_ContactID = _claim_cont.Contact(0).contact_id
            End If
        End If

        ' The claim date defaults to today's short date string and is replaced by the payment
        ' document date when one is sent. The same value is used for claim_date, the registry
        ' date_in and the history dates.
        _claim_date = DateTime.Now.ToShortDateString

        If payment.ContainsKey("doc") Then
            Dim paymentDoc = DirectCast(payment("doc"), IDictionary(Of String, Object))
            If paymentDoc.ContainsKey("date") Then
                _claim_date = paymentDoc("date")
            End If
        End If

        ' SaveCreditor must run before the claim is saved, because it sets the claim's registry_id
        ' and _queue.
        SaveCreditor(c_claim, m_ContactID, Integer.Parse(reditorClaim), _claim_date)
        UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, m_ManagerProcedureId)

        c_claim.include = True

        ' Numbering is per procedure and per queue code.
        c_claim.number_line = CreditorClaimBO.GetNextNumberLine(Me.m_ManagerProcedureId, Byte.Parse(reditorClaim), 0, Guid.Empty, Nothing)
        DBCommon.SetDbValue(c_claim, "claim_date", _claim_date, DBCommon.DBTypeEnum.DateTime)
        ' claim_sum is the raw positive payment sum, unlike the negated transaction amount.
        DBCommon.SetDbValue(c_claim, "claim_sum", payment("sum"), DBCommon.DBTypeEnum.Decimal)
        If _account.ContainsKey("type") Then
            DBCommon.SetDbValue(c_claim, "commitment", _account("type"), DBCommon.DBTypeEnum.String)
        End If
        'перс ставка
        c_claim.Setperc_rateNull()
        c_claim.Setperc_periodNull()

        c_claim.datetime_added = DateTime.Now.ToString()

        c_claim.Setexclude_dateNull()
        c_claim.Setexclude_reasonNull()
        c_claim.canvote = False

        m_CreditorRegistryDS.CreditorClaim.AddCreditorClaimRow(c_claim)
        CreditorClaimBO.Create(m_CreditorRegistryDS, "", Nothing)

        ' A payment history row is written for every account group except "Собственные средства
        ' АУ", so "Средства АУ" claims do get one.
        If Not accountGroup("name").Equals("Собственные средства АУ") Then
            Dim claim_hist As CreditorRegistryDS.CreditorClaimHistoryRow
            claim_hist = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(Me.m_CreditorRegistryDS)
            claim_hist.hist_id = Guid.NewGuid()
            claim_hist.claim_id = c_claim.claim_id
            DBCommon.SetDbValue(claim_hist, "sum_paid", payment("sum"), DBCommon.DBTypeEnum.Decimal)
            DBCommon.SetDbValue(claim_hist, "date_paid", _claim_date, DBCommon.DBTypeEnum.DateTime)

            DBCommon.SetDbValue(claim_hist, "date_in", _claim_date, DBCommon.DBTypeEnum.DateTime)

            ' The history line number is taken for today's date, not for the claim date.
            claim_hist.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(DateTime.Now.Date, c_claim.claim_id, Nothing)

            m_CreditorRegistryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(claim_hist)
            CreditorClaimHistoryBO.Create(m_CreditorRegistryDS, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Сохраняет кредитора по требованию кредитора
    ''' </summary>
    Private Sub SaveCreditor(ByVal _creditorClaimRow As CreditorRegistryDS.CreditorClaimRow, ByVal _contactId As Guid, ByVal _queue As Integer, ByVal _reg_date As String)
        ' Loads the registry rows for this procedure, queue, part 0 and contact into the shared
        ' dataset, then branches on the row count of the whole CreditorRegistry table, which also
        ' includes rows from earlier saves.
        CreditorRegistryBO.GetByCreditor(m_ManagerProcedureId, _queue, 0, _contactId, Me.m_CreditorRegistryDS, False, Nothing)
        If m_CreditorRegistryDS.CreditorRegistry.Count = 0 Then
            'кредитор не найден в реестре
            Dim newRegistryItem = CreditorRegistryBO.NewCreditorRegistryRow(m_CreditorRegistryDS)

            ' A new registry row gets the next line number for the queue, the next creditor
            ' number, part 0, and date_in equal to the claim date.
            newRegistryItem.number_line = CreditorRegistryBO.GetNextNumberLine(m_ManagerProcedureId, _queue, 0, Guid.Empty, Nothing)
            DBCommon.SetDbValue(newRegistryItem, "date_in", _reg_date, DBCommon.DBTypeEnum.DateTime)

            newRegistryItem.contact_id = _contactId
            newRegistryItem.queue = _queue
            newRegistryItem.part = 0
            newRegistryItem.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(m_ManagerProcedureId, Nothing)
            newRegistryItem.manproc_id = Me.m_ManagerProcedureId

            m_CreditorRegistryDS.CreditorRegistry.AddCreditorRegistryRow(newRegistryItem)
            _creditorClaimRow.registry_id = newRegistryItem.registry_id
        Else
            'кредитор найден в реестре
            _creditorClaimRow.registry_id = Me.m_CreditorRegistryDS.CreditorRegistry(0).registry_id
            With Me.m_CreditorRegistryDS.CreditorRegistry(0)

                ' date_in only moves earlier. For example, a stored 10.03 with a claim dated 05.03
                ' becomes 05.03, while a claim dated 20.03 leaves 10.03 unchanged.
                If .Isdate_inNull Then
                    DBCommon.SetDbValue(m_CreditorRegistryDS.CreditorRegistry(0), "date_in", _reg_date, DBCommon.DBTypeEnum.DateTime)
                ElseIf Util.ParseDate(_reg_date, Util.DateFormat.ShortFormat) < .date_in Then
                    DBCommon.SetDbValue(m_CreditorRegistryDS.CreditorRegistry(0), "date_in", _reg_date, DBCommon.DBTypeEnum.DateTime)
                End If
                ' Missing creditor or line numbers are filled with the next free ones; existing
                ' numbers are kept.
                If .Iscreditor_noNull OrElse String.IsNullOrEmpty(.creditor_no) Then
                    .creditor_no = CreditorRegistryBO.GetNextCreditorNumber(m_ManagerProcedureId, _contactId, Nothing)
                End If
                If .Isnumber_lineNull OrElse String.IsNullOrEmpty(.number_line) Then
                    .number_line = CreditorRegistryBO.GetNextNumberLine(m_ManagerProcedureId, _queue, 0, Guid.Empty, Nothing)
                End If
            End With
        End If
        ' Copies the queue from CreditorRegistry(0). In the new-row branch the table was empty, so
        ' that row is the one just added.
        _creditorClaimRow._queue = Me.m_CreditorRegistryDS.CreditorRegistry(0).queue
        _creditorClaimRow.Setclaim_ref_idNull()
    End Sub

    ''' <summary>
    ''' Opens the debtor bank account dialog modally for the current debtor and returns its
    ''' DialogResult converted to Boolean.
    ''' </summary>
    Public Function NewBankAccount() As Boolean Implements IAccountTransactionOutcome.NewBankAccount
        Dim accAdd = New DeptorAccountForm(
        CurrentState.DebtorID,
        DeptorAccountBO.GetByDeptorId(CurrentState.DebtorID, Nothing),
        Nothing,
        True,
        False,
        Guid.Empty,
        m_ManagerProcedureId)

        Return accAdd.ShowDialog(Me)
    End Function

#End Region

End Class
End Namespace
