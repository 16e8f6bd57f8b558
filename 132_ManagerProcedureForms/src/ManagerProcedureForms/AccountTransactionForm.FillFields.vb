' Sets up the account-transaction form for a transfer, income or outcome, and checks its entries
' before saving. FillTransactionFields reads the loaded rows in _accountData and TransactionRow.
' It looks up debtor accounts, categories, creditor claims and the current user's settings through
' the BO classes, then sets labels, combo selections, check boxes and control visibility. It also
' stores a linked claim's id, queue and line number in _curClaimId, _claimQueue and
' _claimLineNumber. ValidateForm checks the same controls with a ValidationContext, using rules
' chosen by the same _accountingType, and returns the context's overall result. The accounting
' type and transaction data must be loaded before filling starts.
Imports OBVEVO.Common.RegularExpressions
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.AccountDS
Imports OBVEVO.Data.AccountDSTableAdapters
Imports OBVEVO.Data.ArbitrManagerDS
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.DeptorAccountDSTableAdapters
Imports OBVEVO.Data.DeptorsDSTableAdapters
Imports OBVEVO.Data.ManagerProcedureDS
Imports OBVEVO.DataUtils
Imports OBVEVO.UIBase.Button
Imports OBVEVO.UIBase.Control
Imports OBVEVO.UIBase.Lookup
Imports System.Data.SqlTypes
Imports OBVEVO.CreditorRegistry


Namespace ManagerProcedureForms
Partial Public Class AccountTransactionForm
	Inherits System.Windows.Forms.Form

