' Hosts an HTML page in a WebBrowser and answers its calls with JSON: expense categories and
' purposes, the debtor's bank accounts, the procedure's accounts, contacts, and the model of an
' existing expense. CreateOutcome takes the page's JSON back, checks permissions in enterprise
' mode, and writes one negative-amount expense row, plus an optional commission row, through
' AccountTransactionBO. When a claim queue other than "не добавлять" ("do not add") is chosen and
' no claim is linked yet, LoadStepsCreateClaimCur and LoadStepsCreateClaimCurContinue build a
' current creditor claim in the CreditorRegistryDS given to the constructor. TransactionId,
' _claimId and _contact_id carry state between these calls, so a second save on the same form
' edits the saved transaction.
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Account
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.UserPermission

Namespace CreditorClaims
''' <summary>
''' ComVisible exposes the public members to COM callers; every interface method here takes or
''' returns only strings and Booleans, so JSON carries all structured data.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class AccountOutcomeForm
    Implements IAccountTransactionOutcome

#Region "Constructors"

    ''' <summary>
    ''' tranId is Guid.Empty for a new expense or an existing transaction id for editing;
    ''' creditorRegistry is the dataset that later receives the new registry, claim and history
    ''' rows.
    ''' </summary>
    Public Sub New(ByVal manProcId As System.Guid, ByVal tranId As System.Guid, ByVal creditorRegistry As CreditorRegistryDS)
        ' InitializeComponent runs after the ids are stored, so TransactionId is already set when
        ' the form's Load handler and the page's first calls arrive.
        MyBase.New()
        _manProcId = manProcId
        TransactionId = tranId
        InitializeComponent()
        ' This replaces the empty dataset from the field initializer; if Nothing is passed,
        ' LoadStepsCreateClaimCur creates a new one before use.
        _creditorRegistry = creditorRegistry
    End Sub

