/*
 * Shows one record and its list of payment rows in a fixed-size dialog that the user cannot edit.
 * The constructor copies values from the O object into text boxes. It sums the payment amounts to
 * get the paid and remaining figures. It then builds a DataTable from the same list and binds it
 * to the grid, whose columns find their data by column name. Enter or Escape with no modifier keys
 * closes the dialog, and so does the close button, which is also the form's CancelButton.
 * Transaction3 holds the date, amount and total shown in each grid row.
 */
namespace Accounting
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    using App.Resources;

    internal class TransactionForm : Form
    {
        private IContainer components;
        internal TabControl mainTabs;
        internal TabPage DetailsPage;
        internal Label TotalsLabel;
        internal TextBox ReferenceBox;
        internal MaskedTextBox DateBox;
        internal TextBox NotesBox;
        internal Panel SummaryPanel;
        private TableLayoutPanel layoutTable;
        private TextBox nameBox;
        private TextBox descriptionBox;
        private TableLayoutPanel amountLayout;
        private TextBox amountBox;
        private Label currencyLabel;
        private Label dateCaption;
        private DataGridView paymentsGrid;
        private Label descriptionCaption;
        private Label nameCaption;
        private Label referenceCaption;
        private Label amountCaption;
        private Label notesCaption;
        private Label remainderValue;
        private Label paidValue;
        private Label remainderCaption;
        private Label paidCaption;
        private Label totalValue;
        private Label totalCaption;
        private DataGridViewTextBoxColumn dateColumn;
        private DataGridViewTextBoxColumn amountColumn;
        private DataGridViewTextBoxColumn totalColumn;
        private Button closeButton;

        /// <summary>
        /// InitializeComponent must run first, because every control used below is created there.
        /// Each number is formatted with the same StringTable format, so the summary labels and the
        /// grid show values in one style.
        /// </summary>
        public TransactionForm(O info)
        {
            this.InitializeComponent();

            this.nameBox.Text = info.A();
            this.ReferenceBox.Text = info.a().ToString();
            this.DateBox.Text = info.B().ToString(StringTable.ci());
            this.amountBox.Text = info.b().ToString(StringTable.sq());
            this.descriptionBox.Text = info.C();
            this.NotesBox.Text = info.c();
            // The total label reuses the already formatted amount text instead of formatting
            // info.b() a second time.
            this.totalValue.Text = this.amountBox.Text;

            // A null list and an empty list both take the else branch, so neither case calls Sum.
            if (info.D() != null && info.D().Any())
            {
                Decimal paid = info.D().Sum(item => item.GetAmount());

                this.paidValue.Text = paid.ToString(StringTable.sq());
                // Example: an amount of 100 with payments of 30 and 45 gives paid 75 and remainder
                // 25. Payments above the amount give a negative remainder, shown as it is.
                this.remainderValue.Text = (info.b() - paid).ToString(StringTable.sq());
            }
            else
            {
                this.paidValue.Text = 0.ToString(StringTable.sq());
                // With no payments, nothing has been paid, so the remainder equals the full amount
                // text.
                this.remainderValue.Text = this.amountBox.Text;
            }

            // BuildTable is also given a null list here; it handles that by returning a table with
            // no rows.
            var table = this.BuildTable(info.D());

            this.paymentsGrid.DataSource = table;
        }

        /// <summary>
        /// Returns a table with three string columns, one row per item, in list order.
        /// </summary>
        private DataTable BuildTable(IList<Transaction3> items)
        {
            DataTable table = new DataTable();

            // These column names must match the DataPropertyName values set on the three grid
            // columns in InitializeComponent, or the bound grid will not show the values.
            table.Columns.Add(StringTable.CTF());
            table.Columns.Add(StringTable.CTf());
            table.Columns.Add(StringTable.CTG());

            if (items != null)
            {
                foreach (var item in items)
                {
                    var row = table.NewRow();

                    row[StringTable.CTF()] = item.GetDate().ToString(StringTable.ci());
                    row[StringTable.CTf()] = item.GetAmount().ToString(StringTable.sq());
                    row[StringTable.CTG()] = item.GetTotal().ToString(StringTable.sq());

                    table.Rows.Add(row);
                }
            }

            // Marks the added rows as Unchanged, so the table starts with no pending edits.
            table.AcceptChanges();

            return table;
        }

        protected override Boolean ProcessDialogKey(Keys keyData)
        {
            // ModifierKeys reads the current keyboard state. A key pressed together with Ctrl, Alt
            // or Shift skips this branch and goes to the base handling.
            if (!ModifierKeys.HasFlag(Keys.Control) && !ModifierKeys.HasFlag(Keys.Alt) && !ModifierKeys.HasFlag(Keys.Shift))

            {
                if (keyData == Keys.Return || keyData == Keys.Escape)
                {
                    this.Close();

                    // Returning true marks the key as handled, so it is not processed any further.
                    return true;
                }
            }

            return base.ProcessDialogKey(keyData);
        }

        protected override void Dispose(Boolean disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            var headerStyle = new DataGridViewCellStyle();
            var cellStyle = new DataGridViewCellStyle();
            var dateColumnStyle = new DataGridViewCellStyle();
            var amountColumnStyle = new DataGridViewCellStyle();
            var totalColumnStyle = new DataGridViewCellStyle();

            this.mainTabs = new TabControl();
            this.DetailsPage = new TabPage();
            this.layoutTable = new TableLayoutPanel();
            this.nameCaption = new Label();
            this.referenceCaption = new Label();
            this.paymentsGrid = new DataGridView();
            this.dateColumn = new DataGridViewTextBoxColumn();
            this.amountColumn = new DataGridViewTextBoxColumn();
            this.totalColumn = new DataGridViewTextBoxColumn();
            this.NotesBox = new TextBox();
            this.SummaryPanel = new Panel();
            this.remainderValue = new Label();
            this.paidValue = new Label();
            this.remainderCaption = new Label();
            this.paidCaption = new Label();
            this.totalValue = new Label();
            this.totalCaption = new Label();
            this.dateCaption = new Label();
            this.amountCaption = new Label();
            this.DateBox = new MaskedTextBox();
            this.nameBox = new TextBox();
            this.ReferenceBox = new TextBox();
            this.descriptionCaption = new Label();
            this.TotalsLabel = new Label();
            this.notesCaption = new Label();
            this.descriptionBox = new TextBox();
            this.amountLayout = new TableLayoutPanel();
            this.amountBox = new TextBox();
            this.currencyLabel = new Label();
            this.closeButton = new Button();
            this.mainTabs.SuspendLayout();
            this.DetailsPage.SuspendLayout();
            this.layoutTable.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.paymentsGrid)).BeginInit();
            this.SummaryPanel.SuspendLayout();
            this.amountLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainTabs
            // 
            this.mainTabs.Controls.Add(this.DetailsPage);
            this.mainTabs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainTabs.ItemSize = new System.Drawing.Size(52, 20);
            this.mainTabs.Location = new System.Drawing.Point(0, 0);
            this.mainTabs.Name = StringTable.CTg();
            this.mainTabs.SelectedIndex = 0;
            this.mainTabs.ShowToolTips = true;
            this.mainTabs.Size = new System.Drawing.Size(629, 375);
            this.mainTabs.TabIndex = 1;
            // 
            // DetailsPage
            // 
            this.DetailsPage.Controls.Add(this.layoutTable);
            this.DetailsPage.Location = new System.Drawing.Point(4, 24);
            this.DetailsPage.Name = StringTable.CTH();
            this.DetailsPage.Size = new System.Drawing.Size(621, 347);
            this.DetailsPage.TabIndex = 0;
            this.DetailsPage.Text = StringTable.CTh();
            // 
            // layoutTable
            // 
            this.layoutTable.ColumnCount = 2;
            this.layoutTable.ColumnStyles.Add(new ColumnStyle());
            this.layoutTable.ColumnStyles.Add(new ColumnStyle());
            this.layoutTable.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.layoutTable.Controls.Add(this.nameCaption, 0, 0);
            this.layoutTable.Controls.Add(this.referenceCaption, 0, 1);
            this.layoutTable.Controls.Add(this.paymentsGrid, 0, 7);
            this.layoutTable.Controls.Add(this.NotesBox, 1, 5);
            this.layoutTable.Controls.Add(this.SummaryPanel, 0, 8);
            this.layoutTable.Controls.Add(this.dateCaption, 0, 2);
            this.layoutTable.Controls.Add(this.amountCaption, 0, 3);
            this.layoutTable.Controls.Add(this.DateBox, 1, 2);
            this.layoutTable.Controls.Add(this.nameBox, 1, 0);
            this.layoutTable.Controls.Add(this.ReferenceBox, 1, 1);
            this.layoutTable.Controls.Add(this.descriptionCaption, 0, 4);
            this.layoutTable.Controls.Add(this.TotalsLabel, 0, 6);
            this.layoutTable.Controls.Add(this.notesCaption, 0, 5);
            this.layoutTable.Controls.Add(this.descriptionBox, 1, 4);
            this.layoutTable.Controls.Add(this.amountLayout, 1, 3);
            this.layoutTable.Controls.Add(this.closeButton, 1, 9);
            this.layoutTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layoutTable.Location = new System.Drawing.Point(0, 0);
            this.layoutTable.Margin = new System.Windows.Forms.Padding(0);
            this.layoutTable.Name = StringTable.CSy();
            this.layoutTable.RowCount = 10;
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.RowStyles.Add(new RowStyle());
            this.layoutTable.Size = new System.Drawing.Size(621, 347);
            this.layoutTable.TabIndex = 37;
            // 
            // nameCaption
            // 
            this.nameCaption.AutoSize = true;
            this.nameCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.nameCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.nameCaption.Location = new System.Drawing.Point(3, 6);
            this.nameCaption.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            this.nameCaption.Name = StringTable.CTI();
            this.nameCaption.Size = new System.Drawing.Size(67, 13);
            this.nameCaption.TabIndex = 0;
            this.nameCaption.Text = StringTable.CIl();
            this.nameCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // referenceCaption
            // 
            this.referenceCaption.AutoSize = true;
            this.referenceCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.referenceCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.referenceCaption.Location = new System.Drawing.Point(3, 33);
            this.referenceCaption.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            this.referenceCaption.Name = StringTable.CTi();
            this.referenceCaption.Size = new System.Drawing.Size(137, 13);
            this.referenceCaption.TabIndex = 7;
            this.referenceCaption.Text = StringTable.CTJ();
            this.referenceCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // paymentsGrid
            // 
            this.paymentsGrid.AllowUserToAddRows = false;
            this.paymentsGrid.AllowUserToDeleteRows = false;
            this.paymentsGrid.AllowUserToResizeColumns = false;
            this.paymentsGrid.AllowUserToResizeRows = false;
            this.paymentsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.paymentsGrid.BackgroundColor = System.Drawing.SystemColors.Window;
            this.paymentsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None;
            headerStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            headerStyle.BackColor = System.Drawing.SystemColors.Control;
            headerStyle.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            headerStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            headerStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            headerStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            this.paymentsGrid.ColumnHeadersDefaultCellStyle = headerStyle;
            this.paymentsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.paymentsGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dateColumn,
            this.amountColumn,
            this.totalColumn});
            this.layoutTable.SetColumnSpan(this.paymentsGrid, 2);
            cellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            cellStyle.BackColor = System.Drawing.SystemColors.Window;
            cellStyle.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            cellStyle.ForeColor = System.Drawing.SystemColors.ControlText;
            cellStyle.SelectionBackColor = System.Drawing.SystemColors.ControlLight;
            cellStyle.SelectionForeColor = System.Drawing.Color.DarkRed;
            cellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.paymentsGrid.DefaultCellStyle = cellStyle;
            this.paymentsGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.paymentsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.paymentsGrid.EnableHeadersVisualStyles = false;
            this.paymentsGrid.Location = new System.Drawing.Point(3, 178);
            this.paymentsGrid.MultiSelect = false;
            this.paymentsGrid.Name = StringTable.CTj();
            this.paymentsGrid.ReadOnly = true;
            this.paymentsGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.paymentsGrid.RowHeadersVisible = false;
            this.paymentsGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.paymentsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.paymentsGrid.Size = new System.Drawing.Size(615, 113);
            this.paymentsGrid.TabIndex = 30;
            // 
            // dateColumn
            // 
            this.dateColumn.DataPropertyName = StringTable.CTF();
            dateColumnStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dateColumnStyle.NullValue = null;
            this.dateColumn.DefaultCellStyle = dateColumnStyle;
            this.dateColumn.FillWeight = 20F;
            this.dateColumn.HeaderText = StringTable.Bcq();
            this.dateColumn.Name = StringTable.CTK();
            this.dateColumn.ReadOnly = true;
            this.dateColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dateColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // amountColumn
            // 
            this.amountColumn.DataPropertyName = StringTable.CTf();
            amountColumnStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            amountColumnStyle.NullValue = null;
            this.amountColumn.DefaultCellStyle = amountColumnStyle;
            this.amountColumn.FillWeight = 22F;
            this.amountColumn.HeaderText = StringTable.CTk();
            this.amountColumn.Name = StringTable.CTL();
            this.amountColumn.ReadOnly = true;
            this.amountColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.amountColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // totalColumn
            // 
            this.totalColumn.DataPropertyName = StringTable.CTG();
            totalColumnStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            totalColumnStyle.NullValue = null;
            this.totalColumn.DefaultCellStyle = totalColumnStyle;
            this.totalColumn.FillWeight = 22F;
            this.totalColumn.HeaderText = StringTable.CTl();
            this.totalColumn.Name = StringTable.CTM();
            this.totalColumn.ReadOnly = true;
            this.totalColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.totalColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // NotesBox
            // 
            this.NotesBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.NotesBox.Location = new System.Drawing.Point(155, 138);
            this.NotesBox.Name = StringTable.CTm();
            this.NotesBox.ReadOnly = true;
            this.NotesBox.Size = new System.Drawing.Size(463, 21);
            this.NotesBox.TabIndex = 28;
            // 
            // SummaryPanel
            // 
            this.SummaryPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.layoutTable.SetColumnSpan(this.SummaryPanel, 2);
            this.SummaryPanel.Controls.Add(this.remainderValue);
            this.SummaryPanel.Controls.Add(this.paidValue);
            this.SummaryPanel.Controls.Add(this.remainderCaption);
            this.SummaryPanel.Controls.Add(this.paidCaption);
            this.SummaryPanel.Controls.Add(this.totalValue);
            this.SummaryPanel.Controls.Add(this.totalCaption);
            this.SummaryPanel.Location = new System.Drawing.Point(0, 294);
            this.SummaryPanel.Margin = new System.Windows.Forms.Padding(0);
            this.SummaryPanel.Name = StringTable.CachedString863();
            this.SummaryPanel.Size = new System.Drawing.Size(621, 24);
            this.SummaryPanel.TabIndex = 14;
            // 
            // remainderValue
            // 
            this.remainderValue.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.remainderValue.Location = new System.Drawing.Point(512, 5);
            this.remainderValue.Name = StringTable.CTN();
            this.remainderValue.Size = new System.Drawing.Size(100, 14);
            this.remainderValue.TabIndex = 5;
            this.remainderValue.Text = StringTable.bGV();
            // 
            // paidValue
            // 
            this.paidValue.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.paidValue.Location = new System.Drawing.Point(327, 5);
            this.paidValue.Name = StringTable.CTn();
            this.paidValue.Size = new System.Drawing.Size(100, 14);
            this.paidValue.TabIndex = 4;
            this.paidValue.Text = StringTable.bGV();
            // 
            // remainderCaption
            // 
            this.remainderCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.remainderCaption.Location = new System.Drawing.Point(448, 5);
            this.remainderCaption.Name = StringTable.CTO();
            this.remainderCaption.Size = new System.Drawing.Size(64, 18);
            this.remainderCaption.TabIndex = 3;
            this.remainderCaption.Text = StringTable.CTo();
            // 
            // paidCaption
            // 
            this.paidCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.paidCaption.Location = new System.Drawing.Point(251, 5);
            this.paidCaption.Name = StringTable.CTP();
            this.paidCaption.Size = new System.Drawing.Size(76, 18);
            this.paidCaption.TabIndex = 2;
            this.paidCaption.Text = StringTable.CTp();
            // 
            // totalValue
            // 
            this.totalValue.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.totalValue.Location = new System.Drawing.Point(144, 5);
            this.totalValue.Name = StringTable.CTQ();
            this.totalValue.Size = new System.Drawing.Size(100, 14);
            this.totalValue.TabIndex = 1;
            this.totalValue.Text = StringTable.bGV();
            // 
            // totalCaption
            // 
            this.totalCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.totalCaption.Location = new System.Drawing.Point(8, 5);
            this.totalCaption.Name = StringTable.CTq();
            this.totalCaption.Size = new System.Drawing.Size(132, 18);
            this.totalCaption.TabIndex = 0;
            this.totalCaption.Text = StringTable.CTR();
            // 
            // dateCaption
            // 
            this.dateCaption.AutoSize = true;
            this.dateCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.dateCaption.Location = new System.Drawing.Point(3, 60);
            this.dateCaption.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            this.dateCaption.Name = StringTable.CTr();
            this.dateCaption.Size = new System.Drawing.Size(117, 13);
            this.dateCaption.TabIndex = 11;
            this.dateCaption.Text = StringTable.CTS();
            this.dateCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // amountCaption
            // 
            this.amountCaption.AutoSize = true;
            this.amountCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.amountCaption.Location = new System.Drawing.Point(3, 87);
            this.amountCaption.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            this.amountCaption.Name = StringTable.CTs();
            this.amountCaption.Size = new System.Drawing.Size(109, 13);
            this.amountCaption.TabIndex = 14;
            this.amountCaption.Text = StringTable.CTT();
            this.amountCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // DateBox
            // 
            this.DateBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.DateBox.Location = new System.Drawing.Point(155, 57);
            this.DateBox.Mask = StringTable.Mh();
            this.DateBox.Name = StringTable.CTt();
            this.DateBox.ReadOnly = true;
            this.DateBox.Size = new System.Drawing.Size(78, 21);
            this.DateBox.TabIndex = 12;
            // 
            // nameBox
            // 
            this.nameBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nameBox.Location = new System.Drawing.Point(155, 3);
            this.nameBox.Name = StringTable.CTU();
            this.nameBox.ReadOnly = true;
            this.nameBox.Size = new System.Drawing.Size(463, 21);
            this.nameBox.TabIndex = 30;
            // 
            // ReferenceBox
            // 
            this.ReferenceBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.ReferenceBox.Location = new System.Drawing.Point(155, 30);
            this.ReferenceBox.MaxLength = 8;
            this.ReferenceBox.Name = StringTable.CTu();
            this.ReferenceBox.ReadOnly = true;
            this.ReferenceBox.Size = new System.Drawing.Size(78, 21);
            this.ReferenceBox.TabIndex = 8;
            // 
            // descriptionCaption
            // 
            this.descriptionCaption.AutoSize = true;
            this.descriptionCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.descriptionCaption.Location = new System.Drawing.Point(3, 114);
            this.descriptionCaption.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            this.descriptionCaption.Name = StringTable.CTV();
            this.descriptionCaption.Size = new System.Drawing.Size(71, 13);
            this.descriptionCaption.TabIndex = 25;
            this.descriptionCaption.Text = StringTable.CTv();
            // 
            // TotalsLabel
            // 
            this.TotalsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.TotalsLabel.AutoSize = true;
            this.TotalsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.TotalsLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.TotalsLabel.Location = new System.Drawing.Point(3, 162);
            this.TotalsLabel.Name = StringTable.CTW();
            this.TotalsLabel.Size = new System.Drawing.Size(71, 13);
            this.TotalsLabel.TabIndex = 29;
            this.TotalsLabel.Text = StringTable.CTw();
            // 
            // notesCaption
            // 
            this.notesCaption.AutoSize = true;
            this.notesCaption.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.notesCaption.Location = new System.Drawing.Point(3, 141);
            this.notesCaption.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            this.notesCaption.Name = StringTable.CTX();
            this.notesCaption.Size = new System.Drawing.Size(146, 13);
            this.notesCaption.TabIndex = 27;
            this.notesCaption.Text = StringTable.CTx();
            this.notesCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // descriptionBox
            // 
            this.descriptionBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.descriptionBox.Location = new System.Drawing.Point(155, 111);
            this.descriptionBox.Name = StringTable.CTY();
            this.descriptionBox.ReadOnly = true;
            this.descriptionBox.Size = new System.Drawing.Size(463, 21);
            this.descriptionBox.TabIndex = 31;
            // 
            // amountLayout
            // 
            this.amountLayout.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.amountLayout.AutoSize = true;
            this.amountLayout.ColumnCount = 2;
            this.amountLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.amountLayout.ColumnStyles.Add(new ColumnStyle());
            this.amountLayout.Controls.Add(this.amountBox, 0, 0);
            this.amountLayout.Controls.Add(this.currencyLabel, 1, 0);
            this.amountLayout.Location = new System.Drawing.Point(152, 81);
            this.amountLayout.Margin = new System.Windows.Forms.Padding(0);
            this.amountLayout.MaximumSize = new System.Drawing.Size(200, 0);
            this.amountLayout.Name = StringTable.CTy();
            this.amountLayout.RowCount = 1;
            this.amountLayout.RowStyles.Add(new RowStyle());
            this.amountLayout.Size = new System.Drawing.Size(200, 27);
            this.amountLayout.TabIndex = 32;
            // 
            // amountBox
            // 
            this.amountBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.amountBox.Location = new System.Drawing.Point(3, 3);
            this.amountBox.Name = StringTable.CTZ();
            this.amountBox.ReadOnly = true;
            this.amountBox.Size = new System.Drawing.Size(159, 21);
            this.amountBox.TabIndex = 0;
            this.amountBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // currencyLabel
            // 
            this.currencyLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.currencyLabel.AutoSize = true;
            this.currencyLabel.Location = new System.Drawing.Point(168, 0);
            this.currencyLabel.Name = StringTable.CTz();
            this.currencyLabel.Size = new System.Drawing.Size(29, 27);
            this.currencyLabel.TabIndex = 1;
            this.currencyLabel.Text = StringTable.nH();
            this.currencyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // closeButton
            // 
            this.closeButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.closeButton.Location = new System.Drawing.Point(524, 321);
            this.closeButton.Margin = new System.Windows.Forms.Padding(0, 3, 0, 3);
            this.closeButton.Name = StringTable.CachedString793();
            this.closeButton.Size = new System.Drawing.Size(97, 23);
            this.closeButton.TabIndex = 33;
            this.closeButton.Text = StringTable.bv();
            this.closeButton.UseVisualStyleBackColor = true;
            // 
            // TransactionForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.closeButton;
            this.ClientSize = new System.Drawing.Size(629, 375);
            this.Controls.Add(this.mainTabs);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.CtA();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.Cta();
            this.mainTabs.ResumeLayout(false);
            this.DetailsPage.ResumeLayout(false);
            this.layoutTable.ResumeLayout(false);
            this.layoutTable.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.paymentsGrid)).EndInit();
            this.SummaryPanel.ResumeLayout(false);
            this.amountLayout.ResumeLayout(false);
            this.amountLayout.PerformLayout();
            this.ResumeLayout(false);
        }
    }

    /// <summary>
    /// A plain holder for one payment row. Its values are read only through the getters, by the
    /// constructor and BuildTable.
    /// </summary>
    internal class Transaction3
    {
        public DateTime GetDate()
        {
            return this.date;
        }

        public void SetDate(DateTime value)
        {
            this.date = value;
        }

        private DateTime date;

        public Decimal GetAmount()
        {
            return this.amount;
        }

        public void SetAmount(Decimal value)
        {
            this.amount = value;
        }

        private Decimal amount;

        public Decimal GetTotal()
        {
            return this.total;
        }

        public void SetTotal(Decimal value)
        {
            this.total = value;
        }

        private Decimal total;
    }
}