#Region "Методы"

	''' <summary>
	''' Обрабатывает состояние формы в зависимости от типа загружаемого расчета
	''' </summary>
	''' <remarks></remarks>
	Private Sub FillTransactionFields()
		' A transfer is stored as two transaction rows: the row with the negative amount is the
		' source and the other is the target. For example, if TransactionRow has amount -500, its
		' account goes to the source combo and the second row's account goes to the target; with
		' +500 the roles swap.
		If _accountingType = AccountingTypeEnum.Transfer Then
			' Index 1 is read even for a new transfer, so _accountData must already hold at least
			' two transaction rows, otherwise the row indexer throws.
			Dim salale = _accountData.AccountTransaction(1)

			' IIf evaluates both arguments before choosing, so account_id is read from both rows
			' whatever the sign of the amount.
			SelectNameGuidComboItem(cmbAccountSource, IIf(TransactionRow.amount < 0, TransactionRow.account_id, salale.account_id), -1)
			SelectNameGuidComboItem(cmbAccountTarget, IIf(TransactionRow.amount < 0, salale.account_id, TransactionRow.account_id), -1)

			' Debtor accounts are restored only for a saved transfer; a new transfer leaves both
			' debtor combos as they were.
			If TransactionId <> Guid.Empty Then


				Dim deptorIdSource = Guid.Empty
				Dim deptorIdTarget = Guid.Empty
				' The same sign rule assigns the debtor accounts; a null column leaves that side
				' at Guid.Empty.
				If TransactionRow.amount < 0 Then

					If Not TransactionRow.Isdeptor_account_idNull Then deptorIdSource = TransactionRow.deptor_account_id

					If Not salale.Isdeptor_account_idNull Then deptorIdTarget = salale.deptor_account_id
				Else

					If Not TransactionRow.Isdeptor_account_idNull Then deptorIdTarget = TransactionRow.deptor_account_id

					If Not salale.Isdeptor_account_idNull Then deptorIdSource = salale.deptor_account_id
				End If

				' Each debtor combo is refilled with accounts of the stored debtor account's type
				' before anything is selected in it. If no row comes back, or its type is null,
				' the combo keeps its current items.
				Dim row = DeptorAccountBO.GetById(deptorIdSource, Nothing).DeptorAccount.FirstOrDefault
				If row IsNot Nothing AndAlso Not row.Isaccount_typeNull Then
					FillAccountComboBox(cmbDebtorAccountSource, CType(row.account_type, AccountTypeEnum), True)
				End If

				row = DeptorAccountBO.GetById(deptorIdTarget, Nothing).DeptorAccount.FirstOrDefault

				If row IsNot Nothing AndAlso Not row.Isaccount_typeNull Then
					FillAccountComboBox(cmbDebtorAccountTarget, CType(row.account_type, AccountTypeEnum), True)
				End If

				' Selection runs only after both refills, so the stored ids are looked up among
				' the reloaded items.
				SelectAccountById(cmbDebtorAccountSource, deptorIdSource)
				SelectAccountById(cmbDebtorAccountTarget, deptorIdTarget)

			End If

			' items setup
			lblCategory.Text = "Вид перевода:"

			' Transfer kinds come from category type "E", listed by the name column and sorted
			' alphabetically.
			Dim accCategory = AccountCategoryBO.GetByType("E")
			cmbCategory.DataSource = accCategory.AccountCategory.Select(Function(ac) ac.name).OrderBy(Function(o) o)

			gbBasing.Text = "Обоснование переноса"

			lblAccountSource.Text = "Из учётной группы:"
			lblAccountTarget.Text = "В учётную группу:"

			lblSubcategory.Text = "Цель перевода:"
			lblSubcategory.Visible = True
			listDebit.Visible = True
			listDebit.Init(LFilters.CategoriesDebits, False, String.Empty, New String() {}, False, -1)

			' A transfer shows both the source and target debtor-account controls and hides the
			' payer and current-claim queue controls, which only outcomes use.
			With lblDebtorAccountTarget
				.Visible = True
			End With
			With cmbDebtorAccountTarget
				.Visible = True
			End With
			With lblAccountSource
				.Visible = True
			End With
			With pvAccountSource
				.Visible = True
			End With
			With cmbAccountSource
				.Visible = True
			End With
			With lblAccountSourceText
				.Visible = True
			End With
			With lblDebtorAccountSource
				.Visible = True
			End With
			With cmbDebtorAccountSource
				.Visible = True
			End With
			With lblPayer
				.Visible = False
			End With
			With tbPayer
				.Visible = False
			End With
			With linkPayer
				.Visible = False
			End With
			With lblCurClaimsQueue
				.Visible = False
			End With
			With cmbCurClaimsQueue
				.Visible = False
			End With
			With pvCurClaim
				.Visible = False
			End With
			With cbOpenFormDialogCreateClaimCur
				.Visible = False
			End With
			With lblFullNameClaimQuque
				.Visible = False
			End With
			With cbIsConfirmed
				.Text = "Перенос подтвержден платежным документом"
			End With

			' A new transfer starts unchecked; a saved one takes the flag from its source, the
			' negative-amount row.
			If TransactionId = Guid.Empty Then
				cbOutcomeOnProcedure.Checked = False
			Else
				cbOutcomeOnProcedure.Checked = If(TransactionRow.amount < 0, TransactionRow.is_outcome_on_procedure, salale.is_outcome_on_procedure)
			End If

			' A null confirmation flag is shown as checked, so a row with no stored value counts
			' as confirmed.
			If TransactionRow.Isoutcome_is_confirmedNull Then
				cbIsConfirmed.Checked = True
			Else
				cbIsConfirmed.Checked = TransactionRow.outcome_is_confirmed
			End If
			' Document number and type are editable only while confirmed; their state is set once
			' here from the initial check.
			tbDocNum.Enabled = cbIsConfirmed.Checked
			tbDocType.Enabled = cbIsConfirmed.Checked
			' A copy does not inherit the link to the claim. Otherwise the claim's id, queue and
			' line number are kept in form fields. The link caption depends on whether the queue,
			' narrowed to a byte, is a special procedure type for ClaimWorkflow.
			If Not IsCopy AndAlso Not TransactionRow.Iscur_claim_idNull Then
				Dim cRow = CreditorClaimBO.GetById(TransactionRow.cur_claim_id, Nothing)
				If cRow IsNot Nothing Then
					_curClaimId = TransactionRow.cur_claim_id
					_claimQueue = cRow._queue
					If Not cRow.Isnumber_lineNull Then
						_claimLineNumber = cRow.number_line
					End If

					If ClaimWorkflow.IsSpecialProcedureType(CByte(_claimQueue)) Then
						linkOpenClaim.Text = "Связанное погашение требования РТК"
					Else
						linkOpenClaim.Text = "Связанное текущее требование"
					End If
					linkOpenClaim.Visible = True
				End If
			End If

		Else
			' Income and outcome both end with the debtor-account restoration below; any other
			' type leaves the form unchanged.
			If _accountingType = AccountingTypeEnum.Income OrElse _accountingType = AccountingTypeEnum.Outcome Then


				If _accountingType = AccountingTypeEnum.Income Then
					lblCategory.Text = "Источник поступления:"
					lblPayer.Text = "Плательщик:"
					lblSubcategory.Text = "Подкатегория:"

					' A new income preselects the group named "Основной". The loop does not stop
					' at the first match, so with duplicate names the last match stays selected,
					' and Main accounts are loaded once per match. If no item matches, nothing is
					' selected.
					If TransactionId = Guid.Empty Then
						' new transaction
						For i = 0 To cmbAccountTarget.Items.Count - 1
							If DirectCast(cmbAccountTarget.Items(i), NameIdComboItem).Name.Equals("Основной") Then
								cmbAccountTarget.SelectedIndex = i
								FillAccountComboBox(cmbDebtorAccountTarget, AccountTypeEnum.Main, True)
							End If
						Next
					Else
						SelectNameGuidComboItem(cmbAccountTarget, TransactionRow.account_id, -1)
					End If

					' Income sources use category type "I" and the name column.
					Dim accCategory = AccountCategoryBO.GetByType("I")
					cmbCategory.DataSource = accCategory.AccountCategory.Select(Function(ac) ac.name).OrderBy(Function(o) o)

					' Incomes have no current claim, so the queue, claim and outcome-on-procedure
					' controls are hidden.
					lblCurClaimsQueue.Visible = False
					cmbCurClaimsQueue.Visible = False
					pvCurClaim.Visible = False
					cbOutcomeOnProcedure.Visible = False
					cbOpenFormDialogCreateClaimCur.Visible = False
					lblFullNameClaimQuque.Visible = False
					lblHelpOutcomeOnProcedure.Visible = False
					tbSubcategory.Visible = True
					' Same null-means-confirmed rule, but read from income_is_confirmed.
					If TransactionRow.Isincome_is_confirmedNull Then
						cbIsConfirmed.Checked = True
					Else
						cbIsConfirmed.Checked = TransactionRow.income_is_confirmed
					End If
				End If

				If _accountingType = AccountingTypeEnum.Outcome Then
					lblCategory.Text = "Вид расходов:"
					lblSubcategory.Text = "Цель расходов:"
					lblPayer.Text = "Получатель:"
					' An outcome shows the source group's caption in the target caption label.
					lblAccountTargetText.Text = lblAccountSourceText.Text
					listDebit.Visible = True
					tbPayer.ReadOnly = True
					' _isAutoEnabled is only a starting value. A new outcome overwrites it below;
					' an edit replaces it only when the row holds a non-null flag.
					cbOutcomeOnProcedure.Checked = _isAutoEnabled
					' The procedure's debtor decides the queue list. A physical debtor gets four
					' queue labels, any other debtor gets five, and both lists end with "выбрать
					' очередь" and "не добавлять". The index fields used below refer to positions
					' in whichever list was added; for example "не добавлять" sits at index 5 in
					' the first list and at 6 in the second.
					Dim tmpDeptor = DeptorBO.GetById(GetManProcRow.deptor_id).Deptor(0)
					_isExtendedLabels = DeptorBO.IsPhysical(tmpDeptor)
					If _isExtendedLabels Then
						cmbCurClaimsQueue.Items.AddRange({FirstQueueAlimonyLabel, SecondQueueWageLabel, ThirdQueueHousingLabel, FourthQueueOtherLabel, "выбрать очередь", "не добавлять"})
					Else
						cmbCurClaimsQueue.Items.AddRange({FirstQueueLongLabel, SecondQueueLabel, ThirdQueueLabel, FourthQueueLabel, FifthQueueLabel, "выбрать очередь", "не добавлять"})
					End If

					' The create-claim dialog check box starts from the current user's stored
					' preference.
					cbOpenFormDialogCreateClaimCur.Checked = UserBO.GetById(WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur

					' Both branches pick the same default queue. It is the bank-fee index when the
					' basing was prefilled, a claim is required or a claim is being cancelled;
					' otherwise it is the default for the debtor kind. A procedure-linked outcome
					' also locks the queue combo and the dialog check box.
					If IsLinkedToProcedure Then
						If _isExtendedLabels Then
							If _isBasingPrefilled OrElse _isClaimRequired OrElse _isClaimCancelMode Then
								cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
							Else
								cmbCurClaimsQueue.SelectedIndex = _physicalDefaultQueueIndex
							End If
						Else
							If _isBasingPrefilled OrElse _isClaimRequired OrElse _isClaimCancelMode Then
								cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
							Else
								cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndex
							End If
						End If

						cmbCurClaimsQueue.Enabled = False
						lblCurClaimsQueue.Enabled = False
						pvCurClaim.Visible = False
						cbOpenFormDialogCreateClaimCur.Enabled = False

					Else
						If _isExtendedLabels Then
							If _isBasingPrefilled OrElse _isClaimRequired OrElse _isClaimCancelMode Then
								cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex

							Else
								cmbCurClaimsQueue.SelectedIndex = _physicalDefaultQueueIndex
							End If
						Else
							If _isBasingPrefilled OrElse _isClaimRequired OrElse _isClaimCancelMode Then
								cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
							Else
								cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndex
							End If
						End If

					End If

					' For a new outcome with no preset account, the target group falls back to
					' "Собственные средства АУ" only when nothing is selected yet. With duplicate
					' names the last match wins.
					If TransactionId = Guid.Empty Then

						If Me._accountId = Guid.Empty Then

							If cmbAccountTarget.SelectedIndex = -1 Then
								For i = 0 To cmbAccountTarget.Items.Count - 1
									If DirectCast(cmbAccountTarget.Items(i), NameIdComboItem).Name.Equals("Собственные средства АУ") Then
										cmbAccountTarget.SelectedIndex = i
										FillAccountComboBox(cmbDebtorAccountTarget, AccountTypeEnum.OwnFunds, True)
									End If
								Next
							End If

						Else
							' With a preset account, MatchesSelectedGroup picks the first matching
							' group. If none matches, the same own-funds fallback applies.
							Dim accNameIdComboItem = cmbAccountTarget.Items.Cast(Of NameIdComboItem)().FirstOrDefault(AddressOf MatchesSelectedGroup)

							If accNameIdComboItem Is Nothing Then
								If cmbAccountTarget.SelectedIndex = -1 Then
									For i = 0 To cmbAccountTarget.Items.Count - 1
										If DirectCast(cmbAccountTarget.Items(i), NameIdComboItem).Name.Equals("Собственные средства АУ") Then
											cmbAccountTarget.SelectedIndex = i
											FillAccountComboBox(cmbDebtorAccountTarget, AccountTypeEnum.OwnFunds, True)
										End If
									Next
								End If
							Else

								cmbAccountTarget.SelectedItem = accNameIdComboItem
								' The debtor combo is rebuilt with the type GetAccountType
								' reports, and the first loaded transaction's debtor account is
								' reselected only if it is among the new items. A null or empty id
								' keeps the default selection.
								FillAccountComboBox(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)

								Dim firstTransaction = _accountData.AccountTransaction.FirstOrDefault
								If firstTransaction IsNot Nothing AndAlso Not firstTransaction.Isdeptor_account_idNull AndAlso firstTransaction.deptor_account_id <> Guid.Empty Then

									Dim salale = cmbDebtorAccountTarget.Items.Cast(Of AccountEntry)().FirstOrDefault(Function(entry) entry.Id = firstTransaction.deptor_account_id)
									If salale IsNot Nothing Then
										cmbDebtorAccountTarget.SelectedItem = salale
									End If
								End If

							End If

						End If

						' This overrides the _isAutoEnabled value set above: a new
						' procedure-linked outcome starts unchecked, any other new outcome starts
						' checked.
						If IsLinkedToProcedure Then
							cbOutcomeOnProcedure.Checked = False
						Else
							cbOutcomeOnProcedure.Checked = True
						End If

						' An attached claim hides the queue controls and selects the linked-queue
						' index for the current label set.
						If IsLinkedToProcedure AndAlso Not TransactionRow.Iscur_claim_idNull Then
							Dim cRow = CreditorClaimBO.GetById(TransactionRow.cur_claim_id, Nothing)
							If cRow IsNot Nothing Then
								_curClaimId = TransactionRow.cur_claim_id
								_claimQueue = cRow._queue
								cmbCurClaimsQueue.Visible = False
								lblCurClaimsQueue.Visible = False
								lblFullNameClaimQuque.Visible = False
								cbOpenFormDialogCreateClaimCur.Visible = False
								If Not cRow.Isnumber_lineNull Then
									_claimLineNumber = cRow.number_line
								End If
								If _isExtendedLabels Then
									cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
								Else
									cmbCurClaimsQueue.SelectedIndex = _linkedQueueIndex
								End If

							End If
							' The link label and locked check box are applied even when the claim
							' lookup returns nothing.
							cbOpenFormDialogCreateClaimCur.Enabled = False
							linkOpenClaim.Visible = True
							pvCurClaim.Visible = False
						End If
					Else
						' редактирование расходной операции
						If IsCopy Then
							' When copying, the claim's queue value from 11 to 15 picks both the
							' note text and the combo index. For example, queue 12 shows the wage
							' note for a physical debtor and selects _priorityOne. Queue 15 uses
							' FifthQueueNoteText for both debtor kinds. Any other value leaves the
							' text and index unchanged.
							If Not TransactionRow.Iscur_claim_idNull Then
								Dim cRow = CreditorClaimBO.GetById(TransactionRow.cur_claim_id, Nothing)

								If cRow IsNot Nothing Then
									Select Case cRow._queue
										Case 11
											If _isExtendedLabels Then
												lblFullNameClaimQuque.Text = FirstQueueAlimonyNoteText
											Else
												lblFullNameClaimQuque.Text = FirstQueueNoteText
											End If
											cmbCurClaimsQueue.SelectedIndex = _bankFeeQueueIndex
										Case 12
											If _isExtendedLabels Then
												lblFullNameClaimQuque.Text = SecondQueueWageNoteText
											Else
												lblFullNameClaimQuque.Text = SecondQueueNoteText
											End If

											cmbCurClaimsQueue.SelectedIndex = _priorityOne
										Case 13
											If _isExtendedLabels Then
												lblFullNameClaimQuque.Text = ThirdQueueHousingNoteText
											Else
												lblFullNameClaimQuque.Text = ThirdQueueNoteText
											End If

											cmbCurClaimsQueue.SelectedIndex = _priorityTwo
										Case 14
											If _isExtendedLabels Then
												lblFullNameClaimQuque.Text = FourthQueueOtherNoteText
											Else
												lblFullNameClaimQuque.Text = FourthQueueNoteText
											End If
											cmbCurClaimsQueue.SelectedIndex = _priorityThree
										Case 15
											lblFullNameClaimQuque.Text = FifthQueueNoteText
											cmbCurClaimsQueue.SelectedIndex = _priorityFour
									End Select

								End If

							Else
								' A copy without a claim falls back to the default queue index for
								' the debtor kind.
								If _isExtendedLabels Then
									cmbCurClaimsQueue.SelectedIndex = _physicalDefaultQueueIndex
								Else
									cmbCurClaimsQueue.SelectedIndex = _defaultQueueIndex
								End If

							End If

						Else
							' A direct edit starts at the linked-queue index. It stays there,
							' because the claim block below either hides the combo or reapplies
							' the same index.
							If _isExtendedLabels Then
								cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
							Else
								cmbCurClaimsQueue.SelectedIndex = _linkedQueueIndex
							End If
						End If

						' A null flag keeps the value set earlier from _isAutoEnabled.
						If Not TransactionRow.Isis_outcome_on_procedureNull Then
							cbOutcomeOnProcedure.Checked = TransactionRow.is_outcome_on_procedure
						End If

						If Not TransactionRow.Isaccount_idNull Then
							SelectNameGuidComboItem(cmbAccountTarget, TransactionRow.account_id, -1)
						End If

						' For a direct edit that has a claim, the link caption follows the same
						' special-procedure test as transfers. If the claim is not found, the
						' linked index is reapplied, but the link label is still shown and the
						' check box locked.
						If Not IsCopy AndAlso Not TransactionRow.Iscur_claim_idNull Then
							Dim cRow = CreditorClaimBO.GetById(TransactionRow.cur_claim_id, Nothing)
							If cRow IsNot Nothing Then
								_curClaimId = TransactionRow.cur_claim_id
								_claimQueue = cRow._queue
								cmbCurClaimsQueue.Visible = False
								lblCurClaimsQueue.Visible = False
								lblFullNameClaimQuque.Visible = False
								cbOpenFormDialogCreateClaimCur.Visible = False
								If Not cRow.Isnumber_lineNull Then
									_claimLineNumber = cRow.number_line
								End If


								If ClaimWorkflow.IsSpecialProcedureType(CByte(_claimQueue)) Then
									linkOpenClaim.Text = "Связанное погашение требования РТК"
								Else
									linkOpenClaim.Text = "Связанное текущее требование"
								End If

							Else
								If _isExtendedLabels Then
									cmbCurClaimsQueue.SelectedIndex = _claimsQueueIndex
								Else
									cmbCurClaimsQueue.SelectedIndex = _linkedQueueIndex
								End If
							End If
							cbOpenFormDialogCreateClaimCur.Enabled = False
							linkOpenClaim.Visible = True
							pvCurClaim.Visible = False
						End If
					End If

					' Expense kinds use category type "E" but list name_read, unlike transfers,
					' which list name.
					Dim accCategory = AccountCategoryBO.GetByType("E")
					cmbCategory.DataSource = accCategory.AccountCategory.Select(Function(ac) ac.name_read).OrderBy(Function(o) o)
					listDebit.Init(LFilters.CategoriesDebits, False, String.Empty, New String() {}, False, -1)

					If TransactionRow.Isoutcome_is_confirmedNull Then
						cbIsConfirmed.Checked = True
					Else
						cbIsConfirmed.Checked = TransactionRow.outcome_is_confirmed
					End If

				End If

				' For any saved income or outcome, the debtor combo is rebuilt from the stored
				' row. Without a debtor account, the account group maps 1 to Main, 3 to Pledge, 4
				' to Earnest and any other value to OwnFunds. For example, group 3 loads Pledge
				' accounts and group 2 loads OwnFunds, and no item is selected.
				If TransactionId <> Guid.Empty Then
					If TransactionRow.Isdeptor_account_idNull Then
						If Not TransactionRow.Isaccount_idNull Then
							Dim accountRow = AccountBO.GetByIdWithoutOpenTransaction(TransactionRow.account_id, Nothing).Account(0)
							Dim accountType As AccountTypeEnum = AccountTypeEnum.OwnFunds
							Select Case accountRow.account_group
								Case 1
									accountType = AccountTypeEnum.Main
								Case 4
									accountType = AccountTypeEnum.Earnest
								Case 3
									accountType = AccountTypeEnum.Pledge
							End Select
							FillAccountComboBox(cmbDebtorAccountTarget, accountType, True)
						End If
					Else
						' With a debtor account, its type (OwnFunds when null) chooses the list,
						' and the stored account is then selected by id.
						Dim deptorRow = DeptorAccountBO.GetById(TransactionRow.deptor_account_id, Nothing).DeptorAccount.FirstOrDefault
						If deptorRow.Isaccount_typeNull Then
							FillAccountComboBox(cmbDebtorAccountTarget, AccountTypeEnum.OwnFunds, True)
						Else
							FillAccountComboBox(cmbDebtorAccountTarget, CType(deptorRow.account_type, AccountTypeEnum), True)
						End If
						SelectAccountById(cmbDebtorAccountTarget, deptorRow.deptor_account_id)
					End If
				End If

			End If
		End If
	End Sub

	''' <summary>
	''' Проверяет правильность заполнения полей в форме согласно типу расчета
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function ValidateForm() As Boolean
		' Every check reports into one ValidationContext, whose Validated value is returned at the
		' end. The pv controls are also handed individual outcomes through ControlValidate.
		Dim cont As New ValidationContext(ttValidation)

		Select Case _accountingType
			Case AccountingTypeEnum.Income
				' An income needs a target group and a valid debtor account.
				pvAccountTarget.ControlValidate(cont.ValidateRequired(cmbAccountTarget, -1, False))
				ValidateAccountCombo(cont, cmbDebtorAccountTarget)
			Case AccountingTypeEnum.Outcome
				pvAccountTarget.ControlValidate(cont.ValidateRequired(cmbAccountTarget, -1, False))
				ValidateAccountCombo(cont, cmbDebtorAccountTarget)

				' An outcome also needs a queue choice in cmbCurClaimsQueue.
				pvCurClaim.ControlValidate(cont.ValidateRequiredCmbCurQueue(cmbCurClaimsQueue, -1, False))

				' The payer is required only when a group is selected, that group is not
				' "Собственные средства АУ", and the queue is not "не добавлять". An own-funds
				' expense, or one marked not to add a claim, passes with an empty payer.
				If cmbAccountTarget.Items.Count > 0 AndAlso cmbAccountTarget.SelectedItem IsNot Nothing AndAlso Not DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ") AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then
					cont.ValidateRequired(tbPayer, -1, False)
				Else
					cont.MarkValid(tbPayer)
				End If

			Case AccountingTypeEnum.Transfer

				pvAccountTarget.ControlValidate(cont.ValidateRequired(cmbAccountTarget, -1, False))
				pvAccountSource.ControlValidate(cont.ValidateRequired(cmbAccountSource, -1, False))


				ValidateAccountCombo(cont, cmbDebtorAccountTarget)
				ValidateAccountCombo(cont, cmbDebtorAccountSource)

				' Groups are compared by displayed name, so two items with the same name count as
				' the same group regardless of their ids.
				Dim equalValues As Boolean = False
				If cmbAccountTarget.SelectedIndex <> -1 AndAlso cmbAccountSource.SelectedIndex <> -1 Then
					Dim Tn = DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).Name
					Dim Sn = DirectCast(cmbAccountSource.SelectedItem, NameIdComboItem).Name

					equalValues = (Tn = Sn)
				End If

				' pvAccountTarget is first set valid, then set invalid with the same-group message
				' when the names match. ValidateIf records that same failure in the context, so a
				' transfer within one group makes the form fail.
				Dim pTra = cont.ValidateRequired(cmbAccountTarget, -1, False)
				If pTra Then
					pvAccountTarget.ControlValidate(True)
					If equalValues Then pvAccountTarget.ValidMessage = "Перенос средств в рамках одной учетной группы невозможен"
					pvAccountTarget.ControlValidate(Not equalValues)

				Else
					pvAccountTarget.ControlValidate(False)
				End If

				cont.ValidateIf(cmbAccountTarget, equalValues, "Перенос средств в рамках одной учетной группы невозможен")

		End Select

		' д.б. заполнена дата операции
		cont.ValidateRequired(mtbTransactionDate)

		' м.б. заполнена дата операции согласно формату
		cont.ValidateDate(mtbTransactionDate, False)

		' д.б. заполнена дата платежа
		cont.ValidateRequired(mtbPaymentDate)

		' м.б. заполнена дата платежа согласно формату
		cont.ValidateDate(mtbPaymentDate, False)

		' д.б. заполнена сумма
		cont.ValidateRequired(tbAmount, -1, False)

		' м.б. заполнена сумма согласно формату
		cont.ValidateCurrency(tbAmount, 0.01, Double.MaxValue)


		' Dates and amount are checked for every accounting type. The amount goes through
		' ValidateCurrency with bounds 0.01 and Double.MaxValue, after the type-specific checks
		' above.
		Return cont.Validated
	End Function

#End Region

End Class
End Namespace
