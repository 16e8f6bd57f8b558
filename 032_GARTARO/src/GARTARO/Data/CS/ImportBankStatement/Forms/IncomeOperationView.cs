namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;
    using App.Contacts;
    using AccountCreation;
    using Model;

    /// <summary>
    /// The income row of a bank statement in the confirmation form (OperationConfirmForm): shows the payment and lets the
    /// user register it as an income with its category or ignore it. An income whose payer is not in the database or
    /// that is already registered can only be ignored.
    /// </summary>
    internal class IncomeOperationView : UserControl, IValidatableCell
    {
        private readonly StatementOperation _controller;
        private readonly RadioButton radAddOperation = new RadioButton { Text = "Зарегистрировать поступление", AutoSize = true };
        private readonly RadioButton radIgnoreOperation = new RadioButton { Text = "Игнорировать поступление", AutoSize = true };
        private readonly ComboBox cmbCategory = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 400 };
        private readonly TextBox txtNote = new TextBox { Multiline = true, Width = 400, Height = 50 };
        private bool _isValid;

        public IncomeOperationView(StatementOperation controller, IBankStatementBridge bankStatementBridge)
        {
            _controller = controller;
            BankStatementRow operation = controller.Operation;
            Size = new Size(640, 360);

            var table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true };
            Action<string, Control> add = (caption, control) =>
            {
                table.Controls.Add(new Label { Text = caption, AutoSize = true });
                table.Controls.Add(control);
            };
            Func<string, Label> text = value => new Label { Text = value, AutoSize = true, MaximumSize = new Size(440, 0) };
            add(string.Empty, text(controller.BuildOperationTitle()));
            add("Сумма:", text(controller.FormatAmount(operation.Sum)));
            add("Документ:", text(string.Format("{0} № {1} от {2:dd.MM.yyyy}", operation.DocumentSection, operation.Number, operation.DocDate)));
            add("Плательщик:", text(string.Format("{0}, ИНН {1}",
                !string.IsNullOrWhiteSpace(operation.ContactName) ? operation.ContactName : operation.DocumentContactName,
                !string.IsNullOrWhiteSpace(operation.ContactINN) ? operation.ContactINN : operation.DocumentContactINN)));
            add("Назначение платежа:", text(operation.PaymentPurpose));
            add("Дата поступления:", text(operation.PaymentDate.ToString("dd.MM.yyyy")));
            add(string.Empty, radAddOperation);
            add(string.Empty, radIgnoreOperation);
            add("Источник поступления:", cmbCategory);
            add("Примечание:", txtNote);
            add(string.Empty, text(controller.BuildStatusMessage()));
            Controls.Add(table);

            cmbCategory.Items.AddRange(controller.GetIncomeCodes().Cast<object>().ToArray());
            cmbCategory.SelectedItem = cmbCategory.Items.Cast<object>().FirstOrDefault(c => c.ToString() == operation.Category);
            txtNote.Text = operation.Notes;

            // Without a payer in the database (or for a registered duplicate) there is nothing to register.
            radAddOperation.Enabled = operation.Status != JoinIssueKind.IncomeContactNotFound && operation.Status != JoinIssueKind.DuplicateIncome;
            OperationActions action = operation.SelectedAction;
            if (action != OperationActions.AddNewOperation && action != OperationActions.IgnoreOperation)
            {
                action = radAddOperation.Enabled ? OperationActions.AddNewOperation : OperationActions.IgnoreOperation;
            }
            radAddOperation.Checked = action == OperationActions.AddNewOperation && radAddOperation.Enabled;
            radIgnoreOperation.Checked = !radAddOperation.Checked;

            radAddOperation.CheckedChanged += (s, e) => UpdateValidity();
            cmbCategory.SelectedIndexChanged += (s, e) => UpdateValidity();
            UpdateValidity();
        }

        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                _isValid = value;
                ValidationChanged(this, EventArgs.Empty);
            }
        }

        public event EventHandler<EventArgs> ValidationChanged = (sender, e) => { };

        /// <summary>An income is registered with its source; an ignored one needs nothing.</summary>
        private void UpdateValidity()
        {
            cmbCategory.Enabled = radAddOperation.Checked;
            IsValid = !radAddOperation.Checked || !string.IsNullOrEmpty(cmbCategory.Text);
        }

        public void ValidateColumn(BankStatementRow operation)
        {
            operation.SelectedAction = radAddOperation.Checked ? OperationActions.AddNewOperation : OperationActions.IgnoreOperation;
            operation.Category = cmbCategory.Text;
            operation.Notes = txtNote.Text;
        }
    }
}
