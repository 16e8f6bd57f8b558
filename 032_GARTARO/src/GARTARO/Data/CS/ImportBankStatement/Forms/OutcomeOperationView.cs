/*
 * Lets the user decide what happens to one outgoing bank-statement row: register a new expense,
 * skip it, link it to an unconfirmed expense, or link it to a current claim. The details panel is
 * filled to match that choice. The constructor reads the row and the candidate commitments and
 * claims from the StatementOperation controller, then LoadOperation fills the read-only statement
 * fields, picks the starting action and calls one of the Show*View methods. Each Show*View method
 * detaches the event handlers, rewrites the shared state (_operationContactId, _curClaimId,
 * _connectedOutcomeId) and the visible controls, re-runs validation and reattaches the handlers,
 * so its own assignments don't re-enter them. ValidateColumn copies the chosen action, contact and
 * details back onto a BankStatementRow, while IsValid and ValidationChanged report whether the
 * current choice may be accepted.
 */
namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;
    using OBVEVO.UIBase.Lookup;
    using OBVEVO.UIBase.Lookup.ListLookup;
    using App.Contacts;
    using App.DebtorContacts;
    using AccountCreation;
    using Model;

    internal partial class OutcomeOperationView : UserControl, IValidatableCell
    {
        #region Константы текста значений выпадающего списка для поля "Добавить расход в реестр текущих требований".

        /// <summary>
        /// Queue entries used when CanEditProcess returns false: five queues. They follow the "не
        /// добавлять" entry in cmbCurClaimsQueue, so an entry's combo index equals its queue
        /// number; for example, index 3 is the third queue.
        /// </summary>
        private const string _CurClaimQueue1StandartText = "в 1-ю очередь (судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)";

        private const string _CurClaimQueue2StandartText = "в 2-ю очередь (заработная плата)";

        private const string _CurClaimQueue3StandartText = "в 3-ю очередь (оплата деятельности лиц, привлеченных АУ)";

        private const string _CurClaimQueue4StandartText = "в 4-ю очередь (эксплуатационные платежи)";

        private const string _CurClaimQueue5StandartText = "в 5-ю очередь (иные платежи)";

        /// <summary>
        /// Queue entries used when CanEditProcess returns true: four queues, so the combo holds
        /// five items (indices 0 to 4). ShowAddOperationView checks this count before restoring a
        /// stored queue.
        /// </summary>
        private const string _CurClaimQueue1NaturalPersonText = "в 1-ю очередь (алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру)";

        private const string _CurClaimQueue2NaturalPersonText = "в 2-ю очередь (заработная плата)";

        private const string _CurClaimQueue3NaturalPersonText = "в 3-ю очередь (плата за жилое помещение и коммунальные услуги)";

        private const string _CurClaimQueue4NaturalPersonText = "в 4-ю очередь (иные платежи)";

        #endregion

        #region Поля.

        /// <summary>
        /// Unconfirmed expenses offered for linking. UpdateConnectedOutcomesCombobox adds one combo
        /// item per entry in the same order, and SetCommitment relies on that by indexing this list
        /// with the combo's SelectedIndex.
        /// </summary>
        private IList<AccountTransaction> _avaliableOutcomeCommitments;

        /// <summary>
        /// Current claims offered for linking. They are added to cmbConnectedOperation in list
        /// order, and SetCurClaim indexes this list with the combo's SelectedIndex.
        /// </summary>
        private IList<ClaimInfo> _avaliableOutcomeClaims;

        /// <summary>
        /// Current claim tied to the row, taken from a chosen commitment or claim. ValidateColumn
        /// writes null as Guid.Empty, and lnkShowClaim_LinkClicked does nothing while it is null.
        /// </summary>
        private Guid? _curClaimId;

        /// <summary>
        /// Database contact chosen for the row; null means none. With null, the add action is
        /// invalid and ValidateColumn clears the row's contact.
        /// </summary>
        private Guid? _operationContactId;

        /// <summary>
        /// Unconfirmed expense linked in confirm mode; ValidateColumn writes null as Guid.Empty.
        /// </summary>
        private Guid? _connectedOutcomeId;

        /// <summary>
        /// Row this view was built for. Its stored values seed the views, and its Sum and DocDate
        /// feed the partial-amount hints and the payment basing text.
        /// </summary>
        private BankStatementRow _currentOperation;

        /// <summary>
        /// True between RegisterGroupBoxOperationDetailsEvents and the next
        /// UnregisterGroupBoxOperationDetailsEvents. SetPvContactHint reads it to know whether it
        /// must detach the contact radio's handler itself.
        /// </summary>
        private bool _eventsRegistered;

        private StatementOperation _controller;

        /// <summary>
        /// Opens the contact forms behind lnkDetailsContact.
        /// </summary>
        private readonly IBankStatementBridge _bankStatementBridge;

        /// <summary>
        /// Shown instead of tblDetails inside gbOperationDetails when an ignored row has a reason
        /// to display. It sits on no form until AddTreatedReasonControlToIgnoreDetails(true) swaps
        /// it in.
        /// </summary>
        private Label _lblIgnoreText;

        private readonly Color _validColor = Color.FromArgb(255, 221, 196);

        /// <summary>
        /// White; CheckIfOperationDetailsValid paints the category and purpose fields with it
        /// whenever the add action isn't selected.
        /// </summary>
        private readonly Color _notValidColor = Color.White;
        #endregion

        #region Свойства.

        /// <summary>
        /// Результат предварительной проверки выбора действий (можно ли переходить к следующей записи, или нужно остаться на текущей).
        /// </summary>
        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                _isValid = value;
                // Raised on every assignment, even when the value is unchanged, so listeners hear
                // about each validation pass.
                ValidationChanged(this, EventArgs.Empty);
            }
        }

        private bool _isValid;

        /// <summary>
        /// Starts with an empty handler so the setter can invoke the event without a null check
        /// when nobody has subscribed.
        /// </summary>
        public event EventHandler<EventArgs> ValidationChanged = (sender, e) =>
        {
        };

        #endregion

        #region Конструкторы и основные обработчики событий.

        public OutcomeOperationView(StatementOperation controller, IBankStatementBridge bankStatementBridge)
        {
            _controller = controller;

            // Everything the view offers comes from the controller and is read once here. The
            // lists aren't reloaded later, so the link candidates stay fixed for the life of the
            // view.
            _currentOperation = _controller.Operation;
            _avaliableOutcomeCommitments = _controller.LoadTransactionItems();
            _avaliableOutcomeClaims = _controller.LoadMatchingClaims();
            _bankStatementBridge = bankStatementBridge;
            // The result of CanEditProcess only selects which set of queue entries is offered
            // below.
            bool isNaturalPerson = _controller.CanEditProcess();

            InitializeComponent();

            // Caps these auto-sized labels at the height of the row they share, so long text
            // doesn't make the table row grow. A width of 0 leaves the width unlimited.
            lblPaymentBasingValue.MaximumSize = new Size(0, lblPaymentBasing.Height);
            lblPartialOutcomeSumInfo.MaximumSize = new Size(0, radConfirmOperation.Height + radConfirmOperation.Margin.Vertical);
            lblPartialPaidInfo.MaximumSize = new Size(0, radConnectCurClaim.Height + radConnectCurClaim.Margin.Vertical);

            // Index 0 is "не добавлять" in both lists; ValidateColumn treats any higher index as
            // the queue number.
            if(isNaturalPerson)
                cmbCurClaimsQueue.Items.AddRange(new object[]
                {
                    "не добавлять", _CurClaimQueue1NaturalPersonText, _CurClaimQueue2NaturalPersonText,
                    _CurClaimQueue3NaturalPersonText, _CurClaimQueue4NaturalPersonText
                });
            else
                cmbCurClaimsQueue.Items.AddRange(new object[]
                {
                     "не добавлять", _CurClaimQueue1StandartText, _CurClaimQueue2StandartText,
                    _CurClaimQueue3StandartText, _CurClaimQueue4StandartText, _CurClaimQueue5StandartText
                });

            // Must run after the items are added, because the width is measured from them; the
            // dropdown becomes as wide as the longest entry.
            cmbCurClaimsQueue.DropDownWidth = GetDropDownWidth(cmbCurClaimsQueue);

            // Установка доступных категорий расходов.
            cmbCategory.Items.AddRange(_controller.GetExpenseCodes().ToArray());
            // Prepares the purpose lookup with the LFilters.CategoriesDebits filter before any
            // view assigns text to its ComboBox.
            ucSubCategory.Init(LFilters.CategoriesDebits, false, string.Empty, new string[0]);
            // Docked to fill, so when swapped into gbOperationDetails it covers the whole group;
            // its 12-point font keeps the control's font family.
            _lblIgnoreText = new Label()
            {
                Name = "_lblIgnoreText",
                Location = new Point(0, 0),
                Dock = DockStyle.Fill,
                BackColor = Color.FromArgb(255, 192, 192),
                Font = new Font(Font.FontFamily, 12),
                AutoSize = false
            };

            // Runs last because it needs both the designer controls and the loaded lists. No
            // handlers are attached yet, so setting the radios inside it triggers none of them.
            LoadOperation(_currentOperation);
        }

        #endregion

        #region Методы обработки данных для контроллера.

        /// <summary>
        /// Оболочка для загрузки данных из контроллера для выбранной в данный момент строки операции.
        /// </summary>
        /// <param name="operation">Строка операции.</param>
        private void LoadOperation(BankStatementRow operation)
        {
            // The group title comes from the controller and replaces the designer placeholder.
            gbBankStatementInfo.Text = _controller.BuildOperationTitle();

            // Отображение значений на форме.
            txtAccountTransactionSum.Text = _controller.FormatAmount(operation.Sum);
            txtDocumentName.Text = operation.DocumentSection;
            txtDocumentNumber.Text = operation.Number;
            txtDocumentFromDate.Text = operation.DocDate.ToString("dd.MM.yyyy");
            // Prefers the matched contact's name and INN; when those are blank or whitespace, the
            // values printed in the payment document are shown.
            txtContact.Text = !string.IsNullOrWhiteSpace(operation.ContactName) ? operation.ContactName : operation.DocumentContactName;
            txtINN.Text = !string.IsNullOrWhiteSpace(operation.ContactINN) ? operation.ContactINN : operation.DocumentContactINN;
            txtPaymentPurpose.Text = operation.PaymentPurpose;
            txtDatePaid.Text = operation.PaymentDate.ToString("dd.MM.yyyy");

            // Исходный статус для строки операции.
            ChangeOperationStatus(operation.Status);

            // Изначальное действие, которое будет выполняться над записью.
            OperationActions actionToUse = OperationActions.NotSelected;
            // An action saved on the row by an earlier ValidateColumn wins over the default
            // derived from the status. For example, a DuplicateOutcome row with no saved action
            // starts on IgnoreOperation.
            if (operation.SelectedAction == OperationActions.NotSelected)
            {
                actionToUse = GetActionByRowStatus(operation.Status);
            }
            else
            {
                actionToUse = operation.SelectedAction;
            }

            // For each of the four handled actions, exactly one radio ends up checked.
            radAddOperation.Checked = actionToUse == OperationActions.AddNewOperation;
            radIgnoreOperation.Checked = actionToUse == OperationActions.IgnoreOperation;
            radConfirmOperation.Checked = actionToUse == OperationActions.Confirmed;
            radConnectCurClaim.Checked = actionToUse == OperationActions.CreateCurClaimPayment;

            // The ignore message is prepared even when the row isn't ignored, so it is ready if
            // the user switches to skipping it.
            _lblIgnoreText.Text = _controller.BuildStatusMessage();

            // Guid.Empty means no matched contact, so the id is passed as null while the row's
            // name and INN still fill the display.
            if (operation.ContactId != Guid.Empty)
            {
                ChangeContactData(operation.ContactId, operation.ContactName, operation.ContactINN);
            }
            else
            {
                ChangeContactData(null, operation.ContactName, operation.ContactINN);
            }

            // Отображение элементов управления в соответствии с выбранным значением действия над записью.
            switch (actionToUse)
            {
                // Each of these views ends by attaching the event handlers, so user interaction is
                // handled only after one of them has run.
                case OperationActions.AddNewOperation:
                    ShowAddOperationView(operation);
                    break;
                case OperationActions.IgnoreOperation:
                    ShowIgnoreView();
                    break;
                case OperationActions.Confirmed:
                    ShowConfirmView();
                    break;
                case OperationActions.CreateCurClaimPayment:
                    ShowCurClaimView();
                    break;
            }
        }

        /// <summary>
        /// Выгрузка выбранного события обработки записи для дальнейшей обработки контроллером.
        /// </summary>
        /// <param name="operation">Строка операции.</param>
        public void ValidateColumn(BankStatementRow operation)
        {
            // The radios are tested in this order and the first checked one wins; if none is
            // checked, the row keeps its previous SelectedAction.
            if (radAddOperation.Checked)
            {
                operation.SelectedAction = OperationActions.AddNewOperation;
            }
            else if (radIgnoreOperation.Checked)
            {
                operation.SelectedAction = OperationActions.IgnoreOperation;
            }
            else if (radConfirmOperation.Checked)
            {
                operation.SelectedAction = OperationActions.Confirmed;
            }
            else if (radConnectCurClaim.Checked)
            {
                operation.SelectedAction = OperationActions.CreateCurClaimPayment;
            }

            // The contact goes through the controller rather than onto the row directly; with no
            // chosen contact, the row's contact is cleared.
            if (_operationContactId.HasValue)
            {
                _controller.AssignContact(operation, _operationContactId.Value);
            }
            else
            {
                _controller.ClearContact(operation);
            }

            // Detail fields are copied whatever the action, including values filled in from a
            // linked commitment or claim.
            operation.Category = cmbCategory.Text;
            operation.SubCategory = ucSubCategory.ComboBox.Text;
            operation.PaymentBasing = lblPaymentBasingValue.Text;
            operation.Notes = txtNote.Text;
            operation.IsOutcomeOnProcedure = cbIsOutcomeOnProcedure.Checked;
            // Null ids are stored as Guid.Empty, the value the combo update methods treat as
            // "nothing linked" when a row is shown again.
            operation.CurClaimId = _curClaimId.HasValue ? _curClaimId.Value : Guid.Empty;
            operation.ConnectedOutcomeId = _connectedOutcomeId.HasValue ? _connectedOutcomeId.Value : Guid.Empty;
            // Index 0 is "не добавлять". For example, index 3 gives ShouldAddClaim true and Queue
            // 3, while index 0 or -1 gives false and Queue 0.
            operation.ShouldAddClaim = cmbCurClaimsQueue.SelectedIndex > 0;
            operation.Queue = operation.ShouldAddClaim ? cmbCurClaimsQueue.SelectedIndex : 0;
        }

        #endregion

        #region Методы работы с элементами управления и вспомогательными методами.

        /// <summary>
        /// Показ панели для добавления текущей записи в перечень денежных операций.
        /// </summary>
        private void ShowAddOperationView()
        {
            // Parameterless form used by the radio handler; it restores the fields from the
            // current row's stored values.
            ShowAddOperationView(_currentOperation);
        }

        /// <summary>
        /// Показ панели для добавления записи в перечень денежных операций.
        /// </summary>
        /// <param name="operation">Строка операции для добавления.</param>
        private void ShowAddOperationView(BankStatementRow operation)
        {
            // Handlers are detached first so the assignments below don't fire TextChanged or
            // SelectedIndexChanged back into this view.
            UnregisterGroupBoxOperationDetailsEvents();
            // Puts tblDetails back and makes the group visible in case an earlier ignore view
            // replaced or hid it.
            AddTreatedReasonControlToIgnoreDetails(false);
            gbOperationDetails.Text = "Детали регистрации расхода";

            // Unlocks the fields that the confirm and claim views lock.
            SetTreatedReasonEnabled(true);
            ResetConnectedOperationCombobox();

            // Values come from the row, so switching away and back shows what was stored on the
            // row, not what was typed in between.
            cmbCategory.Text = operation.Category;
            ucSubCategory.ComboBox.Text = operation.SubCategory;
            // The basing text is built without category or purpose;
            // OutcomeOperationView_TextChanged rebuilds it with them once the handlers are
            // attached.
            lblPaymentBasingValue.Text = _controller.BuildDocumentTitle(txtDocumentName.Text, _currentOperation.DocDate, txtDocumentNumber.Text, "", "");
            txtNote.Text = operation.Notes;
            cbIsOutcomeOnProcedure.Checked = operation.IsOutcomeOnProcedure;
            // A new expense links to no claim or commitment, so both ids are cleared and the queue
            // picker replaces the claim link.
            _curClaimId = null;

            tblAddClaim.Visible = true;
            lnkShowClaim.Visible = false;
            _connectedOutcomeId = null;
            lblPartialPaidInfo.Visible = false;
            lblPartialOutcomeSumInfo.Visible = false;

            // A stored queue is restored only if it fits the current list; for example, Queue 5
            // with the four-queue list (items 0 to 4) falls back to 0.
            if (operation.ShouldAddClaim && operation.Queue < cmbCurClaimsQueue.Items.Count)
            {
                cmbCurClaimsQueue.SelectedIndex = operation.Queue;
            }
            else
            {
                cmbCurClaimsQueue.SelectedIndex = 0;
            }

            // Validates before reattaching the handlers, so IsValid reflects the restored contact.
            CheckIfOperationDetailsValid();
            RegisterGroupBoxOperationDetailsEvents();
        }

        /// <summary>
        /// Показ панели с уточнением причины игнорирования строки.
        /// </summary>
        private void ShowIgnoreView()
        {
            // Detached so the changes below run no handlers; reattached at the end.
            UnregisterGroupBoxOperationDetailsEvents();
            gbOperationDetails.Text = "Причина игнорирования денежной операции";
            ResetConnectedOperationCombobox();

            // Only these two statuses have a reason to show, so the reason label replaces the
            // details table. For any other status, the whole details group is hidden.
            if (_currentOperation.Status == JoinIssueKind.OutcomeContactNotFound ||
                _currentOperation.Status == JoinIssueKind.DuplicateOutcome)
            {
                // When it swaps the label in, this call also retitles the group, overriding the
                // title set just above.
                AddTreatedReasonControlToIgnoreDetails(true);
                _lblIgnoreText.Text = _controller.BuildStatusMessage();
            }
            else
            {
                // Stays hidden until a later view calls
                // AddTreatedReasonControlToIgnoreDetails(false), which sets Visible back to true.
                gbOperationDetails.Visible = false;
            }

            // No linked amount applies to a skipped row, so both partial-amount hints are hidden.
            lblPartialPaidInfo.Visible = false;
            lblPartialOutcomeSumInfo.Visible = false;

            // Validation passes here because the add radio isn't checked.
            CheckIfOperationDetailsValid();
            RegisterGroupBoxOperationDetailsEvents();
        }

        /// <summary>
        /// Показ панели для связи записи с имеющимися неподтверждёнными расходами.
        /// </summary>
        private void ShowConfirmView()
        {
            UnregisterGroupBoxOperationDetailsEvents();
            AddTreatedReasonControlToIgnoreDetails(false);
            gbOperationDetails.Text = "Детали связанного неподтверждённого расхода";

            AccountTransaction selectedCommitment = null;

            // With no commitments, the combo stays in the disabled state left by earlier views and
            // selectedCommitment stays null, so SetCommitment empties the details.
            bool isAnyCommitmentPresent = _avaliableOutcomeCommitments.Any();

            if (isAnyCommitmentPresent)
            {
                // Fills the combo and selects an item while the handlers are detached, so the
                // selection is read directly below instead of through SelectedIndexChanged.
                UpdateConnectedOutcomesCombobox();

                if (cmbConnectedOperation.SelectedItem is SelectItem selectedItem)
                {
                    selectedCommitment = selectedItem.Value as AccountTransaction;
                }
            }

            // Details come from the linked commitment and are locked; the user changes them only
            // by picking another commitment.
            SetTreatedReasonEnabled(false);
            SetCommitment(selectedCommitment);
            CheckIfOperationDetailsValid();
            RegisterGroupBoxOperationDetailsEvents();
        }

        /// <summary>
        /// Заполнение и установка элементов управления на форме в соответствии с выбранным действием для записи, подтверждение вычета из денежной операции при этом неподтверждённого расхода.
        /// </summary>
        /// <param name="commitment">Выбранный пользователем неподтверждённый расход.</param>
        private void SetCommitment(AccountTransaction commitment)
        {
            if (commitment != null)
            {
                // The commitment's payer is shown by name and INN with no database id, so
                // _operationContactId becomes null.
                ChangeContactData(null, commitment.Payer, commitment.PayerINN);
                cmbCategory.Text = commitment.Category;
                ucSubCategory.ComboBox.Text = commitment.SubCategory;
                lblPaymentBasingValue.Text = _controller.BuildDocumentTitle(txtDocumentName.Text, _currentOperation.DocDate, txtDocumentNumber.Text, commitment.Category, commitment.SubCategory);


                txtNote.Text = commitment.Notes;
                cbIsOutcomeOnProcedure.Checked = commitment.IsOutcomeOnProcedure;
                // The commitment's own claim link is carried over, and the claim link appears only
                // if it has one. The queue picker is hidden because no new claim is added.
                _curClaimId = commitment.CurClaimId;
                tblAddClaim.Visible = false;
                lnkShowClaim.Visible = _curClaimId.HasValue;
                _connectedOutcomeId = commitment.AccountTransactionId;

                decimal sum = _currentOperation.Sum;
                // Relies on the combo items matching _avaliableOutcomeCommitments one to one and
                // in order, as UpdateConnectedOutcomesCombobox builds them.
                decimal commitmentSum = _avaliableOutcomeCommitments[cmbConnectedOperation.SelectedIndex].Sum;
                lblPartialOutcomeSumInfo.Text = GetPartialOutcomeSumText(sum, commitmentSum);
                // Shown only for a partial confirmation. For example, a Sum of 3000 against a 5000
                // commitment shows both amounts and is visible because 3000 < 5000; a Sum of 5000
                // or more hides it.
                lblPartialOutcomeSumInfo.Visible = sum < commitmentSum;

                lblPartialPaidInfo.Visible = false;
            }
            else
            {
                // Without a commitment, the details are emptied, the contact falls back to the
                // document values and the queue picker returns.
                ChangeContactData(null, null, null);
                cmbCategory.Text = string.Empty;
                ucSubCategory.ComboBox.Text = "";
                lblPaymentBasingValue.Text = _controller.BuildDocumentTitle(txtDocumentName.Text, _currentOperation.DocDate, txtDocumentNumber.Text, "", "");
                txtNote.Text = "";
                cbIsOutcomeOnProcedure.Checked = false;
                _curClaimId = null;
                lnkShowClaim.Visible = false;
                tblAddClaim.Visible = true;
                lblPartialOutcomeSumInfo.Visible = false;
                lblPartialPaidInfo.Visible = false;
            }
        }

        /// <summary>
        /// Показ панели для связи записи с имеющимися текущими требованиями.
        /// </summary>
        private void ShowCurClaimView()
        {
            UnregisterGroupBoxOperationDetailsEvents();
            AddTreatedReasonControlToIgnoreDetails(false);
            gbOperationDetails.Text = "Детали расхода по данным из связанного текущего требования";

            ClaimInfo CurClaimWithData = null;
            // With no claims, CurClaimWithData stays null and SetCurClaim empties the details.
            bool isClaimPresent = _avaliableOutcomeClaims.Any();
            if (isClaimPresent)
            {
                // Selection happens with the handlers detached, so the chosen claim is read right
                // after.
                UpdateCurClaimsCombobox();
                if (cmbConnectedOperation.SelectedItem is SelectItem selectedItem)
                {
                    CurClaimWithData = selectedItem.Value as ClaimInfo;
                }
            }

            // Claim data drives the details, so the editable fields are locked.
            SetTreatedReasonEnabled(false);
            SetCurClaim(CurClaimWithData);
            CheckIfOperationDetailsValid();
            RegisterGroupBoxOperationDetailsEvents();
        }

        /// <summary>
        /// Заполнение и установка элементов управления на форме в соответствии с выбранным действием для записи, подтверждение вычета из денежной операции при этом текущего требования.
        /// </summary>
        /// <param name="curClaimWithData">Выбранное пользователем текущее требование.</param>
        private void SetCurClaim(ClaimInfo curClaimWithData)
        {
            if (curClaimWithData != null)
            {
                // A claim with a contact id is resolved through the controller into a database
                // contact; Guid.Empty clears the contact.
                if (curClaimWithData.ContactId != Guid.Empty)
                {
                    ChangeContactData(curClaimWithData.ContactId);
                }
                else
                {
                    ChangeContactData(null, null, null);
                }

                // The claim's commitment and reason fill the category and purpose.
                cmbCategory.Text = curClaimWithData.Commitment;
                ucSubCategory.ComboBox.Text = curClaimWithData.ClaimReason;

                lblPaymentBasingValue.Text = _controller.BuildDocumentTitle(txtDocumentName.Text, _currentOperation.DocDate, txtDocumentNumber.Text, curClaimWithData.Commitment, curClaimWithData.ClaimReason);


                cbIsOutcomeOnProcedure.Checked = false;
                tblAddClaim.Visible = false;
                lnkShowClaim.Visible = true;
                // The claim becomes the linked claim and no unconfirmed expense is linked.
                _curClaimId = curClaimWithData.ClaimId;
                _connectedOutcomeId = null;

                decimal sum = _currentOperation.Sum;
                // Same index alignment as in SetCommitment, here with _avaliableOutcomeClaims and
                // UpdateCurClaimsCombobox.
                decimal claimSum = _avaliableOutcomeClaims[cmbConnectedOperation.SelectedIndex].Sum;
                lblPartialPaidInfo.Text = GetPaidDebtSumText(sum, claimSum);
                // For example, a Sum of 4000 against a 10000 claim shows the partial-payment hint;
                // a Sum of 10000 or more hides it.
                lblPartialPaidInfo.Visible = sum < claimSum;

                lblPartialOutcomeSumInfo.Visible = false;

            }
            else
            {
                ChangeContactData(null, null, null);
                cmbCategory.Text = string.Empty;
                ucSubCategory.ComboBox.Text = "";
                lblPaymentBasingValue.Text = _controller.BuildDocumentTitle(txtDocumentName.Text, _currentOperation.DocDate, txtDocumentNumber.Text, "", "");
                txtNote.Text = "";
                cbIsOutcomeOnProcedure.Checked = false;
                _curClaimId = null;
                lnkShowClaim.Visible = false;
                tblAddClaim.Visible = true;
                lblPartialPaidInfo.Visible = false;
                lblPartialOutcomeSumInfo.Visible = false;
            }
        }

        /// <summary>
        /// Обновление выпадающего списка неподтвержденных расходов (в случае доступности вариантов связи, делает его активным).
        /// </summary>
        private void UpdateConnectedOutcomesCombobox()
        {
            // Cleared first so repeated calls don't pile up items.
            cmbConnectedOperation.Items.Clear();

            if (_avaliableOutcomeCommitments.Any())
            {
                // Включение непустого списка доступных неподтвержденных расходов.
                var sumPrefix = _controller.GetPayerName();
                foreach (AccountTransaction commitment in _avaliableOutcomeCommitments)
                {
                    // Item text is the payer name, the sum after a minus sign with two decimals in
                    // the current culture's format, the category, and the payment date as
                    // dd.MM.yyyy. The commitment travels in Value for GetSelectedItemValue.
                    cmbConnectedOperation.Items.Add(new SelectItem
                    {
                        Text = String.Format("{0} -{1:N2} {2} {3:dd.MM.yyyy}", sumPrefix, commitment.Sum,
                            commitment.Category, commitment.PaymentDate),
                        Value = commitment
                    });
                }

                // Reselects the commitment linked earlier. If it is no longer in the list,
                // SelectedIndex stays -1 and the first item is taken instead.
                if (_currentOperation.ConnectedOutcomeId != Guid.Empty)
                {
                    for (int i = 0; i < _avaliableOutcomeCommitments.Count; i++)
                        if (_avaliableOutcomeCommitments[i].AccountTransactionId == _currentOperation.ConnectedOutcomeId)
                        {
                            cmbConnectedOperation.SelectedIndex = i;
                            break;
                        }

                    if (cmbConnectedOperation.SelectedIndex < 0)
                        cmbConnectedOperation.SelectedIndex = 0;
                }
                else
                {
                    cmbConnectedOperation.SelectedIndex = 0;
                }

                // DropDownList keeps the user to listed items. The empty case switches to DropDown
                // because only that style lets Text show a free message.
                cmbConnectedOperation.DropDownStyle = ComboBoxStyle.DropDownList;
                cmbConnectedOperation.Enabled = true;
            }
            else
            {
                // Блокировка пустого списка доступных неподтвержденных расходов.
                cmbConnectedOperation.DropDownStyle = ComboBoxStyle.DropDown;
                cmbConnectedOperation.Text = "Не обнаружено неподтверждённых расходов с данным контрагентом и суммой";
                cmbConnectedOperation.Enabled = false;
            }
        }

        /// <summary>
        /// Обновление выпадающего списка текущих требований (в случае доступности вариантов связи, делает его активным).
        /// </summary>
        private void UpdateCurClaimsCombobox()
        {
            // Same scheme as UpdateConnectedOutcomesCombobox, but with claims and the ClaimId
            // saved on the row.
            cmbConnectedOperation.Items.Clear();

            if (_avaliableOutcomeClaims.Any())
            {
                // Включение непустого списка доступных текущих требований.
                var sumPrefix = _controller.GetPayerName();
                foreach (ClaimInfo claimWithData in _avaliableOutcomeClaims)
                {
                    cmbConnectedOperation.Items.Add(new SelectItem
                    {
                        Text = String.Format("{0} -{1:N2} {2} {3:dd.MM.yyyy}", sumPrefix, claimWithData.Sum,
                            claimWithData.Commitment, claimWithData.ClaimDate),
                        Value = claimWithData
                    });
                }

                // Reselects the claim linked earlier, or falls back to the first item when it is
                // missing.
                if (_currentOperation.CurClaimId != Guid.Empty)
                {
                    for (int i = 0; i < _avaliableOutcomeClaims.Count; i++)
                        if (_avaliableOutcomeClaims[i].ClaimId == _currentOperation.CurClaimId)
                        {
                            cmbConnectedOperation.SelectedIndex = i;
                            break;
                        }

                    if (cmbConnectedOperation.SelectedIndex < 0)
                        cmbConnectedOperation.SelectedIndex = 0;
                }
                else
                {
                    cmbConnectedOperation.SelectedIndex = 0;
                }

                cmbConnectedOperation.DropDownStyle = ComboBoxStyle.DropDownList;
                cmbConnectedOperation.Enabled = true;
            }
            else
            {
                // Блокировка пустого списка доступных текущих требований.
                cmbConnectedOperation.DropDownStyle = ComboBoxStyle.DropDown;
                cmbConnectedOperation.Text = "Не обнаружено текущих требований с данным контрагентом и суммой";
                cmbConnectedOperation.Enabled = false;
            }
        }

        /// <summary>
        /// Очистка и блокировка выпадающего списка связываемых записей.
        /// </summary>
        private void ResetConnectedOperationCombobox()
        {
            // Used by the add and ignore views, where no link applies; the DropDown style lets the
            // hint text show in the disabled box.
            cmbConnectedOperation.Items.Clear();
            cmbConnectedOperation.DropDownStyle = ComboBoxStyle.DropDown;
            cmbConnectedOperation.Text = "Список появится, если выбрать один из пунктов 'Связать запись'";
            cmbConnectedOperation.Enabled = false;
        }

        /// <summary>
        /// Текст подсказки о частичном подтверждении неподтверждённого расхода.
        /// </summary>
        /// <param name="sum">Сумма операции.</param>
        /// <param name="commitmentSum">Сумма неподтверждённого расхода.</param>
        private string GetPartialOutcomeSumText(decimal sum, decimal commitmentSum)
        {
            // N2 prints both amounts with two decimals and the current culture's group separators.
            return string.Format("Будет подтверждено {0:N2} руб. из {1:N2} руб.", sum, commitmentSum);
        }

        /// <summary>
        /// Текст подсказки о частичном погашении текущего требования.
        /// </summary>
        /// <param name="sum">Сумма операции.</param>
        /// <param name="claimSum">Сумма текущего требования.</param>
        private string GetPaidDebtSumText(decimal sum, decimal claimSum)
        {
            return string.Format("Будет погашено {0:N2} руб. из {1:N2} руб.", sum, claimSum);
        }

        /// <summary>
        /// Получение значения выбранного элемента выпадающего списка связываемых записей.
        /// </summary>
        /// <typeparam name="T">Тип значения.</typeparam>
        private T GetSelectedItemValue<T>() where T : class
        {
            // Returns null when nothing is selected, when the item isn't a SelectItem, or when its
            // Value isn't a T. For example, asking for ClaimInfo while commitments are listed
            // yields null.
            if (cmbConnectedOperation.SelectedItem != null)
            {
                SelectItem selectedItem = cmbConnectedOperation.SelectedItem as SelectItem;
                if (selectedItem != null)
                {
                    return selectedItem.Value as T;
                }
            }

            return default(T);
        }

        /// <summary>
        /// Установка элементов управления в состояние неактивности на время обработки методов для контроллера.
        /// </summary>
        private void UnregisterGroupBoxOperationDetailsEvents()
        {
            // Removing a handler that isn't attached does nothing in .NET, so the first call,
            // before any registration, has no effect.
            radAddOperation.CheckedChanged -= radAddOperation_CheckedChanged;
            radIgnoreOperation.CheckedChanged -= radIgnoreOperation_CheckedChanged;
            radConfirmOperation.CheckedChanged -= radConfirmOperation_CheckedChanged;
            radConnectCurClaim.CheckedChanged -= radConnectCurClaim_CheckedChanged;
            cmbConnectedOperation.SelectedIndexChanged -= cmbConnectedOperations_SelectedIndexChanged;
            // radDetailsNewContact is paired with the handler named radInDatabase_CheckedChanged,
            // here and in RegisterGroupBoxOperationDetailsEvents.
            radDetailsNewContact.CheckedChanged -= radInDatabase_CheckedChanged;
            lnkDetailsContact.LinkClicked -= lnkDetailsContact_LinkClicked;
            cmbCategory.TextChanged -= OutcomeOperationView_TextChanged;
            ucSubCategory.TextChanged -= OutcomeOperationView_TextChanged;
            lnkShowClaim.LinkClicked -= lnkShowClaim_LinkClicked;
            _eventsRegistered = false;
        }

        /// <summary>
        /// Установка элементов управления в стостояние активности после обработки методов для контроллера.
        /// </summary>
        private void RegisterGroupBoxOperationDetailsEvents()
        {
            // Uses +=, so each call must follow an unregister; two calls in a row would attach
            // every handler twice and run it twice per event.
            radAddOperation.CheckedChanged += radAddOperation_CheckedChanged;
            radIgnoreOperation.CheckedChanged += radIgnoreOperation_CheckedChanged;
            radConfirmOperation.CheckedChanged += radConfirmOperation_CheckedChanged;
            radConnectCurClaim.CheckedChanged += radConnectCurClaim_CheckedChanged;
            cmbConnectedOperation.SelectedIndexChanged += cmbConnectedOperations_SelectedIndexChanged;
            radDetailsNewContact.CheckedChanged += radInDatabase_CheckedChanged;
            lnkDetailsContact.LinkClicked += lnkDetailsContact_LinkClicked;
            cmbCategory.TextChanged += OutcomeOperationView_TextChanged;
            ucSubCategory.TextChanged += OutcomeOperationView_TextChanged;
            lnkShowClaim.LinkClicked += lnkShowClaim_LinkClicked;
            _eventsRegistered = true;
        }

        /// <summary>
        /// Блокировка/разблокировка части элементов управления на форме.
        /// </summary>
        /// <param name="value">Новое состояние контролов (разблокированы или заблокированы).</param>
        private void SetTreatedReasonEnabled(bool value)
        {
            // radInDatabase's state set here can be changed afterwards by SetPvContactHint, which
            // enables it only when a contact name exists.
            radInDatabase.Enabled = value;
            radDetailsNewContact.Enabled = value;
            lnkDetailsContact.Enabled = value;
            cmbCategory.Enabled = value;
            ucSubCategory.Enabled = value;
            // The note is made read-only rather than disabled.
            txtNote.ReadOnly = !value;
            cbIsOutcomeOnProcedure.Enabled = value;
            cmbCurClaimsQueue.Enabled = value;
        }

        /// <summary>
        /// Установка доступности вариантов действий в зависимости от статуса строки операции.
        /// </summary>
        /// <param name="status">Статус строки операции.</param>
        private void ChangeOperationStatus(JoinIssueKind status)
        {
            // Statuses not listed leave the radios' Enabled values as they were.
            switch (status)
            {
                // A duplicate can only be skipped.
                case JoinIssueKind.DuplicateOutcome:
                    radAddOperation.Enabled = false;
                    radIgnoreOperation.Enabled = true;
                    radConfirmOperation.Enabled = false;
                    radConnectCurClaim.Enabled = false;
                    break;
                case JoinIssueKind.OneOutcomeJoin:
                case JoinIssueKind.ManyOutcomesJoin:
                case JoinIssueKind.OutcomeWithoutType:
                case JoinIssueKind.OutcomeContactNotFound:
                case JoinIssueKind.OneCurClaimJoin:
                case JoinIssueKind.ManyCurClaimsJoin:
                    radAddOperation.Enabled = true;
                    radIgnoreOperation.Enabled = true;
                    // Linking is offered only when the controller returned candidates; for
                    // example, an empty claim list disables the claim radio even for a
                    // OneCurClaimJoin row.
                    radConfirmOperation.Enabled = _avaliableOutcomeCommitments.Any();
                    radConnectCurClaim.Enabled = _avaliableOutcomeClaims.Any();
                    break;
            }
        }

        /// <summary>
        /// Определение действия по умолчанию для строки операции по её статусу.
        /// </summary>
        /// <param name="status">Статус строки операции.</param>
        private OperationActions GetActionByRowStatus(JoinIssueKind status)
        {
            // Never returns NotSelected. Every status not named here, such as OutcomeWithoutType
            // or OutcomeContactNotFound, defaults to adding a new expense.
            if (status == JoinIssueKind.DuplicateOutcome)
                return OperationActions.IgnoreOperation;

            if (status == JoinIssueKind.OneOutcomeJoin || status == JoinIssueKind.ManyOutcomesJoin)
                return OperationActions.Confirmed;

            if (status == JoinIssueKind.OneCurClaimJoin || status == JoinIssueKind.ManyCurClaimsJoin)
                return OperationActions.CreateCurClaimPayment;

            return OperationActions.AddNewOperation;
        }

        /// <summary>
        /// Вычисление ширины выпадающего списка по самому длинному элементу.
        /// </summary>
        /// <param name="comboBox">Выпадающий список.</param>
        private int GetDropDownWidth(ComboBox comboBox)
        {
            // Items are measured with TextRenderer in the combo's font; an empty list gives 0.
            int maxWidth = 0;
            foreach (object item in comboBox.Items)
            {
                int width = TextRenderer.MeasureText(item.ToString(), comboBox.Font).Width;
                if (width > maxWidth)
                {
                    maxWidth = width;
                }
            }

            return maxWidth;
        }

        /// <summary>
        /// Переключение содержимого панели деталей между причиной игнорирования и деталями расхода.
        /// </summary>
        /// <param name="showIgnoreText">
        /// True - показывается причина игнорирования операции,
        /// false - показываются детали расхода.
        /// </param>
        private void AddTreatedReasonControlToIgnoreDetails(bool showIgnoreText)
        {
            if (showIgnoreText)
            {
                // The Contains checks make each swap happen only once per direction, so repeated
                // calls neither re-add controls nor retitle the group.
                if (!gbOperationDetails.Controls.Contains(_lblIgnoreText))
                {
                    gbOperationDetails.Text = "Причина игнорирования операции";

                    gbOperationDetails.Controls.Remove(tblDetails);
                    gbOperationDetails.Controls.Add(_lblIgnoreText);
                }
            }
            else
            {
                if (!gbOperationDetails.Controls.Contains(tblDetails))
                {
                    // The title follows the checked radio; with none of these three checked, the
                    // title stays as it was.
                    if (radAddOperation.Checked)
                    {
                        gbOperationDetails.Text = "Детали регистрации расхода";
                    }
                    else if (radConfirmOperation.Checked)
                    {
                        gbOperationDetails.Text = "Детали связанного неподтверждённого расхода";
                    }
                    else if (radConnectCurClaim.Checked)
                    {
                        gbOperationDetails.Text = "Детали расхода по данным из связанного текущего требования";
                    }

                    gbOperationDetails.Controls.Remove(_lblIgnoreText);
                    gbOperationDetails.Controls.Add(tblDetails);
                }

                // Возможно, что tblDetails уже является дочерним элементом gbOperationDetails. Убеждаемся, что он отображается.
                gbOperationDetails.Visible = true;
            }
        }

        /// <summary>
        /// Устанавливает контрагента операции.
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента.</param>
        private void ChangeContactData(Guid contactId)
        {
            // An id the controller can't find clears the contact instead of keeping an unresolved
            // id.
            var contactEntry = _controller.FindContact(contactId);
            if (contactEntry != null)
                ChangeContactData(contactEntry.contact_id, _controller.ResolveContactName(contactEntry),
                    contactEntry.inn);
            else
                ChangeContactData(null, null, null);
        }

        /// <summary>
        /// Очищает данные контрагента операции.
        /// </summary>
        private void ChangeContactData()
        {
            // Called when the user picks the new-contact radio.
            ChangeContactData(null, null, null);
        }

        /// <summary>
        /// Устанавливает данные контрагента операции вручную.
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента (если null, то контрагент указывается вручную или выбирается из выписки).</param>
        /// <param name="contactName">Имя контрагента.</param>
        /// <param name="contactINN">ИНН контрагента.</param>
        private void ChangeContactData(Guid? contactId, string contactName, string contactINN)
        {
            // The id is stored before SetPvContactHint runs; that method keeps its radio change
            // from reaching the handler, which would reset this id to null.
            _operationContactId = contactId;
            SetPvContactHint(contactName);
            // Only null falls back to the document values, and an empty string is shown as is. For
            // example, (null, null, null) shows DocumentContactName and DocumentContactINN.
            txtContact.Text = contactName ?? _currentOperation.DocumentContactName;
            txtINN.Text = contactINN ?? _currentOperation.DocumentContactINN;
        }

        /// <summary>
        /// Устанавливает данные о необходимости создать контрагента операции и данные по нему.
        /// </summary>
        /// <param name="contactName">Имя контрагента.</param>
        private void SetPvContactHint(string contactName)
        {
            // A non-empty name means contact data exists: the link shows the name, the marker
            // turns green and "already in database" is checked.
            if (!string.IsNullOrEmpty(contactName))
            {
                lnkDetailsContact.Text = contactName;
                SetContactHelpLabelColor(true);
                radInDatabase.Enabled = true;
                radInDatabase.Checked = true;
            }
            else
            {
                lnkDetailsContact.Text = "Выбрать контрагента";
                SetContactHelpLabelColor(false);
                radInDatabase.Enabled = false;
                // Detached around the programmatic check so the handler can't clear the id
                // ChangeContactData has just stored. It is reattached only if it had been
                // attached, so no handler is added outside a registration.
                if (_eventsRegistered) radDetailsNewContact.CheckedChanged -= radInDatabase_CheckedChanged;
                radDetailsNewContact.Checked = true;
                if (_eventsRegistered) radDetailsNewContact.CheckedChanged += radInDatabase_CheckedChanged;
            }
        }

        /// <summary>
        /// Меняет цвет подсказки про создание контрагента в зависимости от наличия или отсутствия данных контрагента для создания.
        /// </summary>
        /// <param name="valid">Данные для создания контрагента есть.</param>
        private void SetContactHelpLabelColor(bool valid)
        {
            // Colours the marker next to the contact link.
            pvContact.ForeColor = valid ? Color.LimeGreen : Color.Red;
        }

        #endregion

        #region Методы для обработчиков событий.

        /// <summary>
        /// Предварительная проверка заполнения полей для регистрации расхода.
        /// </summary>
        private void CheckIfOperationDetailsValid()
        {
            // Only the add action needs checking; other actions are valid at once and the category
            // fields go back to white.
            if (!radAddOperation.Checked)
            {
                IsValid = true;
                ucSubCategory.BackColor = _notValidColor;
                cmbCategory.BackColor = _notValidColor;
                return;
            }

            bool valid = true;
            // In add mode, validity depends only on having a database contact id; category and
            // purpose aren't checked here.
            if (_operationContactId == null)
            {
                valid = false;
                SetContactHelpLabelColor(false);
            }
            else
            {
                SetContactHelpLabelColor(true);
            }

            IsValid = valid;
        }

        /// <summary>
        /// Обработчик действия "Зарегистрировать новую запись" выбранного варианта действия для записи.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void radAddOperation_CheckedChanged(object sender, EventArgs e)
        {
            // CheckedChanged also fires for the radio being unchecked; the Checked test lets only
            // the newly selected radio act.
            if (radAddOperation.Checked)
            {
                ShowAddOperationView();
            }
        }

        /// <summary>
        /// Обработчик действия "Пропустить запись" выбранного варианта действия для записи.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void radIgnoreOperation_CheckedChanged(object sender, EventArgs e)
        {
            // Acts only when this radio becomes checked.
            if (radIgnoreOperation.Checked)
            {
                ShowIgnoreView();
            }
        }

        /// <summary>
        /// Обработчик действия "Связать запись с неподтверждённым расходом" выбранного варианта действия для записи.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void radConfirmOperation_CheckedChanged(object sender, EventArgs e)
        {
            // Acts only when this radio becomes checked.
            if (radConfirmOperation.Checked)
            {
                ShowConfirmView();
            }
        }

        /// <summary>
        /// Обработчик действия "Связать запись с текущим требованием (и погасить его)" выбранного варианта действия для записи.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void radConnectCurClaim_CheckedChanged(object sender, EventArgs e)
        {
            // Acts only when this radio becomes checked.
            if (radConnectCurClaim.Checked)
            {
                ShowCurClaimView();
            }
        }

        /// <summary>
        /// Обработчик выбора неподтверднного расхода из предложенного списка.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void cmbConnectedOperations_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Views fill this combo with the handlers detached, so this runs on the user's own
            // selection; the active link radio decides which setter applies it.
            if (radConfirmOperation.Checked)
            {
                AccountTransaction commitment = GetSelectedItemValue<AccountTransaction>();
                SetCommitment(commitment);
            }
            else if (radConnectCurClaim.Checked)
            {
                ClaimInfo curClaimWithData = GetSelectedItemValue<ClaimInfo>();
                SetCurClaim(curClaimWithData);
            }
        }

        /// <summary>
        /// Обработчик изменения вида и цели расхода.
        /// </summary>
        private void OutcomeOperationView_TextChanged(object sender, EventArgs e)
        {
            // Rebuilds the payment basing from the current category and purpose, then revalidates.
            lblPaymentBasingValue.Text = _controller.BuildDocumentTitle(txtDocumentName.Text, _currentOperation.DocDate, txtDocumentNumber.Text, cmbCategory.Text, ucSubCategory.ComboBox.Text);
            CheckIfOperationDetailsValid();
        }

        /// <summary>
        /// Обработчик щелчка по активной ссылке открытия формы изменения/доабвления данных создаваемого с операцией текущего требования.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void lnkShowClaim_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Does nothing without a linked claim; the properties form is shown modally over the
            // parent form and disposed after it closes.
            if (_curClaimId.HasValue)
            {
                using (CurClaimProps.ClaimPropertiesForm curClaimPropsForm = new CurClaimProps.ClaimPropertiesForm(_controller.GetClaimProps(_curClaimId.Value)))
                    curClaimPropsForm.ShowDialog(ParentForm);
            }
        }

        /// <summary>
        /// Обработчик перехода по ссылке на выбор/создание контрагента операции.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void lnkDetailsContact_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // With a contact chosen, the link opens it read-only; otherwise it opens the picker,
            // where Guid.Empty means nothing was picked and the contact is left unchanged.
            if (_operationContactId.HasValue)
            {
                _bankStatementBridge.OpenContactFormReadOnly(_operationContactId.Value, Parent as Form);
            }
            else
            {
                var selectedContactId = _bankStatementBridge.OpenContactForm();
                if (selectedContactId != Guid.Empty)
                    ChangeContactData(selectedContactId);
            }

            // Revalidates in both cases, so a newly picked contact makes the add action valid.
            CheckIfOperationDetailsValid();
        }

        /// <summary>
        /// Обработчик выбора использования данных операции.
        /// </summary>
        /// <param name="sender">Кем вызван обработчик.</param>
        /// <param name="e">Данные vызова.</param>
        private void radInDatabase_CheckedChanged(object sender, EventArgs e)
        {
            // Only the switch to the new-contact radio acts: it drops the database contact, which
            // makes the add action invalid until a contact is chosen again.
            if (radDetailsNewContact.Checked)
            {
                ChangeContactData();
                CheckIfOperationDetailsValid();
            }
        }

        #endregion
    }
}