#End Region

    ''' <summary>
    ''' Reads the workspace state through the shared controller singleton; the cast throws
    ''' InvalidCastException if that singleton is not a MainController.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            ' DebtorID, ManProcId and IsPhysicalDeptor are all read from this state on each access
            ' rather than cached.
            Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

#Region "Private Fields"

    ''' <summary>
    ''' Procedure id from the constructor, used for permission checks, claim numbering and registry
    ''' lookups.
    ''' </summary>
    Private _manProcId As System.Guid
    ''' <summary>
    ''' The initial empty dataset exists only until the constructor assigns the caller's dataset.
    ''' </summary>
    Private _creditorRegistry As New CreditorRegistryDS

    ''' <summary>
    ''' Set by CreateOutcome from the recipient lookup and possibly overwritten in
    ''' LoadStepsCreateClaimCur; it becomes the contact of the registry row the claim is attached
    ''' to.
    ''' </summary>
    Private _contact_id As Guid
    'счет
    Private _accountId As Guid

    'транзакции
    Private _dsAccountTransaction As AccountDS

#End Region

#Region "Properties"

    ''' <summary>
    ''' After a successful CreateOutcome this holds the saved row's id, so NewOutcome then returns
    ''' False and the next save edits that row.
    ''' </summary>
    Public TransactionId As Guid = Guid.Empty  'для редактирования идентификатор существующей транзакции для нового - пустой Guid

#End Region

    ''' <summary>
    ''' Stays empty until CreateOutcome finds a cur_claim_id on an edited transaction; once
    ''' non-empty it stops any further claim from being created for this form.
    ''' </summary>
    Private _claimId As Guid = Guid.Empty

    Public _firstQueueLabel As String = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public _secondQueueLabel As String = "в 2-ю очередь (заработная плата)"
    Public _thirdQueueLabel As String = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)"
    Public _fourthQueueLabel As String = "в 4-ю очередь (эксплуатационные платежи)"
    Public _fifthQueueLabel As String = "в 5-ю очередь (иные платежи)"
    Public PhysicalFirstQueue As String = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public PhysicalSecondQueue As String = "в 2-ю очередь (заработная плата)"
    Public PhysicalThirdQueue As String = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)"
    Public PhysicalFourthQueue As String = "в 4-ю очередь (иные платежи)"
    ''' <summary>
    ''' The Note strings are what BuildOutcomeModel sends back as the queue name and text; the
    ''' Physical variants are chosen when the debtor is a physical person, and their set has four
    ''' queues instead of five.
    ''' </summary>
    Public FirstQueueNote As String = "(1 очередь, это: судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public SecondQueueNote As String = "(2 очередь, это: заработная плата)"
    Public ThirdQueueNote As String = "(3 очередь, это: оплата деятельности лиц, привлеченных АУ)"
    Public FourthQueueNote As String = "(4 очередь, это: эксплуатационные платежи)"
    Public FifthQueueNote As String = "(5 очередь, это: иные платежи)"
    Public PhysicalFirstQueueNote As String = "(1 очередь, это: алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)"
    Public PhysicalSecondQueueNote As String = "(2 очередь, это: заработная плата)"
    Public PhysicalThirdQueueNote As String = "(3 очередь, это: плата за жилое помещение и коммунальные услуги)"
    Public PhysicalFourthQueueNote As String = "(4 очередь, это: иные платежи)"


    ''' <summary>
    ''' On load the page is opened from the helper's path, the input context menu is set up, and the
    ''' form's caption is sent as the screen name to analytics.
    ''' </summary>
    Public Sub HandleLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        WebBrowser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.AccountTransactionOutcomePath)
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Text)
    End Sub


    ''' <summary>
    ''' Returns a JSON array of category names of type "E", for example ["Name1","Name2"]; an empty
    ''' category table gives "[]".
    ''' </summary>
    Public Function GetOutcomeType() As String Implements IAccountTransactionOutcome.GetOutcomeType

        ' The category code passed here differs from GetOutcomePurpose's, which is how the two
        ' lists are kept apart.
        Dim accountCategories As AccountDS = AccountCategoryBO.GetByType("E")


        Dim elements As New List(Of Object)

        For Each row As AccountDS.AccountCategoryRow In accountCategories.AccountCategory
            elements.Add(row.category_name)
        Next
        Return New JavaScriptSerializer().Serialize(elements)
    End Function


    ''' <summary>
    ''' Each debtor account becomes {name, number, id}; the id is what the page sends back as
    ''' outcome.bankAccount.id and is stored in deptor_account_id.
    ''' </summary>
    Public Function GetBankAccounts() As String Implements IAccountTransactionOutcome.GetBankAccounts
        Dim deptorAccount As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(AMAState.DebtorID)


        Dim elements As New List(Of Object)

        For Each row As DeptorAccountDS.DeptorAccountRow In deptorAccount.DeptorAccount
            elements.Add(New With {.name = row.bank_fullname, .number = row.account, .id = row.deptor_account_id})
        Next
        Return New JavaScriptSerializer().Serialize(elements)
    End Function

    ''' <summary>
    ''' Uses AMAState.ManProcId rather than the constructor's _manProcId; the id returned per
    ''' account is written to account_id by CreateOutcome.
    ''' </summary>
    Public Function GetAccounts() As String Implements IAccountTransactionOutcome.GetAccounts
        Dim account As AccountDS = AccountBO.GetAll(AMAState.ManProcId)


        Dim elements As New List(Of Object)

        For Each row As AccountDS.AccountRow In account.Account
            elements.Add(New With {.name = row.account_name, .id = row.account_id})
        Next
        Return New JavaScriptSerializer().Serialize(elements)
    End Function

    ''' <summary>
    ''' Same shape as GetOutcomeType, a plain JSON array of names, but for category type "D".
    ''' </summary>
    Public Function GetOutcomePurpose() As String Implements IAccountTransactionOutcome.GetOutcomePurpose
        Dim accountCategories As AccountDS = AccountCategoryBO.GetByType("D")


        Dim elements As New List(Of String)

        For Each row As AccountDS.AccountCategoryRow In accountCategories.AccountCategory
            elements.Add(row.category_name)
        Next
        Return New JavaScriptSerializer().Serialize(elements)
    End Function


    ''' <summary>
    ''' Expects JSON with "outcome", "payment" (containing "claimQueue") and "commission" objects;
    ''' the outcome object must hold "accountGroup" and "reason". A missing required key makes the
    ''' dictionary indexer throw KeyNotFoundException. Returns False only when the permission check
    ''' refuses or fails.
    ''' </summary>
    Public Function CreateOutcome(ByVal outcomeJson As String) As Boolean Implements IAccountTransactionOutcome.CreateOutcome

        Try
            ' The permission check is made only in enterprise mode; otherwise saving proceeds
            ' straight to parsing.
            If OBVEVO.Common.Common.g_IsEnterprise Then
                Dim execute As Boolean = False

                ' Creating and editing are checked against different commands: Create when
                ' TransactionId is empty, Update otherwise.
                Dim create As Boolean = Me.TransactionId = Guid.Empty

                Dim projectGroup As GARTARO.Domain.ProjectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)

                If create Then
                    execute = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                                projectGroup,
                                                                                GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                Else
                    execute = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                                        projectGroup,
                                                                                        GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                End If

                If Not execute Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Any exception during the permission lookup is treated the same as a refusal: a
            ' warning and False, with nothing saved.
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return False
        End Try

        ' DeserializeObject turns JSON objects into string-keyed dictionaries, which is why each
        ' nested part is cast to IDictionary.
        Dim outcome As IDictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(outcomeJson)
        Dim dsOutcome As IDictionary(Of String, Object) = outcome("outcome")

        '=================================================================
        _dsAccountTransaction = New AccountDS
        'транзакции
        Dim transactionRow As AccountDS.AccountTransactionRow
        ' Editing loads the stored row into a fresh dataset and changes it in place; a new row is
        ' only created here and is added to the table further down.
        If Not Me.TransactionId.Equals(Guid.Empty) Then
            _dsAccountTransaction = AccountTransactionBO.GetById(TransactionId, Nothing)
            transactionRow = _dsAccountTransaction.AccountTransaction(0)
        Else
            transactionRow = AccountTransactionBO.NewAccountTransactionRow(_dsAccountTransaction)
        End If
        ' This value is overwritten a few lines below by the account id sent from the page.
        transactionRow.account_id = Me._accountId
        '==========================================================================================================


        Dim claimId As Guid = Guid.NewGuid()
        Dim accountGroup As IDictionary(Of String, Object) = dsOutcome("accountGroup")

        Dim payment As IDictionary(Of String, Object) = outcome("payment")

        Dim claimQueue As IDictionary(Of String, Object) = payment("claimQueue")

        DBCommon.SetDbValue(transactionRow, "account_id", accountGroup("id"), DBCommon.DBTypeEnum.Guid)
        ' The payment sum is stored negative to mark an expense; for example "1500" becomes
        ' "-1500". Parsing with Currency style accepts group separators and a currency symbol in
        ' the current culture.
        DBCommon.SetDbValue(transactionRow, "amount", "-" & Double.Parse(payment("sum"), Globalization.NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.Decimal)

        If dsOutcome.ContainsKey("type") Then
            DBCommon.SetDbValue(transactionRow, "category", dsOutcome("type"), DBCommon.DBTypeEnum.String)
        End If
        If dsOutcome.ContainsKey("purpose") Then
            DBCommon.SetDbValue(transactionRow, "subcategory", dsOutcome("purpose"), DBCommon.DBTypeEnum.String)
        End If

        ' Type 2 is set on both the main and commission rows.
        transactionRow.transaction_type = 2

        ' A claim link is prepared only when a queue was chosen; an existing cur_claim_id on an
        ' edited row is kept in _claimId, and only when none exists is a fresh id written so the
        ' claim created later matches it.
        If Not claimQueue("name").Equals("не добавлять") Then
            If _claimId.Equals(Guid.Empty) AndAlso Not transactionRow.Iscur_claim_idNull Then
                _claimId = transactionRow.cur_claim_id
            End If
            If _claimId.Equals(Guid.Empty) Then
                claimId = Guid.NewGuid()
                DBCommon.SetDbValue(transactionRow, "cur_claim_id", claimId.ToString(), DBCommon.DBTypeEnum.Guid)
            End If
        End If

        ' A missing isProcExpense flag is stored as False.
        If payment.ContainsKey("isProcExpense") Then
            DBCommon.SetDbValue(transactionRow, "is_outcome_on_procedure", payment("isProcExpense"), DBCommon.DBTypeEnum.Boolean)
        Else
            DBCommon.SetDbValue(transactionRow, "is_outcome_on_procedure", False, DBCommon.DBTypeEnum.Boolean)
        End If

        ' Dates are set only when a "doc" object is present: its date fills docdate, payment_date
        ' and transaction_date, a doc without a date stamps payment and transaction dates with the
        ' current time, and with no doc at all no date is written.
        If payment.ContainsKey("doc") Then
            Dim doc As IDictionary(Of String, Object) = payment("doc")
            If doc.ContainsKey("num") Then
                DBCommon.SetDbValue(transactionRow, "docnum", doc("num"), DBCommon.DBTypeEnum.String)
            End If
            If doc.ContainsKey("name") Then
                DBCommon.SetDbValue(transactionRow, "doctype", doc("name"), DBCommon.DBTypeEnum.String)
            End If
            If doc.ContainsKey("date") Then
                DBCommon.SetDbValue(transactionRow, "docdate", doc("date"), DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(transactionRow, "payment_date", doc("date"), DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(transactionRow, "transaction_date", doc("date"), DBCommon.DBTypeEnum.DateTime)

            Else
                DBCommon.SetDbValue(transactionRow, "payment_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(transactionRow, "transaction_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
            End If
        End If
        DBCommon.SetDbValue(transactionRow, "notes", dsOutcome("reason"), DBCommon.DBTypeEnum.String)

        Dim recipientName As String = String.Empty

        Dim recipientContact As ContactDS = New ContactDS

        ' The recipient's "Наименование" value is stored as payer and also used to look up an
        ' existing contact by name; ExistsByName's result decides later whether _contact_id is
        ' set.
        If dsOutcome.ContainsKey("recipient") Then
            Dim recipient As IDictionary(Of String, Object) = dsOutcome("recipient")
            Dim RecName As String = recipient("Наименование")
            DBCommon.SetDbValue(transactionRow, "payer", recipient("Наименование"), DBCommon.DBTypeEnum.String)


            recipientContact = ContactBO.ExistsByName(RecName, Nothing, Nothing)
        End If

        ' A JSON null for bankAccount clears the link, while a missing key leaves the row's
        ' current deptor_account_id as it was.
        If dsOutcome.ContainsKey("bankAccount") Then
            Dim bankAccount As IDictionary(Of String, Object) = dsOutcome("bankAccount")
            If bankAccount Is Nothing Then
                transactionRow.Setdeptor_account_idNull()
            Else
                DBCommon.SetDbValue(transactionRow, "deptor_account_id", bankAccount("id"), DBCommon.DBTypeEnum.Guid)
            End If


        End If

        ' Only a new row needs adding; an edited row already belongs to the loaded table.
        If TransactionId.Equals(Guid.Empty) Then
            _dsAccountTransaction.AccountTransaction.AddAccountTransactionRow(transactionRow)
        End If
        '=========================================================================================

        Dim commission As IDictionary(Of String, Object) = outcome("commission")

        ' The commission row is saved only when "thereIs" is present and true; it repeats the main
        ' row's account, category, recipient and bank fields with its own sum, flag and document,
        ' and it gets no cur_claim_id.
        If commission.ContainsKey("thereIs") AndAlso commission("thereIs") Then
            Dim commissionRow As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(_dsAccountTransaction)
            DBCommon.SetDbValue(commissionRow, "account_id", accountGroup("id"), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(commissionRow, "amount", "-" & Double.Parse(commission("sum"), Globalization.NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.Decimal)

            If dsOutcome.ContainsKey("type") Then
                DBCommon.SetDbValue(commissionRow, "category", dsOutcome("type"), DBCommon.DBTypeEnum.String)
            End If
            If dsOutcome.ContainsKey("purpose") Then
                DBCommon.SetDbValue(commissionRow, "subcategory", dsOutcome("purpose"), DBCommon.DBTypeEnum.String)
            End If

            commissionRow.transaction_type = 2

            ' As for the payment, a missing commission isProcExpense flag is stored as False.
            If commission.ContainsKey("isProcExpense") Then
                DBCommon.SetDbValue(commissionRow, "is_outcome_on_procedure", commission("isProcExpense"), DBCommon.DBTypeEnum.Boolean)
            Else
                DBCommon.SetDbValue(commissionRow, "is_outcome_on_procedure", False, DBCommon.DBTypeEnum.Boolean)
            End If

            ' Commission dates follow the same rules as the payment's: doc date, else now, else
            ' nothing if there is no doc.
            If commission.ContainsKey("doc") Then
                Dim doc As IDictionary(Of String, Object) = commission("doc")
                If doc.ContainsKey("num") Then
                    DBCommon.SetDbValue(commissionRow, "docnum", doc("num"), DBCommon.DBTypeEnum.String)
                End If
                If doc.ContainsKey("name") Then
                    DBCommon.SetDbValue(commissionRow, "doctype", doc("name"), DBCommon.DBTypeEnum.String)
                End If
                If doc.ContainsKey("date") Then
                    DBCommon.SetDbValue(commissionRow, "docdate", doc("date"), DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(commissionRow, "transaction_date", doc("date"), DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(commissionRow, "payment_date", doc("date"), DBCommon.DBTypeEnum.DateTime)
                Else
                    DBCommon.SetDbValue(commissionRow, "transaction_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(commissionRow, "payment_date", DateTime.Now, DBCommon.DBTypeEnum.DateTime)
                End If
            End If
            DBCommon.SetDbValue(commissionRow, "notes", dsOutcome("reason"), DBCommon.DBTypeEnum.String)


            If dsOutcome.ContainsKey("recipient") Then
                Dim recipient As IDictionary(Of String, Object) = dsOutcome("recipient")
                DBCommon.SetDbValue(commissionRow, "payer", recipient("Наименование"), DBCommon.DBTypeEnum.String)
            End If

            If dsOutcome.ContainsKey("bankAccount") Then
                Dim bankAccount As IDictionary(Of String, Object) = dsOutcome("bankAccount")
                If bankAccount Is Nothing Then
                    commissionRow.Setdeptor_account_idNull()
                Else
                    DBCommon.SetDbValue(commissionRow, "deptor_account_id", bankAccount("id"), DBCommon.DBTypeEnum.Guid)
                End If

            End If

            ' Commission rows are always new, so one is added on every save with thereIs true,
            ' including saves that edit an existing transaction.
            _dsAccountTransaction.AccountTransaction.AddAccountTransactionRow(commissionRow)

        End If

        ' Both rows are written in one Update of the shared dataset before any claim work begins,
        ' so the claim code can refer to the saved transaction id.
        AccountTransactionBO.Update(_dsAccountTransaction)
        '=========================================================
        Me.TransactionId = transactionRow.transaction_id
        '=========================================================
        UserBO.SetOpenCreateFormClaimCur(WorkspaceState.CurrentUser.Id, True, Nothing)
        ' The first contact found by the recipient name is used; with none, _contact_id is cleared
        ' and, unless the account group is the АУ's own funds or no queue was chosen, the user is
        ' told that a recipient must be picked from the contact lists to record the expense in
        ' current claims.
        If recipientContact.Contact.Count > 0 Then
            _contact_id = recipientContact.Contact(0).contact_id
        Else
            _contact_id = Guid.Empty
            If Not accountGroup("name").Equals("Собственные средства АУ") AndAlso Not claimQueue("name").Equals("не добавлять") Then
                Alert.Info(Me, "Для сохранения расхода с отражением его в текущих требованиях, необходимо выбрать получателя из списков контрагентов")
            End If
        End If
        ' The queue label maps to the stored queue code, for example "в 3-ю очередь" to 13; a
        ' label matching none of the cases leaves que at 0.
        If Not claimQueue("name").Equals("не добавлять") Then
            Dim que As Integer
            Select Case claimQueue("name").ToString
                Case "в 1-ю очередь"
                    que = 11
                Case "в 2-ю очередь"
                    que = 12
                Case "в 3-ю очередь"
                    que = 13
                Case "в 4-ю очередь"
                    que = 14
                Case "в 5-ю очередь"
                    que = 15
            End Select
            ' The queue code is passed as text in the queueCode parameter. claimId is the same value
            ' written to cur_claim_id above, so the saved transaction points to the claim created
            ' there.
            If _claimId.Equals(Guid.Empty) Then
                ' Claim creation runs after the transaction save, so a failure here leaves the
                ' transaction saved without its claim.
                LoadStepsCreateClaimCur(CStr(que), claimId, transactionRow.transaction_id, outcome)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only non-physical contacts are offered to the page, serialized by ContactMapper.
    ''' </summary>
    Public Function LoadContacts() As String Implements IAccountTransactionOutcome.LoadContacts
        Return ContactMapper.SerializeContacts(ContactBO.GetNotPhysical(Nothing))
    End Function


    ''' <summary>
    ''' The page uses this to tell a new expense from an edit; it turns False after the first
    ''' successful save.
    ''' </summary>
    Public Function NewOutcome() As Boolean Implements IAccountTransactionOutcome.NewOutcome
        Return TransactionId.Equals(Guid.Empty)
    End Function

    ''' <summary>
    ''' Returns an empty string for a new expense; otherwise the stored row is rebuilt into the same
    ''' JSON shape the page sends to CreateOutcome.
    ''' </summary>
    Public Function GetOutcomeModel() As String Implements IAccountTransactionOutcome.GetOutcomeModel
        Dim model As String = String.Empty

        If Not Me.TransactionId.Equals(Guid.Empty) Then
            Dim accountTransaction As AccountDS.AccountTransactionRow = AccountTransactionBO.GetById(TransactionId, Nothing).AccountTransaction(0)

            model = BuildOutcomeModel(accountTransaction)

        End If


        Return model
    End Function

