/*
 * Shows a read-only, numbered grid of the payment rows handed in by the caller, with their total,
 * and asks for a date in a masked text box. The accept button stays disabled until a validator
 * finds the box filled with a valid date. After the form closes with OK, DueDate holds the parsed
 * date. A help link opens an instruction page and falls back to launching iexplore if that fails.
 * Installment is a separate payment record whose properties split its sum into whole and cent
 * parts and derive a closed flag from its status.
 */
using CreditorRegistry;
using App.Data4;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using log4net;
using AmaCore;
using Interop.Instruction;
using App.Resources;

namespace App.Data5
{
    /// <summary>
    /// Диалог со списком платежей и вводом даты
    /// </summary>
    public class PaymentListDialog : Form
    {
        /// <summary>
        /// Used only to log a failure to open the help page before the fallback launch.
        /// </summary>
        private static ILog logger = LogManager.GetLogger(typeof(PaymentListDialog));

        private IContainer components;
        private TableLayoutPanel mainLayoutPanel;
        private Panel buttonsPanel;
        private Button acceptButton;
        private Button cancelButton;
        private Panel contentPanel;
        private Label dateLabel;
        private Label infoLabel;
        /// <summary>
        /// The sole input source for DueDate; its mask comes from the string table and its text
        /// drives both validation and parsing.
        /// </summary>
        private MaskedTextBox paymentDateMaskedTextBox;
        private ToolTip toolTip;
        private PictureBox iconPictureBox;
        private Panel headerPanel;
        private TableLayoutPanel headerLayoutPanel;
        private TableLayoutPanel gridLayoutPanel;
        private Label summaryLabel;
        private Label gridTitleLabel;
        private DataGridView paymentsView;
        private TableLayoutPanel dateLayoutPanel;
        private DatePickerControl datePicker;
        private LinkLabel financeHelpLinkLabel;
        private DataGridViewTextBoxColumn numberColumn;
        private DataGridViewTextBoxColumn dateColumn;
        private DataGridViewTextBoxColumn sumColumn;
        private DataGridViewTextBoxColumn descriptionColumn;

        public PaymentListDialog()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Payments must be non-null before the form loads, because the Load handler iterates it
        /// and sums Price. An empty list gives no rows and a total of zero.
        /// </summary>
        public PaymentListDialog(List<InternalDataSet.RecordRow> payments)
            : this()
        {
            // Assigned after this() has run InitializeComponent, so the grid already exists but
            // nothing reads the list until Load.
            Payments = payments;
        }

        /// <summary>
        /// Платежи
        /// </summary>
        public List<InternalDataSet.RecordRow> Payments;

        /// <summary>
        /// Введённая дата
        /// </summary>
        public DateTime DueDate;

        /// <summary>
        /// Заполнение таблицы платежей
        /// </summary>
        private void PaymentListDialog_Load(object sender, EventArgs e)
        {
            //Заполняем строки таблицы
            for (int i = 0; i < Payments.Count; i++)
            {
                // Numbering starts at 1, so the third payment is shown as 3. FillRow's value order
                // must match the four grid columns.
                paymentsView.Rows.Add(FillRow(i + 1, Payments[i]));
            }
            //Форматируем сумму
            summaryLabel.Text = String.Format(StringTable.Czu(), Payments.Sum(x => x.Price));
            //Блокируем кнопку подтверждения, если дата некорректна
            acceptButton.Enabled = IsValidForm();
        }

        /// <summary>
        /// Проверка формы на корректность
        /// </summary>
        private bool IsValidForm()
        {
            //Создаём валидатор
            FormValidation.ControlValidator validator = new FormValidation.ControlValidator(toolTip);
            //Проверяем заполнение поля даты
            validator.ValidateMaskedRequired(paymentDateMaskedTextBox);
            //Проверяем корректность даты
            validator.ValidateMaskedDate(paymentDateMaskedTextBox, false);
            //Возвращаем признак отсутствия ошибок
            return validator.IsEmpty();
        }

