/*
 * Steps through a list of bank statement rows one at a time in a dialog, showing an income or
 * outcome view for the current row. CreateControl builds a StatementOperation model and a view for
 * the row at operationIndex. On Next, or Save and close, the view validates and UpdateContext
 * runs: it adjusts the shared totals for changed links, copies the edited row into the list, and
 * may spread a newly chosen contact to matching rows. Previous moves back without that write-back.
 * Button availability follows both the index and the view's IsValid.
 */
using App.Contacts;
using GARTARO.Data.CS;
using GARTARO.Data.CS.ImportBankStatement.Model;
using App.DebtorContacts;
using BankStatementImport;
using AccountCreation;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    /// <summary>
    /// Форма вкладки операции банковской выписки
    /// </summary>
    internal partial class OperationConfirmForm : Form
    {
        /// <summary>
        /// Rejects a null or not-ready state with ArgumentException. The list and both dictionaries
        /// are reference types, so the form edits the caller's instances. InitializeComponent must
        /// run before CreateControl because the view is added to tblOperation.
        /// </summary>
        public OperationConfirmForm(BankImportState formSettings)
        {
            if (formSettings == null || !formSettings.IsReadyToImport())
            {
                throw new ArgumentException("Заполнены не все обязательные данные для открытия формы свойств операции из банковской выписки.");
            }

            accountInfo = formSettings.AccountInfo;
            operationIndex = formSettings.OperationIndex;
            statementRows = formSettings.OperationList;
            dataController = formSettings.BankOperation;
            manProcId = formSettings.ManProcId;
            bankStatementBridge = formSettings.BankStatementBridge;
            dictionaryConnectedOutcomeSums = formSettings.ConnectedOutcomeSums;
            dictionaryConnectedClaimSums = formSettings.ConnectedClaimSums;

            InitializeComponent();
            CreateControl();
            UpdateButtons();
        }

        /// <summary>
        /// Поле, хранящее модель, которая будет использоваться в качестве DataSource на форме
        /// </summary>
        private StatementOperation operationFormModel;

        /// <summary>
        /// Вкладка
        /// </summary>
        private IValidatableCell operationControl;

        /// <summary>
        /// Текущий индекс операции в коллекции
        /// </summary>
        private int operationIndex;

        /// <summary>
        /// Коллекция операций
        /// </summary>
        private IList<BankStatementRow> statementRows;

        /// <summary>
        /// Информация о счёте
        /// </summary>
        private BankAccountInfo accountInfo;

        /// <summary>
        /// Объект источника данных
        /// </summary>
        private BankStatementImporter dataController;

        /// <summary>
        /// Id процедуры
        /// </summary>
        private Guid manProcId;

        /// <summary>
        /// Мост с формой
        /// </summary>
        private readonly IBankStatementBridge bankStatementBridge;

        /// <summary>
        /// Словарь, показывающий сколько проходит по какой расходной проводке
        /// </summary>
        private Dictionary<Guid, decimal> dictionaryConnectedOutcomeSums;

        /// <summary>
        /// Словарь, показывающий сколько проходит по какому текущему платежу
        /// </summary>
        private Dictionary<Guid, decimal> dictionaryConnectedClaimSums;

        #region Создание, обновление формы

        /// <summary>
        /// Unhooks ValidationChanged before removing and disposing the old view, so a disposed view
        /// no longer drives the buttons.
        /// </summary>
        private void CreateControl()
        {
            if (operationControl != null)
            {
                operationControl.ValidationChanged -= OperationControl_ValidationChanged;

                Control control = (Control)operationControl;
                tblOperation.Controls.Remove(control);
                control.Dispose();
            }

            operationFormModel = new StatementOperation(dataController, statementRows[operationIndex], accountInfo, manProcId, dictionaryConnectedOutcomeSums, dictionaryConnectedClaimSums);

            if (operationFormModel.Operation.IsIncome)
            {
                IncomeOperationView control = new IncomeOperationView(operationFormModel, bankStatementBridge);
                control.Top = 0;
                control.Left = 0;
                control.TabIndex = 1;
                operationControl = control;
            }
            else
            {
                OutcomeOperationView control = new OutcomeOperationView(operationFormModel, bankStatementBridge);
                control.Top = 0;
                control.Left = 0;
                control.TabIndex = 1;
                operationControl = control;
            }

            Control iControl = operationControl as Control;

            iControl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            tblOperation.Controls.Add(iControl);
            iControl.Focus();

            // Calling the handler directly syncs the buttons to the new view's IsValid without
            // waiting for the view to raise the event.
            operationControl.ValidationChanged += OperationControl_ValidationChanged;
            OperationControl_ValidationChanged(null, EventArgs.Empty);
        }

        /// <summary>
        /// Обновляет контекст на оснвании биндингов
        /// </summary>
        private void UpdateContext()
        {
            if (operationControl == null)
            {
                return;
            }

            BankStatementRow operation = operationFormModel.Operation;

            // Dropping the link here, before UpdateClaims runs, makes that method treat the row as
            // unlinked and subtract the old amount if the stored row was linked.
            if (!operation.IsIncome && operation.SelectedAction != OperationActions.Confirmed)
            {
                operation.ConnectedOutcomeId = Guid.Empty;
            }

            // This test and previous both read the list entry before CopyFrom overwrites it. It is
            // true only for a newly set contact, for example Guid.Empty in the list and a chosen
            // id in the model.
            bool shouldSearchContact = statementRows[operationIndex].ContactId == Guid.Empty && operation.ContactId != Guid.Empty;
            BankStatementRow previous = statementRows[operationIndex];
            // Order matters: UpdateOutcomes keeps the ConnectedSumInDB set by UpdateClaims only
            // while the row stays Confirmed with a transaction link.
            UpdateClaims(previous, operation);
            UpdateOutcomes(previous, operation);
            operationFormModel.ApplyStatus(operation);
            BankStatementRow.CopyFrom(operation, statementRows[operationIndex]);

            if (shouldSearchContact)
            {
                ListOfContactsSearch(operation);
            }
        }

        /// <summary>
        /// Обновляет расходные проводки, подвязанные к данной операции
        /// </summary>
        private void UpdateClaims(BankStatementRow previous, BankStatementRow operation)
        {
            // A row counts as linked when its action is Confirmed and ConnectedOutcomeId is set. A
            // new link adds Sum, a removed link subtracts the stored Sum, and a relink moves it.
            // For example, stored linked to A at 100 and edited linked to B at 100 gives A minus
            // 100 and B plus 100. The id must already be a key, because += reads the indexer
            // first.
            bool opetationLinkedWithConfirmedClaim = operation.SelectedAction == OperationActions.Confirmed && operation.ConnectedOutcomeId != Guid.Empty;
            bool oldVersionLinkedWithConfirmedClaim = previous.SelectedAction == OperationActions.Confirmed && previous.ConnectedOutcomeId != Guid.Empty;

            if (opetationLinkedWithConfirmedClaim && !oldVersionLinkedWithConfirmedClaim)
            {
                dictionaryConnectedOutcomeSums[operation.ConnectedOutcomeId] += operation.Sum;
            }
            else if (!opetationLinkedWithConfirmedClaim & oldVersionLinkedWithConfirmedClaim)
            {
                dictionaryConnectedOutcomeSums[previous.ConnectedOutcomeId] -= previous.Sum;
            }
            else if (opetationLinkedWithConfirmedClaim & oldVersionLinkedWithConfirmedClaim && operation.ConnectedOutcomeId != previous.ConnectedOutcomeId)
            {
                dictionaryConnectedOutcomeSums[previous.ConnectedOutcomeId] -= previous.Sum;
                dictionaryConnectedOutcomeSums[operation.ConnectedOutcomeId] += operation.Sum;
            }

            // ConnectedSumInDB takes the Sum of the first loaded transaction whose id matches.
            if (opetationLinkedWithConfirmedClaim)
            {
                AccountCreation.AccountTransaction connectedClaim = operationFormModel.LoadTransactionItems().FirstOrDefault(x => x.AccountTransactionId == operation.ConnectedOutcomeId);
                operation.ConnectedSumInDB = connectedClaim.Sum;
            }
            else
            {
                operation.ConnectedSumInDB = null;
            }
        }

        /// <summary>
        /// Обновляет текущие кредиторские задолженности, подвязанные к данной операции
        /// </summary>
        private void UpdateOutcomes(BankStatementRow previous, BankStatementRow operation)
        {
            // Here opetationLinkedWithOutcome is computed from the stored row and
            // oldVersionLinkedWithOutcome from the edited one. Linked means CreateCurClaimPayment
            // with a set CurClaimId. The branches adjust dictionaryConnectedClaimSums the same way
            // UpdateClaims adjusts its dictionary.
            bool opetationLinkedWithOutcome = previous.SelectedAction == OperationActions.CreateCurClaimPayment && previous.CurClaimId != Guid.Empty;
            bool oldVersionLinkedWithOutcome = operation.SelectedAction == OperationActions.CreateCurClaimPayment && operation.CurClaimId != Guid.Empty;

            if (oldVersionLinkedWithOutcome && !opetationLinkedWithOutcome)
            {
                dictionaryConnectedClaimSums[operation.CurClaimId] += operation.Sum;
            }
            else if (!oldVersionLinkedWithOutcome & opetationLinkedWithOutcome)
            {
                dictionaryConnectedClaimSums[previous.CurClaimId] -= previous.Sum;
            }
            else if (oldVersionLinkedWithOutcome & opetationLinkedWithOutcome && operation.CurClaimId != previous.CurClaimId)
            {
                dictionaryConnectedClaimSums[previous.CurClaimId] -= previous.Sum;
                dictionaryConnectedClaimSums[operation.CurClaimId] += operation.Sum;
            }

            // If the edited row pays a claim, the matching claim's Sum is used. Otherwise the
            // value is cleared, unless the row is still Confirmed with a transaction link.
            if (oldVersionLinkedWithOutcome)
            {
                ClaimInfo connectedOutcome = operationFormModel.LoadMatchingClaims().FirstOrDefault(x => x.ClaimId == operation.CurClaimId);
                operation.ConnectedSumInDB = connectedOutcome.Sum;
            }
            else if (operation.SelectedAction != OperationActions.Confirmed || operation.ConnectedOutcomeId == Guid.Empty)
            {
                operation.ConnectedSumInDB = null;
            }
        }

        /// <summary>
        /// Ищет контрагента в списке для привязки
        /// </summary>
        private void ListOfContactsSearch(BankStatementRow statementRow)
        {
            if (statementRow.ContactId == Guid.Empty)
            {
                return;
            }

            // An id that FindContact cannot resolve is cleared from this row, and no other row is
            // touched.
            if (operationFormModel.FindContact(statementRow.ContactId) == null)
            {
                operationFormModel.ClearContact(statementRow);
                return;
            }

            // The current entry already has the id after CopyFrom, so the empty-ContactId filter
            // skips it. Any action other than None is kept as chosen.
            foreach (BankStatementRow col in statementRows)
            {
                if (col.ContactId == Guid.Empty && col.DocumentContactINN == statementRow.DocumentContactINN && col.DocumentContactName == statementRow.DocumentContactName)
                {
                    col.ContactId = statementRow.ContactId;
                    col.ContactName = statementRow.ContactName;
                    col.ContactINN = statementRow.ContactINN;

                    if (col.Status == JoinIssueKind.OutcomeContactNotFound)
                    {
                        col.Status = JoinIssueKind.OutcomeWithoutType;

                        if (col.SelectedAction == OperationActions.None)
                        {
                            col.SelectedAction = OperationActions.AddNewOperation;
                        };
                    }

                    if (col.Status == JoinIssueKind.IncomeContactNotFound)
                    {
                        col.Status = JoinIssueKind.IncomeWithoutCategory;

                        if (col.SelectedAction == OperationActions.None)
                        {
                            col.SelectedAction = OperationActions.AddNewOperation;
                        };
                    }
                }
            }
        }

        #endregion

        #region Обработка событий

        #region Кнопки

        /// <summary>
        /// Нажатие кнопки "Далее"
        /// </summary>
        private void btnShowNext_Click(object sender, EventArgs e)
        {
            // The view validates into the model row before the write-back. The Next button is only
            // enabled below the last index, so the increment stays in range.
            operationControl?.ValidateColumn(operationFormModel.Operation);
            this.UpdateContext();

            operationIndex++;
            UpdateButtons();
            CreateControl();
        }

        /// <summary>
        /// Нажатие кнопки "Сохранить"
        /// </summary>
        private void btnSaveClose_Click(object sender, EventArgs e)
        {
            // Performs the same write-back as Next, then closes the dialog with OK.
            operationControl?.ValidateColumn(operationFormModel.Operation);
            this.UpdateContext();

            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Нажатие кнопки "Назад"
        /// </summary>
        private void BtnShowPrevious_Click(object sender, EventArgs e)
        {
            // Skips ValidateColumn and UpdateContext, so the current row's edits are not copied
            // and the totals stay unchanged.
            operationIndex--;
            UpdateButtons();
            CreateControl();
        }

        #endregion

        /// <summary>
        /// Корректировка интерфейса на основе валидности введенных данных
        /// </summary>
        private void OperationControl_ValidationChanged(object sender, EventArgs e)
        {
            // With 3 rows at index 2, Next stays disabled even when the view is valid.
            if (operationControl != null)
            {
                btnSaveClose.Enabled = operationControl.IsValid;
                btnSaveShowNext.Enabled = operationIndex < statementRows.Count - 1 && operationControl.IsValid;
            }
        }

        /// <summary>
        /// Обновляет доступность кнопок 
        /// </summary>
        private void UpdateButtons()
        {
            // Before a view exists, Next depends on the index alone.
            btnShowPrevious.Enabled = operationIndex > 0;

            if (operationControl != null)
            {
                btnSaveShowNext.Enabled = operationIndex < statementRows.Count - 1 && operationControl.IsValid;
            }
            else
            {
                btnSaveShowNext.Enabled = operationIndex < statementRows.Count - 1;
            }
        }

        #endregion
    }
}
