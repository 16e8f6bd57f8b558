' Builds, compares and edits account transaction rows that record a procedure's payments, linking
' them to creditor claims and mail registries. Each Build method creates a fresh AccountDS with
' new rows authored by the current user. BuildClaimPaymentDocument stores the claim payment as a
' negative row and may add a positive partner row that shares a merge_id, through
' AddMergedTransaction. The Find, Sync and Describe methods locate the transaction that a claim
' history entry points to. They then copy that entry's paid sum and date onto the row, or report
' the mismatch as text.
Imports GARTARO.Data.CS.AccountTransaction.Models
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Namespace ManagerProcedureForms
Public Class AccountTransactionHelper
    ''' <summary>
    ''' Tax number written to payer_inn on both postage rows, next to the fixed payer name.
    ''' </summary>
    Private Const RussianPostInn As String = "7724490000"

    ''' <summary>
    ''' Returns Nothing in two cases: when there is neither a dataset with transaction rows nor an
    ''' id to load from, or when the dialog closes with anything but OK. Otherwise the model carries
    ''' the dataset and selection list that the form holds after editing.
    ''' </summary>
    Public Shared Function EditAccountTransaction(ByVal procedureId As Guid, _
                             Optional ByVal accountData As OBVEVO.Data.AccountDS = Nothing, _
                             Optional ByVal transactionId As Guid = Nothing, _
                             Optional ByVal relatedId As Guid = Nothing, _
                             Optional ByVal creditorData As OBVEVO.Data.CreditorRegistryDS = Nothing, _
                             Optional ByVal selectionList As List(Of SelectionInfo) = Nothing, _
                             Optional ByVal isLocked As Boolean = False, _
                             Optional ByVal isDeleted As Boolean = False, _
                             Optional ByVal options As AccountTransactionForm.FormOptions = Nothing, _
                             Optional ByVal owner As IWin32Window = Nothing) _
                                As AccountTransactionModel
        ' An omitted transactionId defaults to Guid.Empty, so a call with no rows and no id takes
        ' the early return.
        If accountData Is Nothing OrElse Not accountData.AccountTransaction.Any() Then
            If transactionId <> Guid.Empty Then
                accountData = OBVEVO.Data.BO.AccountTransactionBO.GetById(transactionId, Nothing)
            Else
                Return Nothing
            End If
        End If

        ' The Using block disposes the form when the dialog closes, so the results are read inside
        ' it.
        Using form As New AccountTransactionForm(procedureId, accountData, transactionId, relatedId, False, isLocked, creditorData, selectionList, isDeleted)
            ' The form's own settings stay in place unless the caller passes options.
            If options IsNot Nothing Then
                form.FormSettings = options
            End If
            If form.ShowDialog(owner) = DialogResult.OK Then
                Dim model As New AccountTransactionModel
                model.AccDS = form.GetAccountDS
                model.SelectionList = form.GetSelectionList
                Return model
            End If
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps queue codes 11 to 15 to the subcategory text for paying a current claim of the first to
    ''' fifth queue. Any other code, e.g. 3, yields an empty string, which BuildClaimPaymentDocument
    ''' then stores as the subcategory.
    ''' </summary>
    Private Shared Function GetQueueSubcategory(ByVal queue As Integer) As String
        Select Case queue
            Case 11
                Return "Погашение текущего требования первой очереди"
            Case 12
                Return "Погашение текущего требования второй очереди"
            Case 13
                Return "Погашение текущего требования третьей очереди"
            Case 14
                Return "Погашение текущего требования четвертой очереди"
            Case 15
                Return "Погашение текущего требования пятой очереди"
            Case Else
                Return String.Empty
        End Select
    End Function


    'возвращает строку не обязательно transaction_type = 1
    Public Shared Function FindTransactionById(ByVal accountData As OBVEVO.Data.AccountDS, ByVal transactionId As Guid) As OBVEVO.Data.AccountDS.AccountTransactionRow
        ' Rows in the Deleted state are filtered out first, because reading their columns throws.
        ' Returns Nothing when no live row has the id.
        Return accountData.AccountTransaction _
               .Where(Function(tr) Not tr.RowState = DataRowState.Deleted) _
               .FirstOrDefault(Function(tr) tr.transaction_id = transactionId)
    End Function

    'возвращает строку не обязательно transaction_type = 1
    'только строку, ссылающуюся на кредиторку по outcome_id
    Public Shared Function FindTransactionByOutcome(ByVal accountData As OBVEVO.Data.AccountDS, ByVal historyRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As OBVEVO.Data.AccountDS.AccountTransactionRow
        ' Matches the history entry's outcome_id against transaction_id and returns Nothing when
        ' no live row matches.
        Return accountData.AccountTransaction _
               .Where(Function(tr) Not tr.RowState = DataRowState.Deleted) _
               .FirstOrDefault(Function(tr) tr.transaction_id = historyRow.outcome_id)
    End Function

    Public Shared Sub SyncPaymentFromClaimHistory(ByVal transaction As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal historyRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)
        ' The amount is compared ignoring sign, so a sign difference alone changes nothing. When
        ' the sums differ the sign is kept: an amount of -500 with sum_paid 700 becomes -700,
        ' while 500 becomes 700.
        If Math.Abs(transaction.amount) <> historyRow.sum_paid Then
            If transaction.amount < 0 Then
                transaction.amount = -1 * historyRow.sum_paid
            Else
                transaction.amount = historyRow.sum_paid
            End If
        End If

        If transaction.payment_date <> historyRow.date_paid Then
            transaction.payment_date = historyRow.date_paid
        End If
    End Sub

    ''' <summary>
    ''' Lists the claim history values that differ from the row, separated by ", ", using the same
    ''' sign-free comparison as SyncPaymentFromClaimHistory. An empty string means the two already
    ''' agree.
    ''' </summary>
    Public Shared Function DescribePaymentDifference(ByVal transaction As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal historyRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As String
        Dim text As New System.Text.StringBuilder
        If Math.Abs(transaction.amount) <> historyRow.sum_paid Then
            ' The format groups thousands and keeps two decimals using the current culture's
            ' separators, e.g. 1234.5 is shown as 1 234,50 or 1,234.50.
            text.AppendFormat("сумма {0:#,0.00} руб.", historyRow.sum_paid)
        End If

        If transaction.payment_date <> historyRow.date_paid Then
            If text.Length > 0 Then text.Append(", ")
            text.AppendFormat("дата платежа {0}", historyRow.date_paid.ToShortDateString)
        End If

        Return text.ToString
    End Function

    ''' <summary>
    ''' Unlike DescribePaymentDifference, the values reported come from transaction, not from other,
    ''' and category is compared too. Amounts are compared ignoring sign, so -100 against 100 is not
    ''' a difference.
    ''' </summary>
    Public Shared Function DescribeRowDifference(ByVal transaction As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal other As OBVEVO.Data.AccountDS.AccountTransactionRow) As String
        Dim text As New System.Text.StringBuilder
        If Math.Abs(transaction.amount) <> Math.Abs(other.amount) Then
            text.AppendFormat("сумма {0:#,0.00} руб.", Math.Abs(transaction.amount))
        End If

        If transaction.payment_date <> other.payment_date Then
            If text.Length > 0 Then text.Append(", ")
            text.AppendFormat("дата платежа {0}", transaction.payment_date.ToShortDateString)
        End If

        If transaction.category <> other.category Then
            If text.Length > 0 Then text.Append(", ")
            text.AppendFormat("вид расхода «{0}»", transaction.category)
        End If

        Return text.ToString
    End Function

    'возвращает, необходимо ли обновить расход по кредиторке на основании переданной строки кредиторки
    Public Shared Function IsClaimLinkedToTransaction(ByVal transaction As OBVEVO.Data.AccountDS.AccountTransactionRow, _
                             ByVal claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) As Boolean
        If transaction Is Nothing OrElse claim Is Nothing Then Return False

        ' A link needs several things at once: the row's cur_claim_id and the claim's
        ' transaction_id must both be set and non-empty, each must point at the other, and the
        ' claim's queue must be one of the current-claim codes handled by GetQueueSubcategory.
        If transaction.Iscur_claim_idNull OrElse transaction.cur_claim_id = Guid.Empty Then Return False
        'проверяем id требования
        If claim.Istransaction_idNull OrElse claim.transaction_id = Guid.Empty Then Return False
        If transaction.transaction_id <> claim.transaction_id OrElse claim.claim_id <> transaction.cur_claim_id Then Return False
        ' Queue codes outside 11 to 15 reject the link even when both ids match.
        If claim.Is_queueNull OrElse claim._queue < 11 OrElse claim._queue > 15 Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Creates a single confirmed postage expense of type 2 for a mail registry. The amount comes
    ''' from the registry's batch amount, and the registry number and name are kept in notes.
    ''' </summary>
    Public Shared Function BuildPostageRegistryDocument(ByVal registry As OBVEVO.Data.MailRegistryDS.MailRegistryRow) As OBVEVO.Data.AccountDS
        'создадим транзакции
        Dim accountData As OBVEVO.Data.AccountDS = New OBVEVO.Data.AccountDS()
        ' A registry with no send date is dated now, and that one value becomes both the
        ' transaction date and the payment date.
        Dim sendDate As DateTime = If(registry.Issend_dateNull, DateTime.Now, registry.send_date)
        Dim transaction As OBVEVO.Data.AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)

        transaction.doctype = "чек Почты России"

        transaction.payer = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
        transaction.payer_inn = RussianPostInn

        transaction.transaction_type = 2
        transaction.transaction_date = sendDate
        transaction.payment_date = sendDate
        transaction.amount = registry.russian_post_batch_amount

        transaction.category = "Почтовые услуги"
        transaction.subcategory = "Отправка корреспонденции"
        transaction.outcome_is_confirmed = True
        transaction.is_outcome_on_procedure = True

        transaction.notes = String.Format("Исходящий номер {0}, {1}", registry.registry_number, registry.registry_name)

        ' The author is stamped before the row joins the table, with the current user passed in
        ' both user positions.
        OBVEVO.Data.AccessInspector.SetRowAuthor(transaction, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
        accountData.AccountTransaction.AddAccountTransactionRow(transaction)

        Return accountData
    End Function

    ''' <summary>
    ''' Builds the same confirmed postage expense as BuildPostageRegistryDocument for one outgoing
    ''' mail item, dated by its send date or by now.
    ''' </summary>
    Public Shared Function BuildPostageOutDocument(ByVal mailOut As OBVEVO.Data.MailOutDS.MailOutRow) As OBVEVO.Data.AccountDS
        'создадим транзакции
        Dim accountData As OBVEVO.Data.AccountDS = New OBVEVO.Data.AccountDS()
        Dim sendDate As DateTime = If(mailOut.Issend_dateNull, DateTime.Now, mailOut.send_date)
        Dim transaction As OBVEVO.Data.AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)

        transaction.doctype = "чек Почты России"

        transaction.payer = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
        transaction.payer_inn = RussianPostInn

        transaction.transaction_type = 2
        transaction.transaction_date = sendDate
        transaction.payment_date = sendDate

        transaction.category = "Почтовые услуги"
        transaction.subcategory = "Отправка корреспонденции"
        transaction.outcome_is_confirmed = True
        transaction.is_outcome_on_procedure = True

        OBVEVO.Data.AccessInspector.SetRowAuthor(transaction, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
        accountData.AccountTransaction.AddAccountTransactionRow(transaction)

        Return accountData
    End Function

    ''' <summary>
    ''' Builds the outgoing payment for the first claim in creditorData, drawn from the procedure's
    ''' main account. When the payer matches the manager's name, the payment may be turned into a
    ''' merged pair with a positive row on the group account.
    ''' </summary>
    Public Shared Function BuildClaimPaymentDocument(ByVal procedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, _
                                   ByVal creditorData As OBVEVO.Data.CreditorRegistryDS, _
                                   ByVal paymentAmount As Decimal, _
                                   ByVal paymentDate As DateTime) As OBVEVO.Data.AccountDS

        Dim startDate As DateTime
        If Not procedure.Isproc_start_resoluteNull Then
            startDate = procedure.proc_start_resolute
        Else
            startDate = procedure.procedure_start
        End If

        'транзакции =================================================
        Dim accounts As OBVEVO.Data.AccountDS = OBVEVO.Data.BO.AccountBO.GetAll(procedure.manproc_id, Nothing, Nothing)
        ' Only the first claim row is used, so creditorData must hold at least one claim or the
        ' index throws.
        Dim claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow = creditorData.CreditorClaim(0)
        ' The main account is the first row flagged is_main or in account_group 1. The group
        ' account is the first row in group 0. If no main account is found, the row gets
        ' Guid.Empty as account_id.
        Dim mainAccount As OBVEVO.Data.AccountDS.AccountRow = accounts.Account.FirstOrDefault(Function(am) am.is_main OrElse (Not am.Isaccount_groupNull AndAlso am.account_group.Equals(1)))
        Dim groupAccount As OBVEVO.Data.AccountDS.AccountRow = accounts.Account.FirstOrDefault(Function(am) Not am.Isaccount_groupNull AndAlso am.account_group.Equals(0))
        ' Only an active debtor account is taken; if there is none, deptor_account_id is set to
        ' Guid.Empty.
        Dim deptorAccount As OBVEVO.Data.DeptorAccountDS.DeptorAccountRow = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(procedure.deptor_id, Nothing).DeptorAccount.FirstOrDefault(Function(da) da.is_active)

        Dim result As OBVEVO.Data.AccountDS = New OBVEVO.Data.AccountDS
        Dim outcome As OBVEVO.Data.AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(result)
        outcome.account_id = If(mainAccount Is Nothing, Guid.Empty, mainAccount.account_id)
        outcome.deptor_account_id = If(deptorAccount Is Nothing, Guid.Empty, deptorAccount.deptor_account_id)
        outcome.transaction_type = 2
        ' Payments are stored as negative whatever sign is passed: both 250 and -250 give -250.
        outcome.amount = -1 * Math.Abs(paymentAmount)
        outcome.transaction_date = paymentDate
        outcome.payment_date = paymentDate
        outcome.category = claim.commitment
        ' _queue is read without a null check, so the claim must have a queue. Codes outside 11 to
        ' 15 give an empty subcategory.
        outcome.subcategory = GetQueueSubcategory(claim._queue)
        outcome.payer = If(claim.Is_nameNull, String.Empty, claim._name)

        ' If the claim has no INN, the INN is taken from the claim's registry record when that
        ' record has a non-empty one; otherwise payer_inn is left unset.
        If claim.Is_innNull Then
            Dim registryData As New OBVEVO.Data.CreditorRegistryDS()
            OBVEVO.Data.BO.CreditorRegistryBO.GetById(claim.registry_id, registryData, Nothing)

            If registryData.CreditorRegistry.Count > 0 Then
                Dim registryRow = registryData.CreditorRegistry(0)
                If Not registryRow.Is_innNull AndAlso Not String.IsNullOrEmpty(registryRow._inn) Then
                    outcome.payer_inn = registryRow._inn
                End If
            End If
        Else
            outcome.payer_inn = claim._inn
        End If

        outcome.is_outcome_on_procedure = False
        ' cur_claim_id ties the expense back to the claim, and IsClaimLinkedToTransaction checks
        ' that link.
        outcome.cur_claim_id = claim.claim_id
        OBVEVO.Data.AccessInspector.SetRowAuthor(outcome, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
        result.AccountTransaction.AddAccountTransactionRow(outcome)

        'merge ==================================================================
        Dim managerName As String = OBVEVO.Data.BO.ManagerBO.GetManagerName(procedure.manager_id, False, Nothing, False, Nothing)
        ' Merging depends on whether the claim already has a transaction. If it has a
        ' transaction_id, merging happens only when that transaction sits on the group account and
        ' the payer is the manager. If it has none, merging happens whenever the payer is the
        ' manager and the category is not a reward.
        If Not claim.Istransaction_idNull _
            AndAlso Not claim.transaction_id.Equals(Guid.Empty) Then
            If groupAccount IsNot Nothing _
                AndAlso OBVEVO.Data.BO.AccountTransactionBO.GetById(claim.transaction_id, Nothing).AccountTransaction.Count > 0 _
                AndAlso OBVEVO.Data.BO.AccountTransactionBO.GetById(claim.transaction_id, Nothing).AccountTransaction(0).account_id.Equals(groupAccount.account_id) _
                AndAlso outcome.payer = managerName Then
                AddMergedTransaction(result, outcome, groupAccount)
            End If
        ElseIf outcome.payer = managerName AndAlso Not IsRewardCategory(outcome.category) Then
            AddMergedTransaction(result, outcome, groupAccount)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Uses an exact, case-sensitive match against the listed reward names; a null or empty
    ''' category is never a reward.
    ''' </summary>
    Private Shared Function IsRewardCategory(ByVal category As String) As Boolean
        If String.IsNullOrEmpty(category) Then Return False

        Return {"Вознаграждение",
                "Вознаграждение финансового управляющего",
                "Вознаграждение временного управляющего",
                "Вознаграждение конкурсного управляющего",
                "Вознаграждение внешнего управляющего",
                "Вознаграждение арбитражному управляющему"}.Contains(category)
    End Function

    ''' <summary>
    ''' Pairs outcome with a new row through a fresh shared merge_id and switches both rows to type
    ''' 3. The new row copies outcome's dates, category, subcategory and claim link, and takes the
    ''' positive amount on the given account (Guid.Empty when the account is Nothing). For example,
    ''' an outcome of -250 gets a partner of 250.
    ''' </summary>
    Private Shared Sub AddMergedTransaction(ByVal accountData As OBVEVO.Data.AccountDS, ByVal outcome As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal account As OBVEVO.Data.AccountDS.AccountRow)
        Dim t2 As OBVEVO.Data.AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)

        outcome.merge_id = Guid.NewGuid
        t2.merge_id = outcome.merge_id
        outcome.transaction_type = 3
        t2.transaction_type = 3
        t2.account_id = If(account Is Nothing, Guid.Empty, account.account_id)
        t2.transaction_date = outcome.transaction_date
        t2.amount = Math.Abs(outcome.amount)
        t2.transaction_date = outcome.transaction_date
        t2.payment_date = outcome.payment_date
        t2.category = outcome.category
        t2.subcategory = outcome.subcategory
        t2.is_outcome_on_procedure = False
        t2.cur_claim_id = outcome.cur_claim_id
        OBVEVO.Data.AccessInspector.SetRowAuthor(t2, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
        accountData.AccountTransaction.AddAccountTransactionRow(t2)
    End Sub

End Class
End Namespace