        /// <summary>
        /// Заполнение строки в таблице платежей
        /// </summary>
        /// <param name="i">Порядковый номер платежа</param>
        /// <param name="item">Выбранный платеж</param>
        private object[] FillRow(int i, InternalDataSet.RecordRow item)
        {
            // Column order here must match the grid columns: number, date, sum, description. A
            // null Category shows an empty description, otherwise Category is shown.
            return new object[] {
                i,
                item.ExpiryDate.ToShortDateString(),
                item.Price,
                item.IsCategoryNull() ? String.Empty : item.Category
            };
        }

        /// <summary>
        /// Сохранение указанной пользователем даты
        /// </summary>
        private void acceptButton_Click(object sender, EventArgs e)
        {
            // This parses with the current culture. Clicks reach this handler only while the
            // button is enabled, and TextChanged keeps that tied to IsValidForm. The button's
            // DialogResult of OK then closes the dialog, so callers read DueDate afterwards.
            DueDate = DateTime.Parse(paymentDateMaskedTextBox.Text);
        }

        /// <summary>
        /// Открытие страницы справки
        /// </summary>
        private void FinanceHelp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The URL comes from the instruction URL helper for a fixed id and is used by both
            // launch attempts.
            String link = InstructionUrlHelper.GetUrl(InstructionUrlIds.FraudFinanceNsv);
            try
            {
                // Starting a URL string hands it to the shell's default handler.
                Process.Start(link);
            }
            catch (Exception exc)
            {
                logger.ErrorFormat("Ошибка открытия страницы \"{0}\": {1}", link, exc.Message);
                // The exception message is logged first, and then the same link is passed
                // explicitly to iexplore.
                Process.Start("iexplore", link);
            }
            
        }

        #region Events

        /// <summary>
        /// Снятие выделения строки таблицы платежей
        /// </summary>
        private void paymentsView_SelectionChanged(object sender, EventArgs e)
        {
            // Clearing on every change keeps the grid free of highlighted rows. Together with
            // ReadOnly, MultiSelect off and TabStop off, this makes the grid display-only.
            paymentsView.ClearSelection();
        }

        /// <summary>
        /// Проверка введённой даты
        /// </summary>
        private void paymentDateMaskedTextBox_TextChanged(object sender, EventArgs e)
        {
            // Re-validating on every edit keeps the accept button in step with the current text,
            // including when a date is erased.
            acceptButton.Enabled = IsValidForm();
        }

        /// <summary>
        /// Установка курсора в начало пустого поля
        /// </summary>
        private void paymentDateMaskedTextBox_Enter(object sender, EventArgs e)
        {
            // The caret reset is queued only when the text equals the string-table value; any
            // other text keeps the selection the control set.
            if (paymentDateMaskedTextBox.Text == StringTable.CachedString997())
            {
                // BeginInvoke posts HightlightText to run after focus handling finishes, so the
                // selection the control sets while gaining focus does not replace the caret placed
                // here.
                BeginInvoke(new MethodInvoker(HightlightText));
            }
        }

        /// <summary>
        /// Метод для снятия выделения с введённого текста
        /// </summary>
        private void HightlightText()
        {
            // A zero-length selection at index 0 puts the caret at the start and removes any
            // highlighted text.
            paymentDateMaskedTextBox.Select(0, 0);
        }
        #endregion