#Region "Usage"


    ''' <summary>
    ''' Builds the page model from a stored expense row: the linked claim's queue code becomes a
    ''' note and a queue number 1 to 5, the bank account and account names are looked up, and DB
    ''' nulls become empty strings. Without a linked claim the queue stays "не добавлять" with id 1.
    ''' </summary>
    Public Function BuildOutcomeModel(ByVal transaction As AccountDS.AccountTransactionRow) As String

        Dim queue As String = "не добавлять"

        Dim q As Integer = 1
        If Not transaction.Iscur_claim_idNull Then
            ' A cur_claim_id whose claim is not found is treated like no claim, leaving the
            ' default queue.
            Dim claimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.GetById(transaction.cur_claim_id)
            If claimRow Is Nothing Then
            Else
                Dim vQueue As Integer = claimRow._queue
                Select Case claimRow._queue

                    ' Code 11 maps to queue 1, 12 to 2, and so on; for example a claim with queue
                    ' 13 and a physical debtor gives PhysicalThirdQueueNote and q = 3.
                    Case 11
                        If AMAState.IsPhysicalDeptor Then
                            queue = PhysicalFirstQueueNote
                        Else
                            queue = FirstQueueNote
                        End If
                        q = 1
                    Case 12
                        If AMAState.IsPhysicalDeptor Then
                            queue = PhysicalSecondQueueNote
                        Else
                            queue = SecondQueueNote
                        End If
                        q = 2
                    Case 13
                        If AMAState.IsPhysicalDeptor Then
                            queue = PhysicalThirdQueueNote
                        Else
                            queue = ThirdQueueNote
                        End If
                        q = 3
                    Case 14
                        If AMAState.IsPhysicalDeptor Then
                            queue = PhysicalFourthQueueNote
                        Else
                            queue = FourthQueueNote
                        End If
                        q = 4
                    Case 15
                        ' Queue 5 has no physical-debtor note, so FifthQueueNote is used in both
                        ' cases.
                        queue = FifthQueueNote
                        q = 5

                End Select
            End If

        End If

        Dim deptorAccount As DeptorAccountDS = New DeptorAccountDS
        Dim bankName As String = String.Empty
        Dim bankAccount As String = String.Empty

        ' Only the first returned debtor account row is read; with no link, name and number stay
        ' empty.
        If Not transaction.Isdeptor_account_idNull Then
            deptorAccount = DeptorAccountBO.GetById(transaction.deptor_account_id)
            bankName = deptorAccount.DeptorAccount(0).bank_fullname
            bankAccount = deptorAccount.DeptorAccount(0).account
        End If

        Dim js As New JavaScriptSerializer
        Dim result As Object = New With {
            .payment = New With {
                .thereIs = True,
                .sum = Math.Abs(transaction.amount),
                .doc = New With {
                    .name = IIf(IsDBNull(transaction("doctype")), "", transaction("doctype")),
                    .num = IIf(IsDBNull(transaction("docnum")), "", transaction("docnum")),
                    .[date] = IIf(IsDBNull(transaction("docdate")), "", transaction("docdate"))
                },
                .isProcExpense = IIf(IsDBNull(transaction("is_outcome_on_procedure")), True, transaction("is_outcome_on_procedure")),
                .queue = New With {
                    .name = queue,
                    .id = q,
                    .text = queue
                }
            },
            .commission = New With {
                .thereIs = False,
                .sum = 0,
                .doc = New With {
                    .name = "",
                    .num = "",
                    .[date] = ""
                },
                .isProcExpense = False,
                .detected = False
            },
            .outcome = New With {
                .name = "",
                .accountGroup = New With {
                    .name = AccountBO.GetById(transaction.account_id).Account(0).account_name,
                    .id = transaction.account_id
                },
                .bankAccount = New With {
                    .name = bankName,
                    .number = bankAccount,
                    .id = If(transaction.Isdeptor_account_idNull, Guid.Empty, transaction.deptor_account_id)
                },
                .type = IIf(IsDBNull(transaction("category")), "", transaction("category")),
                .purpose = IIf(IsDBNull(transaction("subcategory")), "", transaction("subcategory")),
                .reason = IIf(IsDBNull(transaction("notes")), "", transaction("notes"))
            }
        }
        Return js.Serialize(result)

    End Function

    ''' <summary>
    ''' Builds and saves the claim linked to a saved expense: claim text from the reason, a contact
    ''' chosen by account group or payment name, the claim date from the payment document or today,
    ''' and a registry row from LoadStepsCreateClaimCurContinue. claimId must be the value already
    ''' stored in the transaction's cur_claim_id.
    ''' </summary>
    Private Sub LoadStepsCreateClaimCur(ByVal queueCode As String, ByVal claimId As System.Guid, ByVal transId As System.Guid, ByVal outcome As IDictionary(Of String, Object))
        If _creditorRegistry Is Nothing Then
            _creditorRegistry = New CreditorRegistryDS
        End If
        Dim creditorClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(_creditorRegistry)
        creditorClaim.claim_id = claimId
        creditorClaim.transaction_id = transId


        Dim claimText As String = String.Empty

        Dim dsOutcome As IDictionary(Of String, Object) = outcome("outcome")

        Dim accountGroup As IDictionary(Of String, Object) = dsOutcome("accountGroup")
        Dim bankAccount As IDictionary(Of String, Object) = dsOutcome("bankAccount")
        Dim payment As IDictionary(Of String, Object) = outcome("payment")
        If dsOutcome.ContainsKey("reason") Then
            claimText = dsOutcome("reason")
        End If


        ' For either АУ funds group the contact is the current manager, found by name or created
        ' from the manager's record and logged, and the claim text gets ", оплата за счет средств
        ' АУ" appended.
        If accountGroup("name").Equals("Собственные средства АУ") OrElse accountGroup("name").Equals("Средства АУ") Then
            Dim accountCR As ContactDS = ContactBO.ExistsByName(ManagerBO.GetManagerName(WorkspaceState.CurrentManagerId))
            If accountCR.Contact.Count > 0 Then
                _contact_id = accountCR.Contact(0).contact_id
            Else
                accountCR = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)))
                _contact_id = accountCR.Contact(0).contact_id
                ContactController.AddLogsForDataSet(accountCR, "Создана запись ", _manProcId, Nothing)
            End If
            DBCommon.SetDbValue(creditorClaim, "claim", claimText & ", оплата за счет средств АУ", DBCommon.DBTypeEnum.String)
        Else
            DBCommon.SetDbValue(creditorClaim, "claim", claimText, DBCommon.DBTypeEnum.String)
        End If


        ' When neither the recipient nor the manager gave a contact, the payment's "name" value is
        ' tried as a contact name; if that also fails the registry row is keyed on an empty
        ' contact id.
        If _contact_id.Equals(Guid.Empty) Then
            Dim _dsContact As ContactDS = ContactBO.ExistsByName(CStr(payment("name")))
            If _dsContact.Contact.Count > 0 Then
                _contact_id = _dsContact.Contact(0).contact_id
            End If
        End If

        Dim cal_creditor_title As String
        ' Falls back to today's short date in the current culture; a document date overrides it
        ' and is used as text for the registry, claim and history dates.
        cal_creditor_title = System.DateTime.Now.ToShortDateString
        If payment.ContainsKey("doc") Then
            Dim doc As IDictionary(Of String, Object) = payment("doc")
            If doc.ContainsKey("date") Then
                cal_creditor_title = doc("date")
            End If
        End If

        ' The registry row must be resolved first, since it supplies registry_id and the queue
        ' copied into the claim.
        LoadStepsCreateClaimCurContinue(creditorClaim, _contact_id, CInt(queueCode), cal_creditor_title)
        UserProcedureBO.CheckUserProcedure(WorkspaceState.CurrentUser.Id, _manProcId)

        creditorClaim.include = True
        ' The claim's line number is taken within its queue code and part 0, the same pair used
        ' for registry lookups.
        creditorClaim.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, CByte(queueCode), CByte(0))
        DBCommon.SetDbValue(creditorClaim, "claim_date", cal_creditor_title, DBCommon.DBTypeEnum.DateTime)
        ' The claim sum is the positive payment sum as sent by the page, not the negative stored
        ' amount.
        DBCommon.SetDbValue(creditorClaim, "claim_sum", payment("sum"), DBCommon.DBTypeEnum.Decimal)

        If dsOutcome.ContainsKey("type") Then
            DBCommon.SetDbValue(creditorClaim, "commitment", dsOutcome("type"), DBCommon.DBTypeEnum.String)
        End If
        creditorClaim.Setperc_rateNull()
        creditorClaim.Setperc_periodNull()
        ' Round-tripping through a string drops the fractional seconds from the current time.
        creditorClaim.datetime_added = CDate(DateTime.Now.ToString)
        creditorClaim.Setexclude_dateNull()
        creditorClaim.Setexclude_reasonNull()
        creditorClaim.canvote = False
        _creditorRegistry.CreditorClaim.AddCreditorClaimRow(creditorClaim)

        ' Create saves the registry and claim rows held in the shared dataset.
        CreditorClaimBO.Create(_creditorRegistry, "")

        ' A payment history entry recording the sum and date as paid is added for every account
        ' group except "Собственные средства АУ"; "Средства АУ" does get one.
        If Not accountGroup("name").Equals("Собственные средства АУ") Then
            Dim creditorClaimHistory As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(_creditorRegistry)
            creditorClaimHistory.hist_id = Guid.NewGuid
            creditorClaimHistory.claim_id = creditorClaim.claim_id
            DBCommon.SetDbValue(creditorClaimHistory, "sum_paid", payment("sum"), DBCommon.DBTypeEnum.Decimal)
            DBCommon.SetDbValue(creditorClaimHistory, "date_paid", cal_creditor_title, DBCommon.DBTypeEnum.DateTime)
            DBCommon.SetDbValue(creditorClaimHistory, "date_in", cal_creditor_title, DBCommon.DBTypeEnum.DateTime)
            ' The history line number is computed for today's date, not the document date.
            creditorClaimHistory.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(System.DateTime.Now.Date, creditorClaim.claim_id)
            _creditorRegistry.CreditorClaimHistory.AddCreditorClaimHistoryRow(creditorClaimHistory)
            CreditorClaimHistoryBO.Create(_creditorRegistry)
        End If

    End Sub


    ''' <summary>
    ''' Finds the creditor's registry row for this procedure, queue, part 0 and contact, or creates
    ''' one, and links the claim to it; an existing row only has gaps filled and its entry date
    ''' moved earlier.
    ''' </summary>
    Private Sub LoadStepsCreateClaimCurContinue(ByVal claim As CreditorRegistryDS.CreditorClaimRow, ByVal contact_id As System.Guid, ByVal queueCode As Integer, ByVal claimDate As String)
        ' The lookup loads its result into the shared _creditorRegistry, and the code below reads
        ' the first CreditorRegistry row as the match.
        CreditorRegistryBO.GetByCreditor(_manProcId, CByte(queueCode), 0, contact_id, _creditorRegistry)
        If _creditorRegistry.CreditorRegistry.Count = 0 Then
            ' A new registry row gets the next line number in the queue, the claim date as entry
            ' date and the next creditor number in the procedure.
            Dim reg As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(_creditorRegistry)
            reg.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(queueCode), CByte(0))
            DBCommon.SetDbValue(reg, "date_in", claimDate, DBCommon.DBTypeEnum.DateTime)
            reg.contact_id = contact_id
            reg.queue = CByte(queueCode)
            reg.part = 0
            reg.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId)
            reg.manproc_id = _manProcId
            _creditorRegistry.CreditorRegistry.AddCreditorRegistryRow(reg)
            claim.registry_id = reg.registry_id

        Else
            claim.registry_id = _creditorRegistry.CreditorRegistry(0).registry_id
            Dim creditorRegistry As CreditorRegistryDS.CreditorRegistryRow = _creditorRegistry.CreditorRegistry(0)
            If creditorRegistry.Isdate_inNull Then
                DBCommon.SetDbValue(creditorRegistry, "date_in", claimDate, DBCommon.DBTypeEnum.DateTime)
            Else
                ' Keeps the earliest entry date: a registry dated 10.03 receiving a claim dated
                ' 05.03 is moved to 05.03, while a later claim leaves it unchanged.
                If ParseDate(claimDate) < creditorRegistry.date_in Then
                    DBCommon.SetDbValue(creditorRegistry, "date_in", claimDate, DBCommon.DBTypeEnum.DateTime)
                End If
            End If
            ' Missing creditor number or line number are filled, the creditor number here using
            ' the contact-aware overload.
            If creditorRegistry.Iscreditor_noNull OrElse String.IsNullOrEmpty(creditorRegistry.creditor_no) Then
                creditorRegistry.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contact_id)
            End If
            If creditorRegistry.Isnumber_lineNull OrElse String.IsNullOrEmpty(creditorRegistry.number_line) Then
                creditorRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, CByte(queueCode), CByte(0))
            End If
        End If
        ' Either branch leaves the chosen row at index 0, so the claim's queue always follows the
        ' registry row it is linked to.
        claim._queue = _creditorRegistry.CreditorRegistry(0).queue
        claim.Setclaim_ref_idNull()
    End Sub

#Region "Добавление нового счета"

    ''' <summary>
    ''' Opens the debtor account form as a modal dialog over this form; it is disposed when the
    ''' dialog closes, after which the page can reload the list through GetBankAccounts.
    ''' </summary>
    Public Function NewBankAccount() As Boolean Implements IAccountTransactionOutcome.NewBankAccount


        Using acpm As New DeptorAccountForm(AMAState.DebtorID, DeptorAccountBO.GetByDeptorId(AMAState.DebtorID), Nothing, True, False, Guid.Empty, _manProcId)
            Return acpm.ShowDialog(Me)
        End Using

    End Function

#End Region


#End Region

End Class
End Namespace
