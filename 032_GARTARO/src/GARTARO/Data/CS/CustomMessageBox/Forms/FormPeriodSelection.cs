/*
 * Modal dialog for entering a start and end date in two masked boxes and, in some layouts,
 * choosing which creditor details to include. The public constructor takes a FormSettings preset
 * and an optional procedure id. SetStrings then applies the preset and, by matching the window
 * title, hides controls for the mass-repayment and report layouts. Every text change reruns
 * ValidatePeriods, which enables OK only when the validation context reports both dates and their
 * cross-checks as passed. After the dialog closes, callers read the result through
 * GetStartPeriodDate, GetEndPeriodDate, GetCheckBoxStates and FormClosedByUserClosing.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using static OBVEVO.Common.Util;
using OBVEVO.Data;
using GARTARO.Domain;

namespace GARTARO.Data.CS.CustomMessageBox.Forms
{
    public class FormPeriodSelection : Form
    {
        #region Nested types

        /// <summary>
        /// Any property a preset leaves unset keeps the default below. The date defaults are taken
        /// when the settings object is created, not when the form is shown.
        /// </summary>
        public class FormSettings
        {
            private string formTitle = Application.ProductName;
            public string FormTitle
            {
                get => formTitle;
                set => formTitle = value;
            }

            private string periodText = "Выбрать период:";
            public string PeriodText
            {
                get => periodText;
                set => periodText = value;
            }

            private DateTime defaultStartPeriodDate = DateTime.Now.AddDays(-7);
            public DateTime DefaultStartPeriodDate { get => defaultStartPeriodDate; set => defaultStartPeriodDate = value; }

            private DateTime defaultEndPeriodDate = DateTime.Now;
            public DateTime DefaultEndPeriodDate { get => defaultEndPeriodDate; set => defaultEndPeriodDate = value; }

            public CheckBoxStates CheckBoxStates { get => checkBoxStates; set => checkBoxStates = value; }

            private string btnOkText = "ОК";
            public string BtnOkText
            {
                get => btnOkText;
                set => btnOkText = value;
            }

            private string btnCancelText = "Отмена";
            public string BtnCancelText
            {
                get => btnCancelText;
                set => btnCancelText = value;
            }

            /// <summary>
            /// When false, SetStrings clears the form's CancelButton and Modal_KeyUp handles Esc
            /// instead.
            /// </summary>
            private bool escIsBtnCancel = true;
            public bool EscIsBtnCancel 
            { 
                get => escIsBtnCancel;
                set => escIsBtnCancel = value;
            }

            private CheckBoxStates checkBoxStates;
        }
        #endregion

        private FormSettings GetSettings => settings;

        /// <summary>
        /// Set from the close reason on each close, so it reflects only the most recent close.
        /// </summary>
        public bool FormClosedByUserClosing { get; set; } = false;

        /// <summary>
        /// TryParse uses the current culture and leaves DateTime.MinValue on failure, so an empty
        /// or partly typed box reads as MinValue.
        /// </summary>
        public DateTime GetStartPeriodDate
        {
            get
            {
                DateTime.TryParse(mtbStartPeriod.Text, out DateTime dateResult);
                return dateResult;
            }
        }
        public DateTime GetEndPeriodDate 
        {
            get
            {
                DateTime.TryParse(mtbEndPeriod.Text, out DateTime dateResult);
                return dateResult;
            }
        }
        /// <summary>
        /// Builds a fresh snapshot from the three checkboxes on each read; all three start checked
        /// in the designer.
        /// </summary>
        public CheckBoxStates GetCheckBoxStates 
        {
            get
            {
                return new CheckBoxStates()
                {
                    isInnChecked = cbInn.Checked,
                    isOgrnChecked = cbOgrn.Checked,
                    isBankDetailsChecked = cbBankDetails.Checked,
                };
            }
        }

        /// <summary>
        /// Stays null when no procedure id is passed; the implementation-date checkbox then only
        /// disables the start box.
        /// </summary>
        private ManagerProcedureDS.ManagerProcedureRow _row;

        #region Constructor

        private FormSettings settings = new FormSettings();
        private FormPeriodSelection()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The chained private constructor creates the controls first, so SetStrings can set their
        /// text. A Guid.Empty id skips the procedure lookup.
        /// </summary>
        public FormPeriodSelection(Guid manProcId = default, FormSettings settings = default) : this()
        {
            if (settings != null)
            {
                this.settings = settings;
            }
            if (manProcId != default)
            {
                _row = Controller.PeriodSelectionController.GetManagerProcedure(manProcId);
            }
            SetStrings();
        }
        #endregion

        #region Validation

        /// <summary>
        /// Builds a new ValidationContext on each call, bound to the tooltip, so earlier results do
        /// not carry over between edits.
        /// </summary>
        private void ValidatePeriods()
        {
            ValidationContext context = new ValidationContext(this.toolTip);
            context.Initialize();
            context.ValidateDate(mtbStartPeriod, true);
            context.ValidateDate(mtbEndPeriod, true);
            // The cross-checks run only when each date is valid by itself. Parsing uses
            // day.month.year with invariant culture, which matches the dot separator the mask
            // shows.
            if (ValidationContext.DateIsValid(mtbStartPeriod, true) && ValidationContext.DateIsValid(mtbEndPeriod, true))
            {
                DateTime.TryParseExact(mtbStartPeriod.Text, "d.M.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime beginDate);
                DateTime.TryParseExact(mtbEndPeriod.Text, "d.M.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime endDate);

                // The start date is checked against the end date as its upper bound, and the end
                // date against the start date as its lower bound.
                context.ValidateDateMax(mtbStartPeriod, endDate, "");
                context.ValidateDateMin(mtbEndPeriod, beginDate, "");

            }
            btnOk.Enabled = context.Validated;
        }

        #endregion

        #region Methods

        /// <summary>
        /// The layout is chosen by exact title match. A preset with any other title keeps every
        /// control visible, leaves both date boxes empty and keeps the designer label text.
        /// </summary>
        private void SetStrings()
        {
            Text = GetSettings.FormTitle;
            btnOk.Text = GetSettings.BtnOkText;
            btnCancel.Text = GetSettings.BtnCancelText;
            if (Text == "Формирование списка погашений")
            {
                lblPeriod.Text = GetSettings.PeriodText;
                mtbStartPeriod.Text = GetSettings.DefaultStartPeriodDate.ToString("d");
                mtbEndPeriod.Text = GetSettings.DefaultEndPeriodDate.ToString("d");
            }
            else if (Text == "Формирование списка массового погашения")
            {
                // No date text is set in this branch, so TextChanged never fires, validation does
                // not run and OK keeps its designer-enabled state.
                lblPeriod.Visible = false;
                chkImplementationDate.Visible = false;
                lblFrom.Visible = false;
                lblTo.Visible = false;
                dpEndPeriod.Visible = false;
                dpStartPeriod.Visible = false;
                mtbEndPeriod.Visible = false;
                mtbStartPeriod.Visible = false;
            }
            else if (Text == Controller.PeriodSelectionController.FORM_TITLE_FOR_ACCOUNT_TRANSACTION_REPORT_AU)
            {
                lblPeriod.Text = GetSettings.PeriodText;
                // MinValue means the caller gave no start date. The box stays empty, so once the
                // end text is set, validation fails and OK is disabled until the user types a
                // start date.
                if (GetSettings.DefaultStartPeriodDate != DateTime.MinValue)
                {
                    mtbStartPeriod.Text = GetSettings.DefaultStartPeriodDate.ToString("d");
                }
                if (GetSettings.DefaultEndPeriodDate != DateTime.MinValue)
                {
                    mtbEndPeriod.Text = GetSettings.DefaultEndPeriodDate.ToString("d");
                }
                chkImplementationDate.Visible = false;
                lblCreditor.Visible = false;
                cbInn.Visible = false;
                cbOgrn.Visible = false;
                cbBankDetails.Visible = false;
            }
            // Without a CancelButton, Esc no longer closes the dialog automatically; Modal_KeyUp
            // decides what Esc does.
            if (!GetSettings.EscIsBtnCancel)
            {
                CancelButton = null;
            }
        }
        #endregion

        #region Events

        //When the field gets focus, if its value is empty, then the cursor is moved to the first field
        private void mtb_Enter(object sender, EventArgs e)
        {
            if (!(sender is MaskedTextBox))
            {
                return;
            }
            MaskedTextBox currentField = (MaskedTextBox)sender;
            // "  .  ." is the masked box's text with no digits entered. The caret move is queued
            // with BeginInvoke so it runs after the focus change has finished.
            if (currentField.Text == "  .  .")
            {
                this.BeginInvoke((MethodInvoker)delegate
                {
                    currentField.Select(0, 0);
                });
            }
        }

        private void mtb_TextChanged(object sender, EventArgs e)
        {
            ValidatePeriods();
        }

        //Period checkbox
        private void chkAssignmentDate_CheckedChanged(object sender, EventArgs e)
        {
            // Checking locks the start box, and unchecking unlocks it but keeps whatever date was
            // filled in.
            mtbStartPeriod.Enabled = !chkImplementationDate.Checked;
            if (_row != null)
            {
                if (chkImplementationDate.Checked)
                {
                    // Prefers proc_start_resolute when it is set and not MinValue, otherwise
                    // procedure_start.
                    if (!_row.Isproc_start_resoluteNull() && _row.proc_start_resolute != DateTime.MinValue)
                        mtbStartPeriod.Text = _row.proc_start_resolute.ToString();
                    else
                        mtbStartPeriod.Text = _row.procedure_start.ToString();
                    // Called directly because assigning the same text raises no TextChanged, so
                    // validation would not otherwise rerun.
                    ValidatePeriods();
                }
            }
        }

        private void FormPeriodSelection_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.FormClosedByUserClosing = e.CloseReason == CloseReason.UserClosing;
        }

        /// <summary>
        /// Acts only when Esc is not bound to Cancel. Esc in an input control first clears focus; a
        /// second Esc, or Esc on a button, closes the form.
        /// </summary>
        private void Modal_KeyUp(object sender, KeyEventArgs e)
        {
            if (GetSettings.EscIsBtnCancel)
            {
                return;
            }
            if (e.KeyCode != Keys.Escape)
            {
                return;
            }
            if (ActiveControl == null || ActiveControl is Button)
            {
                Close();
            }
            else
            {
                ActiveControl = null;
            }
        }

        #endregion

        #region Designer

        private IContainer components;
        private TableLayoutPanel tlpMain;
        private TableLayoutPanel tlpButtons;
        private TableLayoutPanel tlpPeriod;
        private Button btnCancel;
        private Button btnOk;
        private Label lblPeriod;
        private Label lblFrom;
        private MaskedTextBox mtbStartPeriod;
        private DatePicker dpStartPeriod;
        private Label lblTo;
        private MaskedTextBox mtbEndPeriod;
        private DatePicker dpEndPeriod;
        private ToolTip toolTip;
        private CheckBox chkImplementationDate;
        private Label lblCreditor;
        private CheckBox cbInn;
        private CheckBox cbOgrn;
        private CheckBox cbBankDetails;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Places a seven-column period table above a button row in a single-column main table.
        /// Both date boxes use the 00/00/0000 mask and share the text-change, enter and KeyUp
        /// handlers. The three creditor-detail checkboxes start checked, and OK and Cancel carry
        /// DialogResult values that close the modal dialog.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.tlpMain = new TableLayoutPanel();
            this.tlpPeriod = new TableLayoutPanel();
            this.lblPeriod = new Label();
            this.lblFrom = new Label();
            this.mtbStartPeriod = new MaskedTextBox();
            this.dpStartPeriod = new DatePicker();
            this.lblTo = new Label();
            this.mtbEndPeriod = new MaskedTextBox();
            this.dpEndPeriod = new DatePicker();
            this.chkImplementationDate = new CheckBox();
            this.lblCreditor = new Label();
            this.cbInn = new CheckBox();
            this.cbBankDetails = new CheckBox();
            this.cbOgrn = new CheckBox();
            this.tlpButtons = new TableLayoutPanel();
            this.btnCancel = new Button();
            this.btnOk = new Button();
            this.toolTip = new ToolTip(this.components);
            this.tlpMain.SuspendLayout();
            this.tlpPeriod.SuspendLayout();
            this.tlpButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // tlpMain
            // 
            this.tlpMain.AutoSize = true;
            this.tlpMain.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tlpMain.ColumnCount = 1;
            this.tlpMain.ColumnStyles.Add(new ColumnStyle());
            this.tlpMain.Controls.Add(this.tlpPeriod, 0, 0);
            this.tlpMain.Controls.Add(this.tlpButtons, 0, 1);
            this.tlpMain.Dock = DockStyle.Fill;
            this.tlpMain.Location = new Point(0, 0);
            this.tlpMain.Margin = new Padding(0);
            this.tlpMain.MinimumSize = new Size(320, 0);
            this.tlpMain.Name = "tlpMain";
            this.tlpMain.RowCount = 2;
            this.tlpMain.RowStyles.Add(new RowStyle());
            this.tlpMain.RowStyles.Add(new RowStyle());
            this.tlpMain.Size = new Size(320, 193);
            this.tlpMain.TabIndex = 0;
            // 
            // tlpPeriod
            // 
            this.tlpPeriod.AutoSize = true;
            this.tlpPeriod.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tlpPeriod.ColumnCount = 7;
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle());
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle());
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle());
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle());
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle());
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle());
            this.tlpPeriod.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tlpPeriod.Controls.Add(this.lblPeriod, 0, 0);
            this.tlpPeriod.Controls.Add(this.lblFrom, 0, 1);
            this.tlpPeriod.Controls.Add(this.mtbStartPeriod, 1, 1);
            this.tlpPeriod.Controls.Add(this.dpStartPeriod, 2, 1);
            this.tlpPeriod.Controls.Add(this.lblTo, 3, 1);
            this.tlpPeriod.Controls.Add(this.mtbEndPeriod, 4, 1);
            this.tlpPeriod.Controls.Add(this.dpEndPeriod, 5, 1);
            this.tlpPeriod.Controls.Add(this.chkImplementationDate, 0, 2);
            this.tlpPeriod.Controls.Add(this.lblCreditor, 0, 3);
            this.tlpPeriod.Controls.Add(this.cbInn, 0, 4);
            this.tlpPeriod.Controls.Add(this.cbBankDetails, 0, 6);
            this.tlpPeriod.Controls.Add(this.cbOgrn, 0, 5);
            this.tlpPeriod.Dock = DockStyle.Fill;
            this.tlpPeriod.Location = new Point(3, 3);
            this.tlpPeriod.Name = "tlpPeriod";
            this.tlpPeriod.RowCount = 7;
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.RowStyles.Add(new RowStyle());
            this.tlpPeriod.Size = new Size(314, 151);
            this.tlpPeriod.TabIndex = 2;
            // 
            // lblPeriod
            // 
            this.lblPeriod.AutoSize = true;
            this.tlpPeriod.SetColumnSpan(this.lblPeriod, 7);
            this.lblPeriod.Dock = DockStyle.Fill;
            this.lblPeriod.Location = new Point(3, 3);
            this.lblPeriod.Margin = new Padding(3);
            this.lblPeriod.Name = "lblPeriod";
            this.lblPeriod.Size = new Size(308, 13);
            this.lblPeriod.TabIndex = 0;
            this.lblPeriod.Text = "Выбрать период:";
            this.lblPeriod.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblFrom
            // 
            this.lblFrom.AutoSize = true;
            this.lblFrom.Dock = DockStyle.Fill;
            this.lblFrom.Location = new Point(3, 19);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new Size(12, 27);
            this.lblFrom.TabIndex = 1;
            this.lblFrom.Text = "с";
            this.lblFrom.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // mtbStartPeriod
            // 
            this.mtbStartPeriod.Dock = DockStyle.Fill;
            this.mtbStartPeriod.Location = new Point(21, 22);
            this.mtbStartPeriod.Mask = "00/00/0000";
            this.mtbStartPeriod.Name = "mtbStartPeriod";
            this.mtbStartPeriod.Size = new Size(100, 21);
            this.mtbStartPeriod.TabIndex = 0;
            this.mtbStartPeriod.TextChanged += new EventHandler(this.mtb_TextChanged);
            this.mtbStartPeriod.Enter += new EventHandler(this.mtb_Enter);
            this.mtbStartPeriod.KeyUp += new KeyEventHandler(this.Modal_KeyUp);
            // 
            // dpStartPeriod
            // 
            this.dpStartPeriod.Anchor = AnchorStyles.None;
            this.dpStartPeriod.DateFormat = default(DateFormat);
            this.dpStartPeriod.Location = new Point(127, 24);
            this.dpStartPeriod.Name = "dpStartPeriod";
            this.dpStartPeriod.Size = new Size(16, 16);
            this.dpStartPeriod.TabIndex = 1;
            // 
            // lblTo
            // 
            this.lblTo.AutoSize = true;
            this.lblTo.Dock = DockStyle.Fill;
            this.lblTo.Location = new Point(149, 19);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new Size(19, 27);
            this.lblTo.TabIndex = 4;
            this.lblTo.Text = "по";
            this.lblTo.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // mtbEndPeriod
            // 
            this.mtbEndPeriod.Dock = DockStyle.Fill;
            this.mtbEndPeriod.Location = new Point(174, 22);
            this.mtbEndPeriod.Mask = "00/00/0000";
            this.mtbEndPeriod.Name = "mtbEndPeriod";
            this.mtbEndPeriod.Size = new Size(100, 21);
            this.mtbEndPeriod.TabIndex = 2;
            this.mtbEndPeriod.TextChanged += new EventHandler(this.mtb_TextChanged);
            this.mtbEndPeriod.Enter += new EventHandler(this.mtb_Enter);
            this.mtbEndPeriod.KeyUp += new KeyEventHandler(this.Modal_KeyUp);
            // 
            // dpEndPeriod
            // 
            this.dpEndPeriod.Anchor = AnchorStyles.None;
            this.dpEndPeriod.DateFormat = default(DateFormat);
            this.dpEndPeriod.Location = new Point(280, 24);
            this.dpEndPeriod.Name = "dpEndPeriod";
            this.dpEndPeriod.Size = new Size(16, 16);
            this.dpEndPeriod.TabIndex = 3;
            // 
            // chkImplementationDate
            // 
            this.chkImplementationDate.AutoSize = true;
            this.tlpPeriod.SetColumnSpan(this.chkImplementationDate, 6);
            this.chkImplementationDate.Location = new Point(5, 49);
            this.chkImplementationDate.Margin = new Padding(5, 3, 3, 3);
            this.chkImplementationDate.Name = "chkImplementationDate";
            this.chkImplementationDate.Size = new Size(173, 17);
            this.chkImplementationDate.TabIndex = 5;
            this.chkImplementationDate.Text = "c даты введения процедуры";
            this.chkImplementationDate.TextImageRelation = TextImageRelation.ImageAboveText;
            this.chkImplementationDate.UseVisualStyleBackColor = true;
            this.chkImplementationDate.CheckedChanged += new EventHandler(this.chkAssignmentDate_CheckedChanged);
            // 
            // lblCreditor
            // 
            this.lblCreditor.AutoSize = true;
            this.tlpPeriod.SetColumnSpan(this.lblCreditor, 6);
            this.lblCreditor.Location = new Point(3, 69);
            this.lblCreditor.Name = "lblCreditor";
            this.lblCreditor.Size = new Size(161, 13);
            this.lblCreditor.TabIndex = 6;
            this.lblCreditor.Text = "Добавить данные кредитора:";
            // 
            // cbInn
            // 
            this.cbInn.AutoSize = true;
            this.cbInn.Checked = true;
            this.cbInn.CheckState = CheckState.Checked;
            this.tlpPeriod.SetColumnSpan(this.cbInn, 6);
            this.cbInn.Location = new Point(3, 85);
            this.cbInn.Name = "cbInn";
            this.cbInn.Size = new Size(47, 17);
            this.cbInn.TabIndex = 7;
            this.cbInn.Text = "ИНН";
            this.cbInn.UseVisualStyleBackColor = true;
            // 
            // cbBankDetails
            // 
            this.cbBankDetails.AutoSize = true;
            this.cbBankDetails.Checked = true;
            this.cbBankDetails.CheckState = CheckState.Checked;
            this.tlpPeriod.SetColumnSpan(this.cbBankDetails, 6);
            this.cbBankDetails.Location = new Point(3, 131);
            this.cbBankDetails.Name = "cbBankDetails";
            this.cbBankDetails.Size = new Size(143, 17);
            this.cbBankDetails.TabIndex = 9;
            this.cbBankDetails.Text = "Банковские реквизиты";
            this.cbBankDetails.UseVisualStyleBackColor = true;
            // 
            // cbOgrn
            // 
            this.cbOgrn.AutoSize = true;
            this.cbOgrn.Checked = true;
            this.cbOgrn.CheckState = CheckState.Checked;
            this.tlpPeriod.SetColumnSpan(this.cbOgrn, 6);
            this.cbOgrn.Location = new Point(3, 108);
            this.cbOgrn.Name = "cbOgrn";
            this.cbOgrn.Size = new Size(75, 17);
            this.cbOgrn.TabIndex = 8;
            this.cbOgrn.Text = "ОГРН(ИП)";
            this.cbOgrn.UseVisualStyleBackColor = true;
            // 
            // tlpButtons
            // 
            this.tlpButtons.AutoSize = true;
            this.tlpButtons.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tlpButtons.ColumnCount = 3;
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle());
            this.tlpButtons.ColumnStyles.Add(new ColumnStyle());
            this.tlpButtons.Controls.Add(this.btnCancel, 2, 0);
            this.tlpButtons.Controls.Add(this.btnOk, 1, 0);
            this.tlpButtons.Dock = DockStyle.Fill;
            this.tlpButtons.Location = new Point(3, 160);
            this.tlpButtons.Name = "tlpButtons";
            this.tlpButtons.RowCount = 1;
            this.tlpButtons.RowStyles.Add(new RowStyle());
            this.tlpButtons.Size = new Size(314, 30);
            this.tlpButtons.TabIndex = 1;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.AutoSize = true;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(236, 4);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.KeyUp += new KeyEventHandler(this.Modal_KeyUp);
            // 
            // btnOk
            // 
            this.btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnOk.AutoSize = true;
            this.btnOk.DialogResult = DialogResult.OK;
            this.btnOk.Location = new Point(155, 4);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.KeyUp += new KeyEventHandler(this.Modal_KeyUp);
            // 
            // FormPeriodSelection
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(320, 193);
            this.Controls.Add(this.tlpMain);
            this.Font = new Font("Tahoma", 8.25F);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(330, 39);
            this.Name = "FormPeriodSelection";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.FormClosing += new FormClosingEventHandler(this.FormPeriodSelection_FormClosing);
            this.KeyUp += new KeyEventHandler(this.Modal_KeyUp);
            this.tlpMain.ResumeLayout(false);
            this.tlpMain.PerformLayout();
            this.tlpPeriod.ResumeLayout(false);
            this.tlpPeriod.PerformLayout();
            this.tlpButtons.ResumeLayout(false);
            this.tlpButtons.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
