' Keeps a creditor claim on this form in step with its linked account transaction, in both
' directions. LinkTransaction finds or loads the linked transaction or its merge group and opens
' the transaction editor without saving to the database. When the editor returns,
' SyncClaimWithTransaction copies sum, date and category back into the claim fields or a payment
' history row. RecalculateRests then refreshes the paid total, running rests, link captions and
' toolbar. RefreshClaimFields and its Sync helpers push edits the other way, onto the linked
' history row and transaction. ValidateClaim checks the sum against _claimSum, the paid total that
' RecalculateRests sets.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports GARTARO.Data.CS.AccountTransaction.Models
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class ClaimEditForm
    Inherits Form

    ''' <summary>
    ''' A Nothing claimhist means the link lives in the claim row's transaction_id; otherwise it
    ''' lives in that history row's outcome_id, and every change below goes to that one place.
    ''' </summary>
    Private Sub LinkTransaction(claimExactIdsLinkClicked As Guid, Optional claimhist As CreditorRegistryDS.CreditorClaimHistoryRow = Nothing)

        ' _linkedTransactionId is the transaction this form was opened from, so editing it again
        ' from here is refused.
        If Me._linkedTransactionId = claimExactIdsLinkClicked Then
            Alert.Info(Me, "Окно со связанным расходом уже открыто!")
            Return
        End If

        Dim accDS_final As New AccountDS()

        ' The local search covers only type 3 rows. Any other type goes to the database lookup
        ' below, even when it is already present locally.
        Dim accTransRowClick As AccountDS.AccountTransactionRow =
            GetAccountDS.AccountTransaction.
                Where(Function(it) it.transaction_type = 3).
                FirstOrDefault(Function(it) it.transaction_id = claimExactIdsLinkClicked) 'найдём в выбранном acc.rvw трансферт

        If accTransRowClick Is Nothing Then 'если в данном рв её нет - то найдём по базе
            ' Each loaded row is stamped with the current claim id, and the last one becomes the
            ' clicked row. Merging the rows into the form's dataset lets later lookups find them
            ' without another database trip.
            Dim accDS_Clicked As AccountDS = AccountTransactionBO.GetById(claimExactIdsLinkClicked, Nothing)
            If accDS_Clicked.AccountTransaction.Any Then
                For Each findedLinkedTransfer As AccountDS.AccountTransactionRow In accDS_Clicked.AccountTransaction
                    findedLinkedTransfer.cur_claim_id = GetClaimRow.claim_id
                    accTransRowClick = findedLinkedTransfer
                Next

                GetAccountDS.AccountTransaction.Merge(accDS_Clicked.AccountTransaction)
            Else
                ' When the database has no such transaction, the dangling link is cleared from
                ' whichever row held it, and the rests are recalculated before leaving.
                Alert.Info(Me, "В базе отсутствует связанный расход, связь будет стёрта!")
                If claimhist Is Nothing Then
                    GetClaimRow.Settransaction_idNull()
                Else
                    claimhist.Setoutcome_idNull()
                End If
                Me.RecalculateRests()
                Return
            End If
        End If

        ' A row without a merge id is edited alone. Otherwise every non-type-3 row sharing its
        ' merge_id is sent to the editor instead, and the clicked type 3 row itself is not
        ' imported.
        If accTransRowClick.Ismerge_idNull OrElse accTransRowClick.merge_id = Guid.Empty Then
            accDS_final.AccountTransaction.ImportRow(accTransRowClick)
        Else
            For Each accTransGroupByRowLinked As AccountDS.AccountTransactionRow In
                GetAccountDS.AccountTransaction.
                    Where(Function(it) it.transaction_type <> 3).
                    Where(Function(it) it.merge_id = accTransRowClick.merge_id)
                accDS_final.AccountTransaction.ImportRow(accTransGroupByRowLinked)
            Next
        End If

        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.DMAccountTraintionBtnOutcomeLinked, Nothing)
        Dim formOptions As AccountTransactionForm.FormOptions
        Dim acEditForm As AccountTransactionModel

        formOptions = New AccountTransactionForm.FormOptions()
        ' DontSaveInDB keeps the editor's changes in the returned dataset, which is merged into
        ' GetAccountDS further down.
        formOptions.AddSettingFlag(AccountTransactionForm.FieldOptions.DontSaveInDB)
        acEditForm = TransactionHelper.EditAccountTransaction(_creditorId,
                           accDS_final,
                           claimExactIdsLinkClicked,
                           _claimId,
                           GetCreditorRegDS,
                           GetSelectionList,
                           True,
                           False,
                           formOptions,
                           Me)

        ' When the editor returns Nothing, neither the claim nor the datasets are touched.
        If acEditForm IsNot Nothing Then
            _selectionList = acEditForm.SelectionList
            ' Syncing runs before the merge. That way SyncClaimWithTransaction still compares the
            ' edited rows against the account the transfer held before editing.
            Me.SyncClaimWithTransaction(acEditForm.AccDS, claimhist)
            GetAccountDS.Merge(acEditForm.AccDS)
            Me.RecalculateRests()
        End If
    End Sub

    Private Sub SyncClaimWithTransaction(accountDS As AccountDS, Optional claimhist As CreditorRegistryDS.CreditorClaimHistoryRow = Nothing)
        ' Only the first edited row drives the sync. First throws when the returned dataset is
        ' empty.
        Dim trans As AccountDS.AccountTransactionRow = accountDS.AccountTransaction.First()

        Dim changedField As Boolean = False

        ' The form's own fields are updated when the link is the claim's own, or when the history
        ' row points at the claim's transaction. Any other history row is synced on its own in the
        ' Else branch.
        If claimhist Is Nothing OrElse
                (Not GetClaimRow.Istransaction_idNull AndAlso GetClaimRow.transaction_id = claimhist.outcome_id) Then

            Dim strbuildBackChanged As New Text.StringBuilder
            If accountDS.AccountTransaction.Count = 1 Then

                ' For a single edited row, this compares its account with the type 3 row of the
                ' same merge group. First throws if no such transfer exists locally.
                If GetAccountDS.AccountTransaction.
                                                    Where(Function(it) it.transaction_type = 3).
                                                    First(Function(it) it.merge_id = trans.merge_id).account_id <>
                   trans.account_id Then

                    Dim AnaliticAccount As AccountDS.AccountRow = GetAccountDS.Account.First(Function(it) it.account_id = trans.account_id)
                    ' Moving the money to the account with this exact name deletes the history
                    ' row, which the status text reports as "НЕ погашено". Otherwise, if no live
                    ' history row exists, a new one is created and reported as "ПОГАШЕНО".
                    ' changedField suppresses the detailed payment diff below.
                    If AnaliticAccount.account_name = "Собственные средства АУ" Then
                        'наиболее верный вариант пометить требования удалить, так как счетов 43 для алиментов и штрафов может быть несколько.
                        claimhist?.Delete()
                        changedField = True
                    ElseIf Not GetCreditorRegDS.CreditorClaimHistory.Where(Function(it) it.RowState <> DataRowState.Deleted).Any() Then
                        claimhist = Me.CreateHistoryRow()
                        changedField = True
                    End If
                End If
            End If

            ' The message is built before the fields are overwritten, so it reports the
            ' transaction's new values. Amounts are compared by absolute value. For example, field
            ' 1000 and amount -1500 give "сумма требования 1 500,00 руб.".
            If Not ValidationContext.CurrencyIsValid(txtClaimSum) OrElse CDbl(txtClaimSum.Text) <> Math.Abs(trans.amount) Then
                strbuildBackChanged.AppendFormat("сумма требования {0:#,0.00} руб.", Math.Abs(trans.amount))
            End If

            If CDate(mtbClaimDate.Text) <> trans.payment_date Then
                If strbuildBackChanged.Length > 0 Then strbuildBackChanged.Append(", ")
                strbuildBackChanged.AppendFormat("дата требования {0}", trans.payment_date.ToShortDateString)
            End If

            If cbCommitment.Text <> trans.category Then
                If strbuildBackChanged.Length > 0 Then strbuildBackChanged.Append(", ")
                strbuildBackChanged.AppendFormat("назначение «{0}»", trans.category)
            End If

            If claimhist IsNot Nothing AndAlso Not changedField Then
                Dim msge As String = ClaimHistoryHelper.DescribePaymentChanges(claimhist, trans)
                If Not String.IsNullOrEmpty(msge) Then
                    If strbuildBackChanged.Length > 0 Then strbuildBackChanged.AppendLine(",")
                    strbuildBackChanged.Append(msge)
                End If
            End If

            ' A deleted row reads as "НЕ погашено", and a kept or created row as "ПОГАШЕНО".
            If changedField AndAlso claimhist IsNot Nothing Then
                strbuildBackChanged.AppendLine()
                strbuildBackChanged.AppendFormat("Статус текущего требования изменится на ""{0}""",
                        IIf(claimhist.RowState = DataRowState.Deleted, "НЕ погашено", "ПОГАШЕНО"))
            End If

            If strbuildBackChanged.Length > 0 Then
                Alert.Info(Me, $"Внесены изменения в связанное текущее требование:{vbCrLf}{strbuildBackChanged.ToString}")
            End If

            ' The same three checks are repeated so the fields change only after the user has seen
            ' the message.
            If Not ValidationContext.CurrencyIsValid(txtClaimSum) OrElse CDbl(txtClaimSum.Text) <> Math.Abs(trans.amount) Then
                txtClaimSum.Text = Math.Abs(trans.amount)
            End If

            If CDate(mtbClaimDate.Text) <> trans.payment_date Then
                mtbClaimDate.Text = trans.payment_date
            End If

            If cbCommitment.Text <> trans.category Then
                cbCommitment.SetValue(trans.category)
            End If
        Else
            ' Here only the history row changes, and the form's claim fields stay as they are.
            Dim msge As String = ClaimHistoryHelper.DescribePaymentChanges(claimhist, trans)
            If Not String.IsNullOrEmpty(msge) Then
                Alert.Info(Me, $"Внесены изменения в связанное текущее требование:{vbCrLf}{msge}")
            End If

            ClaimHistoryHelper.SyncPaymentFromTransaction(claimhist, trans)
        End If

        ' The checkbox is reset from the claim row. The collateral link text is rebuilt from the
        ' selection list, which LinkTransaction may have replaced with the editor's.
        If cbMortgagedProperty.Checked <> GetClaimRow.is_mortgaged_property Then
            cbMortgagedProperty.Checked = GetClaimRow.is_mortgaged_property
        End If

        linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
    End Sub

    ''' <summary>
    ''' The link is hidden when the claim has no transaction. It is also hidden when a live history
    ''' row already uses that transaction as its outcome, since the payment grid then shows the
    ''' link. Nothing changes while there is no claim row.
    ''' </summary>
    Public Sub UpdateLinkVisibility()
        If GetClaimRow IsNot Nothing Then
            If GetClaimRow.Istransaction_idNull OrElse GetClaimRow.transaction_id = Guid.Empty Then
                linkAccountTransaction.Visible = False
                linkAccountTransaction.Enabled = False
            Else
                Dim hist As CreditorRegistryDS.CreditorClaimHistoryRow =
                        GetCreditorRegDS.CreditorClaimHistory.
                            Where(Function(it) it.RowState <> DataRowState.Deleted).
                            FirstOrDefault(Function(it) it.outcome_id = GetClaimRow.transaction_id)
                linkAccountTransaction.Visible = hist Is Nothing
                linkAccountTransaction.Enabled = linkAccountTransaction.Visible
            End If
        End If
    End Sub


    ''' <summary>
    ''' The claim date may not be later than the earliest payment date. The sum must be a currency
    ''' of at least 0.01, and it is compared with _claimSum, so RecalculateRests should run first.
    ''' The OK button follows the overall result.
    ''' </summary>
    Private Function ValidateClaim() As Boolean
        Dim validCtx As New ValidationContext(tipValidation)
        pvCreditor.ControlValidate(validCtx.ValidateRequired(linkCreditor.txtText, -1, False))
        validCtx.ValidateRequired(mtbClaimDate)
        validCtx.ValidateDate(mtbClaimDate, False)

        Dim candidateDateMin As Date? = ClaimHistoryHelper.GetEarliestPaymentDate(GetCreditorRegDS)
        If candidateDateMin.HasValue Then validCtx.ValidateDateMax(mtbClaimDate, candidateDateMin.Value, "Дата возникновения требования не может быть позже, чем дата погашения")

        validCtx.ValidateRequired(txtClaimSum, -1, False)
        validCtx.ValidateCurrency(txtClaimSum, 0.01, Double.MaxValue)

        Dim tempSum As Decimal = 0
        If Decimal.TryParse(txtClaimSum.Text, tempSum) Then
            validCtx.ValidateIf(txtClaimSum, tempSum < _claimSum,
                                "Сумма требования не может быть меньше суммы погашений")
        Else
            validCtx.ValidateIf(txtClaimSum, False, "Введенное значение не является числом")
        End If

        btnOK.Enabled = validCtx.Validated

        Return validCtx.Validated
    End Function


    ''' <summary>
    ''' Confirmed history rows are walked in date_paid order, and each row's sum_paid is subtracted
    ''' from the claim sum to give its rest. For example, a claim of 1000 with payments of 300 and
    ''' then 200 gives rests of 700 and 500. When the claim sum is invalid or below the total paid,
    ''' every rest is set to null.
    ''' </summary>
    Private Sub RecalculateRests()
        _claimSum = ClaimHistoryHelper.GetTotalPaid(GetCreditorRegDS)
        Dim sumTotal As Decimal = If(ValidationContext.CurrencyIsValid(txtClaimSum), CDec(txtClaimSum.Text), 0D)
        Dim isSumTotalGreater As Boolean = sumTotal >= _claimSum

        For Each ueinfo As CreditorRegistryDS.CreditorClaimHistoryRow In
                GetCreditorRegDS.CreditorClaimHistory.
                Where(Function(it) it._outcome_is_confirmed).
                OrderBy(Function(it) it.date_paid)

            Dim ueinfoCurRowState As DataRowState = ueinfo.RowState
            ' The caption depends on the linked row's type: type 2 reads as an expense, type 3 as
            ' a fund transfer, and unconfirmed rows get the "неподтверждённый" variant.
            If If(ueinfo.Isoutcome_idNull, Guid.Empty, ueinfo.outcome_id) = Guid.Empty Then
                ueinfo.Item("acc_transaction_link") = String.Empty
            Else
                Dim acctr As AccountDS.AccountTransactionRow = TransactionHelper.FindTransactionByOutcome(GetAccountDS, ueinfo)
                If acctr Is Nothing Then
                    ueinfo.Item("acc_transaction_link") = String.Empty
                ElseIf acctr.transaction_type = 2 AndAlso Not acctr.outcome_is_confirmed Then
                    ueinfo.Item("acc_transaction_link") = "Связанный неподтверждённый расход"
                ElseIf acctr.transaction_type = 3 AndAlso Not acctr.outcome_is_confirmed Then
                    ueinfo.Item("acc_transaction_link") = "Связанный неподтверждённый перенос ДС"
                ElseIf acctr.transaction_type = 3 Then
                    ueinfo.Item("acc_transaction_link") = "Связанный перенос ДС"
                Else
                    ueinfo.Item("acc_transaction_link") = "Связанный расход"
                End If
            End If

            If ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso isSumTotalGreater Then
                sumTotal -= ueinfo.sum_paid
                If ueinfo.sum_rest <> sumTotal Then ueinfo.sum_rest = sumTotal
            Else
                ueinfo.Setsum_restNull()
            End If

            ' Rows that were Unchanged before get their computed caption and rest accepted, so
            ' display values alone never mark them as modified.
            If ueinfoCurRowState = DataRowState.Unchanged Then
                ueinfo.AcceptChanges()
            End If
        Next

        UpdateLinkVisibility()
        UpdateSumLabels()
        UpdateToolBarState()

    End Sub

    ''' <summary>
    ''' The grid row whose hist_id cell matches is selected. An empty cell becomes Guid.Empty, and
    ''' because an empty id returns False early, empty cells never match.
    ''' </summary>
    Private Function SelectHistoryRow(historyId As Guid) As Boolean
        If historyId = Guid.Empty Then Return False

        For Each gridRow As DataGridViewRow In dgvHist.Rows
            Dim val As Object = gridRow.Cells("hist_id").Value
            Dim CurHistId As Guid = If(val Is Nothing, Nothing, CType(val, Guid))
            If CurHistId = historyId Then
                gridRow.Selected = True
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' This applies only when the form was opened from a transaction that is not the claim's own
    ''' link. In that case the history row chosen by MatchesSelectedOutcome is selected, and
    ''' UpdateExistingPayment runs only if the grid actually contains that row.
    ''' </summary>
    Private Sub SelectLinkedHistoryRow()
        If Me._linkedTransactionId <> Guid.Empty AndAlso
                GetCreditorRegDS IsNot Nothing AndAlso
                GetClaimRow IsNot Nothing AndAlso
                ((GetClaimRow.Istransaction_idNull = True) OrElse (GetClaimRow.transaction_id <> Me._linkedTransactionId)) Then

            Dim exp = GetCreditorRegDS.CreditorClaimHistory.FirstOrDefault(AddressOf Me.MatchesSelectedOutcome)
            If exp IsNot Nothing Then
                If SelectHistoryRow(exp.hist_id) Then
                    Me.UpdateExistingPayment()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Invalid sum text counts as 0, so the rest label can go negative. For example, with 500 paid
    ''' it shows -500.
    ''' </summary>
    Private Sub UpdateSumLabels()
        Dim sumClaim As Decimal = If(ValidationContext.CurrencyIsValid(txtClaimSum), CDec(txtClaimSum.Text), 0D)
        lblClaimSum.Text = Util.FormatCurrency(sumClaim)

        lblPaidSum.Text = Util.FormatCurrency(_claimSum)
        lblRestSum.Text = Util.FormatCurrency(sumClaim - _claimSum)
    End Sub


    ''' <summary>
    ''' This does nothing unless the claim is linked to a transaction. It finds the confirmed
    ''' history row and the type 2 or 3 transaction carrying that id, and field chooses which values
    ''' are pushed. The helpers skip any row that was not found.
    ''' </summary>
    Private Sub RefreshClaimFields(Optional field As ClaimSortField = ClaimSortField.All)
        If Me.GetClaimRow Is Nothing OrElse
                Me.GetClaimRow.Istransaction_idNull = True OrElse
                Me.GetClaimRow.transaction_id = Guid.Empty Then
            Return
        End If

        Dim resultHistline As CreditorRegistryDS.CreditorClaimHistoryRow =
         Me.GetCreditorRegDS.CreditorClaimHistory.
             Where(Function(it) it._outcome_is_confirmed).
             FirstOrDefault(Function(it) it.outcome_id = Me.GetClaimRow.transaction_id)

        Dim resultTransact As AccountDS.AccountTransactionRow =
            Me.GetAccountDS.AccountTransaction.
                Where(Function(it) it.transaction_type = 2 OrElse it.transaction_type = 3).
                FirstOrDefault(Function(it) it.transaction_id = Me.GetClaimRow.transaction_id)

        Select Case field
            Case ClaimSortField.All
                Me.SyncClaimDate(resultHistline, resultTransact)
                Me.SyncClaimSum(resultHistline, resultTransact)
                Me.SyncClaimCommitment(resultTransact)
            Case ClaimSortField.ClaimDate
                Me.SyncClaimDate(resultHistline, resultTransact)
            Case ClaimSortField.ClaimSum
                Me.SyncClaimSum(resultHistline, resultTransact)
            Case ClaimSortField.ClaimCommitment
                Me.SyncClaimCommitment(resultTransact)
        End Select

    End Sub

    ''' <summary>
    ''' An invalid date leaves both rows untouched. Each row is written only when its value differs,
    ''' so unchanged rows stay Unchanged.
    ''' </summary>
    Private Sub SyncClaimDate(historyRow As CreditorRegistryDS.CreditorClaimHistoryRow, accountTransactionText As AccountDS.AccountTransactionRow)
        Dim validateDateClaimPurpose As Boolean = ValidationContext.DateIsValid(mtbClaimDate, False)

        If historyRow IsNot Nothing Then
            If validateDateClaimPurpose Then
                If historyRow.date_paid <> CDate(mtbClaimDate.Text) Then historyRow.date_paid = CDate(mtbClaimDate.Text)
            End If
        End If

        If accountTransactionText IsNot Nothing Then
            If validateDateClaimPurpose Then
                If accountTransactionText.payment_date <> CDate(mtbClaimDate.Text) Then accountTransactionText.payment_date = CDate(mtbClaimDate.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty, invalid or zero sums are ignored. The transaction keeps its sign, so amount -1500
    ''' with a field value of 1200 becomes -1200.
    ''' </summary>
    Private Sub SyncClaimSum(historyRow As CreditorRegistryDS.CreditorClaimHistoryRow, accountTransactionText As AccountDS.AccountTransactionRow)
        If historyRow IsNot Nothing AndAlso ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso CDbl(txtClaimSum.Text) <> 0.0 AndAlso CDbl(historyRow.sum_paid) <> CDbl(txtClaimSum.Text) Then
            historyRow.sum_paid = CDec(txtClaimSum.Text)
        End If
        If accountTransactionText IsNot Nothing AndAlso ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso CDbl(txtClaimSum.Text) <> 0.0 AndAlso CDbl(Math.Abs(accountTransactionText.amount)) <> CDbl(txtClaimSum.Text) Then
            If accountTransactionText.amount < 0 Then
                accountTransactionText.amount = -1 * CDbl(txtClaimSum.Text)
            Else
                accountTransactionText.amount = CDec(txtClaimSum.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The transaction's category is overwritten with the combo text whenever the two differ.
    ''' </summary>
    Private Sub SyncClaimCommitment(transactionRow As AccountDS.AccountTransactionRow)
        If transactionRow IsNot Nothing AndAlso transactionRow.category <> cbCommitment.Text Then
            transactionRow.category = cbCommitment.Text
        End If
    End Sub

    ''' <summary>
    ''' This runs only for a claim without a registry id. It prefers the linked creditor's id and
    ''' otherwise keeps the current contact, then links the claim to the registry through that
    ''' contact.
    ''' </summary>
    Private Sub EnsureContact()
        If GetClaimRow.Isregistry_idNull OrElse GetClaimRow.registry_id = Guid.Empty Then
            Dim foundPersonID As Guid = GetLinkedCreditorId()
            If foundPersonID = Guid.Empty AndAlso GetClaimRow IsNot Nothing Then foundPersonID = GetClaimRow._contact_id
            GetClaimRow._contact_id = foundPersonID

            LinkClaimToRegistry(foundPersonID)
        End If

    End Sub

End Class
End Namespace
