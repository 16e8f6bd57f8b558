' Creates, edits and compares account transaction rows for creditor claims and mail postings.
' EditAccountTransaction loads the data when none is passed and opens a modal editing form,
' returning a model only when the user confirms with OK. The finder, sync and describe helpers
' match transaction rows that are not deleted to claim history rows through transaction_id, then
' either copy the paid sum and date across or build Russian text listing what differs. The factory
' methods each return a fresh AccountDS whose new rows carry the current workspace user as author;
' nothing is saved here.
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class TransactionHelper

    ''' <summary>
    ''' Every optional Guid defaults to Guid.Empty, because Nothing converts to the empty Guid for
    ''' this value type.
    ''' </summary>
    Public Shared Function EditAccountTransaction(ByVal manprocId As System.Guid, Optional ByVal accountData As OBVEVO.Data.AccountDS = Nothing, _
                              Optional ByVal transactionId As System.Guid = Nothing, Optional id As Guid = Nothing, _
                              Optional creditorRegistry As OBVEVO.Data.CreditorRegistryDS = Nothing, _
                              Optional selectionList As List(Of GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty.SelectionInfo) = Nothing, _
                              Optional groupFlag As Boolean = False, _
                              Optional extraFlag As Boolean = False, _
                              Optional options As AccountTransactionForm.FormOptions = Nothing, _
                              Optional owner As System.Windows.Forms.IWin32Window = Nothing) As GARTARO.Data.CS.AccountTransaction.Models.AccountTransactionModel

        ' A missing or empty data set is reloaded by transactionId. With no id to load by, the
        ' method returns Nothing without showing the form.
        If accountData Is Nothing OrElse Not accountData.AccountTransaction.Any Then
            If transactionId <> Guid.Empty Then
                accountData = OBVEVO.Data.BO.AccountTransactionBO.GetById(transactionId, Nothing)
            Else
                Return Nothing
            End If
        End If

        ' Using disposes the form on every path, including the early Return inside the block.
        Using _form = New AccountTransactionForm(manprocId, accountData, transactionId, id, False, groupFlag, creditorRegistry, selectionList, extraFlag)

            ' Form settings are replaced only when options are given, so otherwise the form keeps
            ' its own defaults.
            If Not options Is Nothing Then
                _form.FormSettings = options
            End If
            ' Any result other than OK falls through to Nothing. On OK the model bundles the
            ' form's account data set with its selection list.
            If _form.ShowDialog(owner) = DialogResult.OK Then
                Return New GARTARO.Data.CS.AccountTransaction.Models.AccountTransactionModel() With {.AccDS = _form.GetAccountDS, .SelectionList = _form.GetSelectionList}
            End If
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the queue values 11 through 15 to fixed subcategory texts. Every other value, such as
    ''' 10 or 16, returns an empty string, which then becomes the subcategory in
    ''' CreatePaymentTransactions.
    ''' </summary>
    Private Shared Function GetQueueSubcategory(ByVal queue As Integer) As String

        Dim result As String = String.Empty
        Select Case queue
            Case 11 : result = "Погашение текущего требования первой очереди"
            Case 12 : result = "Погашение текущего требования второй очереди"
            Case 13 : result = "Погашение текущего требования третьей очереди"
            Case 14 : result = "Погашение текущего требования четвертой очереди"
            Case 15 : result = "Погашение текущего требования пятой очереди"
        End Select

        Return result
    End Function


    ''' <summary>
    ''' Deleted rows are filtered out before transaction_id is read, because reading a column of a
    ''' deleted DataRow throws. Returns Nothing when no live row matches.
    ''' </summary>
    Public Shared Function FindTransactionById(ByVal accountData As OBVEVO.Data.AccountDS, ByVal transactionId As System.Guid) As OBVEVO.Data.AccountDS.AccountTransactionRow
        Return accountData.AccountTransaction.Where(Function(row) Not row.RowState = DataRowState.Deleted).FirstOrDefault(Function(account) account.transaction_id = transactionId)
    End Function

    ''' <summary>
    ''' Same search as FindTransactionById, keyed on the history row's outcome_id.
    ''' </summary>
    Public Shared Function FindTransactionByOutcome(ByVal accountData As OBVEVO.Data.AccountDS, ByVal _row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As OBVEVO.Data.AccountDS.AccountTransactionRow

        Return accountData.AccountTransaction.Where(Function(row) Not row.RowState = DataRowState.Deleted).FirstOrDefault(Function(account) account.transaction_id = _row.outcome_id)
    End Function

    ''' <summary>
    ''' Makes the transaction match the claim history row. Sum_paid is compared with the amount's
    ''' absolute value, so the amount's sign alone never counts as a difference. When the magnitudes
    ''' differ, the sign of the old amount is kept: -300 becomes -500 and 300 becomes 500 when
    ''' sum_paid is 500. A zero amount takes the positive branch.
    ''' </summary>
    Public Shared Sub SyncTransactionWithClaimHistory(ByVal acc_tr_row As OBVEVO.Data.AccountDS.AccountTransactionRow _
                          , ByVal _row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)

        If Math.Abs(CType(acc_tr_row.amount, Decimal)) <> _row.sum_paid Then
            If CType(acc_tr_row.amount, Decimal) < 0 Then
                acc_tr_row.amount = -_row.sum_paid
            Else
                acc_tr_row.amount = _row.sum_paid
            End If
        End If
        ' The date is written only when it differs, using the same test as
        ' DescribeClaimHistoryDifference.
        If CType(acc_tr_row.payment_date, Date) <> _row.date_paid Then
            acc_tr_row.payment_date = _row.date_paid
        End If
    End Sub

    ''' <summary>
    ''' Uses the same two tests as SyncTransactionWithClaimHistory and lists the history's values,
    ''' sum first, then date, joined by ", ". An empty string means a sync would change nothing. The
    ''' sum is formatted with group separators and two decimals, so 1234.5 prints as 1 234,50 or
    ''' 1,234.50 depending on the current culture.
    ''' </summary>
    Public Shared Function DescribeClaimHistoryDifference(ByVal acc_tr_row As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal _row As OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As String
        Dim sb As New System.Text.StringBuilder

        If Math.Abs(CType(acc_tr_row.amount, Decimal)) <> _row.sum_paid Then
            sb.AppendFormat("сумма {0:#,0.00} руб.", _row.sum_paid)
        End If
        If CType(acc_tr_row.payment_date, Date) <> _row.date_paid Then
            If sb.Length > 0 Then
                sb.Append(", ")
            End If
            sb.AppendFormat("дата платежа {0}", _row.date_paid.ToShortDateString())
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Compares an edited row with its original and reports the edited row's values. Amounts are
    ''' compared by magnitude, so flipping only the sign is not reported. Unlike the claim history
    ''' version, this one also compares the category.
    ''' </summary>
    Public Shared Function DescribeTransactionDifference(ByVal acc_tr_row As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal acc_tr_row_orig As OBVEVO.Data.AccountDS.AccountTransactionRow) As String
        Dim sb As New System.Text.StringBuilder

        If Math.Abs(CType(acc_tr_row.amount, Decimal)) <> Math.Abs(CType(acc_tr_row_orig.amount, Decimal)) Then
            sb.AppendFormat("сумма {0:#,0.00} руб.", Math.Abs(CType(acc_tr_row.amount, Decimal)))
        End If
        If CType(acc_tr_row.payment_date, Date) <> acc_tr_row_orig.payment_date Then
            If sb.Length > 0 Then
                sb.Append(", ")
            End If
            sb.AppendFormat("дата платежа {0}", acc_tr_row.payment_date.ToShortDateString())
        End If
        If acc_tr_row.category <> acc_tr_row_orig.category Then
            If sb.Length > 0 Then
                sb.Append(", ")
            End If
            sb.AppendFormat("вид расхода «{0}»", acc_tr_row.category)
        End If
        Return sb.ToString()

    End Function

    ''' <summary>
    ''' True only when the two rows point at each other through non-empty ids and the claim's queue
    ''' lies in 11–15, the range GetQueueSubcategory has texts for. The null checks come first
    ''' because reading a null column through a typed property throws.
    ''' </summary>
    Public Shared Function IsQueueClaimTransaction(ByVal acc_tr_row As OBVEVO.Data.AccountDS.AccountTransactionRow, ByVal cred_claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow) As Boolean
        If acc_tr_row Is Nothing OrElse cred_claim Is Nothing Then
            Return False
        End If

        If acc_tr_row.Iscur_claim_idNull OrElse acc_tr_row.cur_claim_id = Guid.Empty Then
            Return False
        End If

        If cred_claim.Istransaction_idNull OrElse cred_claim.transaction_id = Guid.Empty Then
            Return False
        End If

        ' Both links must agree: a transaction tied to some other claim, or a claim tied to some
        ' other transaction, is rejected.
        If acc_tr_row.transaction_id <> cred_claim.transaction_id OrElse cred_claim.claim_id <> acc_tr_row.cur_claim_id Then
            Return False
        End If

        If cred_claim.Is_queueNull OrElse cred_claim._queue < 11 OrElse cred_claim._queue > 15 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds an unsaved data set holding one confirmed expense for a mail registry batch. The
    ''' amount comes from the batch, and the notes carry the registry number and name.
    ''' </summary>
    Public Shared Function CreateMailPostingTransaction(ByVal _row As OBVEVO.Data.MailRegistryDS.MailRegistryRow) As OBVEVO.Data.AccountDS
        Dim accountData As New OBVEVO.Data.AccountDS
        Dim op_date As DateTime = If(_row.Issend_dateNull, Date.Now, _row.send_date) 'Если дата отправление не определена - берем текущую дату

        ' The row is created against accountData's table but is attached only after all fields are
        ' filled in.
        Dim new_account_transaction_row As AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)

        new_account_transaction_row.doctype = "чек Почты России"
        new_account_transaction_row.payer = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
        new_account_transaction_row.transaction_type = 2
        new_account_transaction_row.transaction_date = op_date
        new_account_transaction_row.payment_date = op_date
        new_account_transaction_row.amount = _row.russian_post_batch_amount
        new_account_transaction_row.category = "Почтовые услуги"
        new_account_transaction_row.subcategory = "Отправка корреспонденции"
        new_account_transaction_row.outcome_is_confirmed = True
        new_account_transaction_row.is_outcome_on_procedure = True 'Не зависимо от даты по умолчанию устанавливаем - расход в деле

        new_account_transaction_row.notes = String.Format("Исходящий номер {0}, {1}", _row.registry_number, _row.registry_name)
        AccessInspector.SetRowAuthor(new_account_transaction_row, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)

        accountData.AccountTransaction.AddAccountTransactionRow(new_account_transaction_row)

        Return accountData
    End Function

    ''' <summary>
    ''' Fills the same fields as CreateMailPostingTransaction but sets neither amount nor notes, so
    ''' these keep whatever values the new row already has.
    ''' </summary>
    Public Shared Function CreateMailOutTransaction(ByVal _row As MailOutDS.MailOutRow) As AccountDS

        Dim op_date As DateTime = If(_row.Issend_dateNull, Date.Now, _row.send_date) 'Если дата отправление не определена - берем текущую дату
        Dim accountData As New OBVEVO.Data.AccountDS
        Dim new_account_transaction_row As AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)

        new_account_transaction_row.doctype = "чек Почты России"
        new_account_transaction_row.payer = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
        new_account_transaction_row.transaction_type = 2
        new_account_transaction_row.transaction_date = op_date
        new_account_transaction_row.payment_date = op_date
        new_account_transaction_row.category = "Почтовые услуги"
        new_account_transaction_row.subcategory = "Отправка корреспонденции"
        new_account_transaction_row.outcome_is_confirmed = True
        new_account_transaction_row.is_outcome_on_procedure = True 'Не зависимо от даты по умолчанию устанавливаем - расход в деле
        AccessInspector.SetRowAuthor(new_account_transaction_row, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)

        accountData.AccountTransaction.AddAccountTransactionRow(new_account_transaction_row)

        Return accountData
    End Function

    ''' <summary>
    ''' Builds the payment on a current claim for the first claim row of the registry data set. If
    ''' the claim's linked transaction sits on the credit account, a second, paired deposit row is
    ''' added.
    ''' </summary>
    Public Shared Function CreatePaymentTransactions(ByVal _row As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, _
                              ByVal _creditorRegistryDS As OBVEVO.Data.CreditorRegistryDS, _
                              ByVal paymentSum As Decimal, _
                              ByVal paymentDate As Date) As OBVEVO.Data.AccountDS

        ' The resolution start date is preferred, with procedure_start as the fallback; this date
        ' decides is_outcome_on_procedure below.
        Dim op_date = If(_row.Isproc_start_resoluteNull, _row.procedure_start, _row.proc_start_resolute)
        Dim accountrDS = OBVEVO.Data.BO.AccountBO.GetAll(_row.manproc_id, Nothing)
        ' Only the first claim row is used, so the registry data set must hold at least one claim.
        Dim _creditorClaimRow = _creditorRegistryDS.CreditorClaim(0)
        ' The debit account is the first account, in table order, that is marked main or has group
        ' 1.
        Dim _debetAccount = accountrDS.Account.FirstOrDefault(Function(_accountrow) _accountrow.is_main OrElse (Not _accountrow.Isaccount_groupNull AndAlso _accountrow.account_group.Equals(1)))
        ' The credit account is the first account in group 0. It is used only when building the
        ' paired row.
        Dim _creditAccount = accountrDS.Account.FirstOrDefault(Function(_accountrow) Not _accountrow.Isaccount_groupNull AndAlso _accountrow.account_group.Equals(0))
        Dim _debetDeptorAccountDS = OBVEVO.Data.BO.DeptorAccountBO.GetByDeptorId(_row.deptor_id).DeptorAccount
        Dim _debetDeptorAccount = _debetDeptorAccountDS.FirstOrDefault(Function(_deptorAccountRow) _deptorAccountRow.is_active)

        Dim accountData As New OBVEVO.Data.AccountDS
        Dim account_transaction_row As AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)
        ' Accounts that were not found are stored as Guid.Empty rather than left null.
        account_transaction_row.account_id = If(_debetAccount Is Nothing, Guid.Empty, _debetAccount.account_id)
        account_transaction_row.deptor_account_id = If(_debetDeptorAccount Is Nothing, Guid.Empty, _debetDeptorAccount.deptor_account_id)
        account_transaction_row.transaction_type = 2
        ' The amount is always stored as negative, whatever sign paymentSum has. Both 500 and -500 give
        ' -500.
        account_transaction_row.amount = (-1) * Math.Abs(paymentSum)
        account_transaction_row.transaction_date = paymentDate
        account_transaction_row.payment_date = paymentDate
        account_transaction_row.category = _creditorClaimRow.commitment
        ' A queue outside 11–15 leaves the subcategory empty.
        account_transaction_row.subcategory = GetQueueSubcategory(CInt(_creditorClaimRow._queue))
        account_transaction_row.payer = If(_creditorClaimRow.Is_nameNull, String.Empty, _creditorClaimRow._name)
        'Устанавливаем расход в дело для расхода в текущих требованиях опеределяя исходя из того, расход пришел до или после начала ЭО
        account_transaction_row.is_outcome_on_procedure = _creditorClaimRow.claim_date >= op_date
        account_transaction_row.cur_claim_id = _creditorClaimRow.claim_id
        AccessInspector.SetRowAuthor(account_transaction_row, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)

        accountData.AccountTransaction.AddAccountTransactionRow(account_transaction_row)

        ' The manager's name is compared with the payer below to decide whether the paired row is
        ' built.
        Dim ArbMngrName = OBVEVO.Data.BO.ManagerBO.GetManagerName(_row.manager_id, False, Nothing, False, Nothing)

        ' The paired row is added only when all of these hold: the claim has a non-empty
        ' transaction_id, that transaction exists in storage, its first row lies on the credit
        ' account, and the claim's payer equals the manager's name.
        If Not _creditorClaimRow.Istransaction_idNull Then
            If Not _creditorClaimRow.transaction_id.Equals(Guid.Empty) AndAlso OBVEVO.Data.BO.AccountTransactionBO.GetById(_creditorClaimRow.transaction_id, Nothing).AccountTransaction.Count > 0 Then
                If _creditAccount IsNot Nothing AndAlso OBVEVO.Data.BO.AccountTransactionBO.GetById(_creditorClaimRow.transaction_id, Nothing).AccountTransaction(0).account_id.Equals(_creditAccount.account_id) AndAlso account_transaction_row.payer = ArbMngrName Then
                    Dim new_account_transaction_row_deposit As AccountDS.AccountTransactionRow = OBVEVO.Data.BO.AccountTransactionBO.NewAccountTransactionRow(accountData)
                    ' A fresh merge_id shared by both rows links them as one pair. Both rows then
                    ' get type 3, replacing the type 2 set earlier on the first row.
                    account_transaction_row.merge_id = Guid.NewGuid
                    new_account_transaction_row_deposit.merge_id = account_transaction_row.merge_id
                    account_transaction_row.transaction_type = 3
                    new_account_transaction_row_deposit.transaction_type = 3
                    new_account_transaction_row_deposit.account_id = If(_creditAccount Is Nothing, Guid.Empty, _creditAccount.account_id)
                    new_account_transaction_row_deposit.transaction_date = account_transaction_row.transaction_date
                    ' The deposit mirrors the payment with a positive amount: a paymentSum of 500
                    ' gives -500 on the debit side and +500 here, with the same dates, category,
                    ' subcategory and claim link.
                    new_account_transaction_row_deposit.amount = Math.Abs(account_transaction_row.amount)
                    new_account_transaction_row_deposit.transaction_date = account_transaction_row.transaction_date
                    new_account_transaction_row_deposit.payment_date = account_transaction_row.payment_date
                    new_account_transaction_row_deposit.category = account_transaction_row.category
                    new_account_transaction_row_deposit.subcategory = account_transaction_row.subcategory
                    new_account_transaction_row_deposit.is_outcome_on_procedure = account_transaction_row.is_outcome_on_procedure
                    new_account_transaction_row_deposit.cur_claim_id = account_transaction_row.cur_claim_id
                    AccessInspector.SetRowAuthor(new_account_transaction_row_deposit, WorkspaceState.CurrentUser, True, WorkspaceState.CurrentUser)
                    accountData.AccountTransaction.AddAccountTransactionRow(new_account_transaction_row_deposit)
                End If
            End If
        End If

        ' Returns one row, or two when the paired deposit was added; nothing has been saved to
        ' storage.
        Return accountData
    End Function

End Class
End Namespace