        /// <summary>
        /// The components container owns the tool tip, which was created with it, so disposing the
        /// container releases it before the base form cleans up the controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The main table has a filling content row and a fixed 40-pixel button row. Inside the
        /// content area, the header is docked to the top, the date row to the bottom, and the grid
        /// fills the rest. Accept and Cancel double as the form's AcceptButton and CancelButton
        /// with OK and Cancel results, so Enter and Esc close the dialog.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle5 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle6 = new DataGridViewCellStyle();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(PaymentListDialog));
            this.mainLayoutPanel = new TableLayoutPanel();
            this.buttonsPanel = new Panel();
            this.acceptButton = new Button();
            this.cancelButton = new Button();
            this.contentPanel = new Panel();
            this.gridLayoutPanel = new TableLayoutPanel();
            this.summaryLabel = new Label();
            this.gridTitleLabel = new Label();
            this.paymentsView = new DataGridView();
            this.numberColumn = new DataGridViewTextBoxColumn();
            this.dateColumn = new DataGridViewTextBoxColumn();
            this.sumColumn = new DataGridViewTextBoxColumn();
            this.descriptionColumn = new DataGridViewTextBoxColumn();
            this.headerPanel = new Panel();
            this.headerLayoutPanel = new TableLayoutPanel();
            this.financeHelpLinkLabel = new LinkLabel();
            this.infoLabel = new Label();
            this.iconPictureBox = new PictureBox();
            this.dateLayoutPanel = new TableLayoutPanel();
            this.dateLabel = new Label();
            this.paymentDateMaskedTextBox = new MaskedTextBox();
            this.datePicker = new DatePickerControl();
            this.toolTip = new ToolTip(this.components);
            this.mainLayoutPanel.SuspendLayout();
            this.buttonsPanel.SuspendLayout();
            this.contentPanel.SuspendLayout();
            this.gridLayoutPanel.SuspendLayout();
            ((ISupportInitialize)this.paymentsView).BeginInit();
            this.headerPanel.SuspendLayout();
            this.headerLayoutPanel.SuspendLayout();
            ((ISupportInitialize)this.iconPictureBox).BeginInit();
            this.dateLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainLayoutPanel
            // 
            this.mainLayoutPanel.ColumnCount = 1;
            this.mainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mainLayoutPanel.Controls.Add(this.buttonsPanel, 0, 1);
            this.mainLayoutPanel.Controls.Add(this.contentPanel, 0, 0);
            this.mainLayoutPanel.Dock = DockStyle.Fill;
            this.mainLayoutPanel.Location = new Point(0, 0);
            this.mainLayoutPanel.Margin = new Padding(0);
            this.mainLayoutPanel.Name = "mainLayoutPanel";
            this.mainLayoutPanel.RowCount = 2;
            this.mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 40F));
            this.mainLayoutPanel.Size = new Size(524, 333);
            this.mainLayoutPanel.TabIndex = 0;
            // 
            // buttonsPanel
            // 
            this.buttonsPanel.BackColor = SystemColors.Control;
            this.buttonsPanel.Controls.Add(this.acceptButton);
            this.buttonsPanel.Controls.Add(this.cancelButton);
            this.buttonsPanel.Dock = DockStyle.Fill;
            this.buttonsPanel.Location = new Point(0, 293);
            this.buttonsPanel.Margin = new Padding(0);
            this.buttonsPanel.Name = "buttonsPanel";
            this.buttonsPanel.Size = new Size(524, 40);
            this.buttonsPanel.TabIndex = 0;
            // 
            // acceptButton
            // 
            this.acceptButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.acceptButton.DialogResult = DialogResult.OK;
            this.acceptButton.FlatStyle = FlatStyle.System;
            this.acceptButton.Font = new Font(StringTable.bs(), 8.25F);
            this.acceptButton.Location = new Point(221, 9);
            this.acceptButton.Name = "acceptButton";
            this.acceptButton.Size = new Size(209, 23);
            this.acceptButton.TabIndex = 2;
            this.acceptButton.Text = StringTable.CzW();
            this.acceptButton.UseVisualStyleBackColor = true;
            this.acceptButton.Click += new EventHandler(this.acceptButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cancelButton.DialogResult = DialogResult.Cancel;
            this.cancelButton.FlatStyle = FlatStyle.System;
            this.cancelButton.Font = new Font(StringTable.bs(), 8.25F);
            this.cancelButton.Location = new Point(436, 9);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new Size(77, 23);
            this.cancelButton.TabIndex = 3;
            this.cancelButton.Text = StringTable.CachedString792();
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // contentPanel
            // 
            this.contentPanel.BackColor = Color.White;
            this.contentPanel.Controls.Add(this.gridLayoutPanel);
            this.contentPanel.Controls.Add(this.headerPanel);
            this.contentPanel.Controls.Add(this.dateLayoutPanel);
            this.contentPanel.Dock = DockStyle.Fill;
            this.contentPanel.Location = new Point(0, 0);
            this.contentPanel.Margin = new Padding(0);
            this.contentPanel.Name = "contentPanel";
            this.contentPanel.Size = new Size(524, 293);
            this.contentPanel.TabIndex = 0;
            // 
            // gridLayoutPanel
            // 
            this.gridLayoutPanel.ColumnCount = 1;
            this.gridLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.gridLayoutPanel.Controls.Add(this.summaryLabel, 0, 2);
            this.gridLayoutPanel.Controls.Add(this.gridTitleLabel, 0, 0);
            this.gridLayoutPanel.Controls.Add(this.paymentsView, 0, 1);
            this.gridLayoutPanel.Dock = DockStyle.Fill;
            this.gridLayoutPanel.Location = new Point(0, 81);
            this.gridLayoutPanel.Margin = new Padding(0);
            this.gridLayoutPanel.Name = "gridLayoutPanel";
            this.gridLayoutPanel.Padding = new Padding(10, 0, 10, 0);
            this.gridLayoutPanel.RowCount = 3;
            this.gridLayoutPanel.RowStyles.Add(new RowStyle());
            this.gridLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.gridLayoutPanel.RowStyles.Add(new RowStyle());
            this.gridLayoutPanel.Size = new Size(524, 179);
            this.gridLayoutPanel.TabIndex = 0;
            // 
            // summaryLabel
            // 
            this.summaryLabel.AutoSize = true;
            this.summaryLabel.BackColor = SystemColors.Control;
            this.summaryLabel.BorderStyle = BorderStyle.FixedSingle;
            this.summaryLabel.Dock = DockStyle.Fill;
            this.summaryLabel.Font = new Font(StringTable.bs(), 8.25F);
            this.summaryLabel.Location = new Point(10, 160);
            this.summaryLabel.Margin = new Padding(0);
            this.summaryLabel.Name = "summaryLabel";
            this.summaryLabel.Padding = new Padding(2);
            this.summaryLabel.Size = new Size(504, 19);
            this.summaryLabel.TabIndex = 3;
            this.summaryLabel.Text = StringTable.Cew();
            this.summaryLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // gridTitleLabel
            // 
            this.gridTitleLabel.AutoSize = true;
            this.gridTitleLabel.Dock = DockStyle.Fill;
            this.gridTitleLabel.Font = new Font(StringTable.bs(), 8.25F);
            this.gridTitleLabel.Location = new Point(12, 2);
            this.gridTitleLabel.Margin = new Padding(2);
            this.gridTitleLabel.Name = "gridTitleLabel";
            this.gridTitleLabel.Size = new Size(500, 13);
            this.gridTitleLabel.TabIndex = 0;
            this.gridTitleLabel.Text = StringTable.CzY();
            this.gridTitleLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // paymentsView
            // 
            this.paymentsView.AllowUserToAddRows = false;
            this.paymentsView.AllowUserToDeleteRows = false;
            this.paymentsView.AllowUserToResizeRows = false;
            this.paymentsView.BackgroundColor = SystemColors.Control;
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = SystemColors.Control;
            dataGridViewCellStyle1.Font = new Font(StringTable.bs(), 8.25F);
            dataGridViewCellStyle1.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.True;
            this.paymentsView.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.paymentsView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.paymentsView.Columns.AddRange(new DataGridViewColumn[] {
                this.numberColumn,
                this.dateColumn,
                this.sumColumn,
                this.descriptionColumn});
            this.paymentsView.Dock = DockStyle.Fill;
            this.paymentsView.GridColor = SystemColors.Control;
            this.paymentsView.Location = new Point(10, 17);
            this.paymentsView.Margin = new Padding(0);
            this.paymentsView.MultiSelect = false;
            this.paymentsView.Name = "paymentsView";
            this.paymentsView.ReadOnly = true;
            this.paymentsView.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle2.BackColor = SystemColors.Control;
            dataGridViewCellStyle2.Font = new Font(StringTable.bs(), 8.25F);
            dataGridViewCellStyle2.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
            this.paymentsView.RowHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.paymentsView.RowHeadersVisible = false;
            this.paymentsView.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            this.paymentsView.ScrollBars = ScrollBars.Vertical;
            this.paymentsView.ShowCellErrors = false;
            this.paymentsView.ShowEditingIcon = false;
            this.paymentsView.ShowRowErrors = false;
            this.paymentsView.Size = new Size(504, 143);
            this.paymentsView.TabIndex = 0;
            this.paymentsView.TabStop = false;
            this.paymentsView.SelectionChanged += new EventHandler(this.paymentsView_SelectionChanged);
            // 
            // numberColumn
            // 
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle3.Format = StringTable.CzZ();
            dataGridViewCellStyle3.NullValue = null;
            this.numberColumn.DefaultCellStyle = dataGridViewCellStyle3;
            this.numberColumn.HeaderText = StringTable.and();
            this.numberColumn.MinimumWidth = 6;
            this.numberColumn.Name = "numberColumn";
            this.numberColumn.ReadOnly = true;
            this.numberColumn.Width = 40;
            // 
            // dateColumn
            // 
            dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle4.Format = StringTable.LQ();
            dataGridViewCellStyle4.NullValue = null;
            this.dateColumn.DefaultCellStyle = dataGridViewCellStyle4;
            this.dateColumn.HeaderText = StringTable.Czz();
            this.dateColumn.MinimumWidth = 6;
            this.dateColumn.Name = "dateColumn";
            this.dateColumn.ReadOnly = true;
            this.dateColumn.Width = 105;
            // 
            // sumColumn
            // 
            this.sumColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
            dataGridViewCellStyle5.Alignment = DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle5.Format = StringTable.sq();
            dataGridViewCellStyle5.NullValue = null;
            this.sumColumn.DefaultCellStyle = dataGridViewCellStyle5;
            this.sumColumn.HeaderText = StringTable.cAa();
            this.sumColumn.MinimumWidth = 6;
            this.sumColumn.Name = "sumColumn";
            this.sumColumn.ReadOnly = true;
            // 
            // descriptionColumn
            // 
            this.descriptionColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewCellStyle6.NullValue = null;
            dataGridViewCellStyle6.WrapMode = DataGridViewTriState.True;
            this.descriptionColumn.DefaultCellStyle = dataGridViewCellStyle6;
            this.descriptionColumn.HeaderText = StringTable.CWi();
            this.descriptionColumn.MinimumWidth = 6;
            this.descriptionColumn.Name = "descriptionColumn";
            this.descriptionColumn.ReadOnly = true;
            // 
            // headerPanel
            // 
            this.headerPanel.Controls.Add(this.headerLayoutPanel);
            this.headerPanel.Controls.Add(this.iconPictureBox);
            this.headerPanel.Dock = DockStyle.Top;
            this.headerPanel.Location = new Point(0, 0);
            this.headerPanel.Margin = new Padding(18, 16, 18, 16);
            this.headerPanel.Name = "headerPanel";
            this.headerPanel.Padding = new Padding(10, 0, 10, 0);
            this.headerPanel.Size = new Size(524, 81);
            this.headerPanel.TabIndex = 0;
            // 
            // headerLayoutPanel
            // 
            this.headerLayoutPanel.ColumnCount = 1;
            this.headerLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.headerLayoutPanel.Controls.Add(this.financeHelpLinkLabel, 0, 1);
            this.headerLayoutPanel.Controls.Add(this.infoLabel, 0, 0);
            this.headerLayoutPanel.Dock = DockStyle.Fill;
            this.headerLayoutPanel.Location = new Point(67, 0);
            this.headerLayoutPanel.Margin = new Padding(3, 2, 3, 2);
            this.headerLayoutPanel.Name = "headerLayoutPanel";
            this.headerLayoutPanel.RowCount = 2;
            this.headerLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.headerLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.headerLayoutPanel.Size = new Size(447, 81);
            this.headerLayoutPanel.TabIndex = 0;
            // 
            // financeHelpLinkLabel
            // 
            this.financeHelpLinkLabel.AutoSize = true;
            this.financeHelpLinkLabel.Dock = DockStyle.Fill;
            this.financeHelpLinkLabel.LinkArea = new LinkArea(103, 113);
            this.financeHelpLinkLabel.Location = new Point(0, 40);
            this.financeHelpLinkLabel.Margin = new Padding(0);
            this.financeHelpLinkLabel.Name = "financeHelpLinkLabel";
            this.financeHelpLinkLabel.Size = new Size(447, 41);
            this.financeHelpLinkLabel.TabIndex = 0;
            this.financeHelpLinkLabel.TabStop = true;
            this.financeHelpLinkLabel.Text = StringTable.cAd();
            this.financeHelpLinkLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.financeHelpLinkLabel.UseCompatibleTextRendering = true;
            this.financeHelpLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(this.FinanceHelp_LinkClicked);
            // 
            // infoLabel
            // 
            this.infoLabel.AutoSize = true;
            this.infoLabel.Dock = DockStyle.Fill;
            this.infoLabel.Font = new Font(StringTable.bs(), 8.25F);
            this.infoLabel.Location = new Point(0, 0);
            this.infoLabel.Margin = new Padding(0);
            this.infoLabel.Name = "infoLabel";
            this.infoLabel.Size = new Size(447, 40);
            this.infoLabel.TabIndex = 0;
            this.infoLabel.Text = StringTable.cAE();
            this.infoLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.infoLabel.UseCompatibleTextRendering = true;
            // 
            // iconPictureBox
            // 
            this.iconPictureBox.Dock = DockStyle.Left;
            this.iconPictureBox.Image = (Image)resources.GetObject(StringTable.cAe());
            this.iconPictureBox.Location = new Point(10, 0);
            this.iconPictureBox.Margin = new Padding(0);
            this.iconPictureBox.Name = "iconPictureBox";
            this.iconPictureBox.Size = new Size(57, 81);
            this.iconPictureBox.SizeMode = PictureBoxSizeMode.CenterImage;
            this.iconPictureBox.TabIndex = 2;
            this.iconPictureBox.TabStop = false;
            // 
            // dateLayoutPanel
            // 
            this.dateLayoutPanel.ColumnCount = 3;
            this.dateLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.dateLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.dateLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.dateLayoutPanel.Controls.Add(this.dateLabel, 0, 0);
            this.dateLayoutPanel.Controls.Add(this.paymentDateMaskedTextBox, 1, 0);
            this.dateLayoutPanel.Controls.Add(this.datePicker, 2, 0);
            this.dateLayoutPanel.Dock = DockStyle.Bottom;
            this.dateLayoutPanel.Location = new Point(0, 260);
            this.dateLayoutPanel.Margin = new Padding(0);
            this.dateLayoutPanel.Name = "dateLayoutPanel";
            this.dateLayoutPanel.Padding = new Padding(10, 3, 10, 0);
            this.dateLayoutPanel.RowCount = 1;
            this.dateLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.dateLayoutPanel.Size = new Size(524, 33);
            this.dateLayoutPanel.TabIndex = 0;
            // 
            // dateLabel
            // 
            this.dateLabel.AutoSize = true;
            this.dateLabel.Dock = DockStyle.Fill;
            this.dateLabel.Font = new Font(StringTable.bs(), 8.25F);
            this.dateLabel.Location = new Point(10, 5);
            this.dateLabel.Margin = new Padding(0, 2, 0, 0);
            this.dateLabel.Name = "dateLabel";
            this.dateLabel.Size = new Size(137, 28);
            this.dateLabel.TabIndex = 0;
            this.dateLabel.Text = StringTable.cAG();
            this.dateLabel.TextAlign = ContentAlignment.TopCenter;
            // 
            // paymentDateMaskedTextBox
            // 
            this.paymentDateMaskedTextBox.Dock = DockStyle.Fill;
            this.paymentDateMaskedTextBox.Font = new Font(StringTable.bs(), 8.25F);
            this.paymentDateMaskedTextBox.Location = new Point(147, 3);
            this.paymentDateMaskedTextBox.Margin = new Padding(0);
            this.paymentDateMaskedTextBox.Mask = StringTable.Mh();
            this.paymentDateMaskedTextBox.Name = "paymentDateMaskedTextBox";
            this.paymentDateMaskedTextBox.Size = new Size(71, 21);
            this.paymentDateMaskedTextBox.TabIndex = 1;
            this.paymentDateMaskedTextBox.TextAlign = HorizontalAlignment.Center;
            this.paymentDateMaskedTextBox.TextChanged += new EventHandler(this.paymentDateMaskedTextBox_TextChanged);
            this.paymentDateMaskedTextBox.Enter += new EventHandler(this.paymentDateMaskedTextBox_Enter);
            // 
            // datePicker
            // 
            this.datePicker.DateFormat = CommonHelpers.DateMode.Short;
            this.datePicker.Location = new Point(221, 5);
            this.datePicker.Margin = new Padding(3, 2, 3, 2);
            this.datePicker.Name = "datePicker";
            this.datePicker.Size = new Size(16, 16);
            this.datePicker.TabIndex = 2;
            // 
            // PaymentListDialog
            // 
            this.AcceptButton = this.acceptButton;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.White;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new Size(524, 333);
            this.Controls.Add(this.mainLayoutPanel);
            this.Font = new Font(StringTable.bs(), 8.25F);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PaymentListDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.cAI();
            this.Load += new EventHandler(this.PaymentListDialog_Load);
            this.mainLayoutPanel.ResumeLayout(false);
            this.buttonsPanel.ResumeLayout(false);
            this.contentPanel.ResumeLayout(false);
            this.gridLayoutPanel.ResumeLayout(false);
            this.gridLayoutPanel.PerformLayout();
            ((ISupportInitialize)this.paymentsView).EndInit();
            this.headerPanel.ResumeLayout(false);
            this.headerLayoutPanel.ResumeLayout(false);
            this.headerLayoutPanel.PerformLayout();
            ((ISupportInitialize)this.iconPictureBox).EndInit();
            this.dateLayoutPanel.ResumeLayout(false);
            this.dateLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }
    }

    /// <summary>
    /// Платёж
    /// </summary>
    public class Installment
    {
        #region Поля
        /// <summary>
        /// Ссылка
        /// </summary>
        public String Reference;
        /// <summary>
        /// Описание назначения платежа
        /// </summary>
        public String Description;
        /// <summary>
        /// Дата платежа
        /// </summary>
        public DateTime PayDate;
        /// <summary>
        /// Сумма платежа
        /// </summary>
        public Decimal Summ;
        /// <summary>
        /// Примечание
        /// </summary>
        public string Note;
        /// <summary>
        /// Статус
        /// </summary>
        public RecordHelper.OwnershipType2 Status;
        #endregion

        #region Методы
        /// <summary>
        /// Целая часть суммы
        /// </summary>
        public Decimal WholeAmount
        {
            get
            {
                // Truncation goes toward zero, so 123.456 gives 123 and -5.7 gives -5.
                return Math.Truncate(Summ);
            }
        }

        /// <summary>
        /// Дробная часть суммы
        /// </summary>
        public Decimal CentAmount
        {
            get
            {
                // Extra digits are dropped, not rounded. For 123.456, (123.456 - 123) * 100 =
                // 45.6, which gives 45. A negative sum gives a negative result, so -5.75 gives
                // -75.
                return Math.Truncate((Summ - WholeAmount) * 100);
            }
        }

        /// <summary>
        /// Признак, определяемый статусом
        /// </summary>
        public Boolean IsClosed
        {
            get
            {
                // Only FIRM and FIZ count as closed; any other OwnershipType2 value gives false.
                return (Status == RecordHelper.OwnershipType2.FIRM || Status == RecordHelper.OwnershipType2.FIZ);
            }
        }
        #endregion

    }
}
