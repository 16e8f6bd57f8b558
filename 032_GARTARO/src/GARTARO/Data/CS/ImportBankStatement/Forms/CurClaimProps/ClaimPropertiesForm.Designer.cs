using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Collections.Generic;
using System.Linq;
namespace GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps
{
    internal class ClaimPropertiesForm : Form
    {
        public ClaimPropertiesForm(ClaimDetails claimInfo)
        {
            InitializeComponent();

            creditorTextBox.Text = claimInfo.CreditorName;
            claimNumberTextBox.Text = claimInfo.Number.ToString();
            claimDateTextBox.Text = claimInfo.ClaimDate.ToString("dd.MM.yyyy");
            claimSumTextBox.Text = claimInfo.ClaimSum.ToString("N2");
            commitmentTextBox.Text = claimInfo.Commitment;
            claimReasonTextBox.Text = claimInfo.ClaimReason;
            lblClaimSumTotal.Text = claimSumTextBox.Text;
            if (claimInfo.Histories != null && claimInfo.Histories.Any())
            {
                var paidSum = claimInfo.Histories.Sum(history => history.SumPaid);
                lblPaidSumTotal.Text = paidSum.ToString("N2");
                lblRestSumTotal.Text = (claimInfo.ClaimSum - paidSum).ToString("N2");
            }
            else
            {
                lblPaidSumTotal.Text = 0.ToString("N2");
                lblRestSumTotal.Text = claimSumTextBox.Text;
            }
            var histDt = FillHistDataTable(claimInfo.Histories);
            dgvHist.DataSource = histDt;
        }
        private DataTable FillHistDataTable(IList<PaymentHistoryEntry> histories)
        {
            var dataTable = new DataTable();
            dataTable.Columns.Add("DatePaid");
            dataTable.Columns.Add("SumPaid");
            dataTable.Columns.Add("RestSum");
            if (histories != null)
            {
                foreach (var h in histories)
                {
                    var newRow = dataTable.NewRow();
                    newRow["DatePaid"] = h.DatePaid.ToString("dd.MM.yyyy");
                    newRow["SumPaid"] = h.SumPaid.ToString("N2");
                    newRow["RestSum"] = h.RestSum.ToString("N2");
                    dataTable.Rows.Add(newRow);
                }
            }
            dataTable.AcceptChanges();
            return dataTable;
        }
        protected override bool ProcessDialogKey(Keys keyData)
        {
            //NOTE:
            //Пришлось переопределить закрытие формы
            //по нажатию кнопки клавиатуры, т.к. к форме
            //принудительно выставляется свойство CancelButton.
            if (ModifierKeys == Keys.None)
            {
                if (keyData == Keys.Escape || keyData == Keys.Return)
                {
                    Close();
                    return true;
                }
            }
            return base.ProcessDialogKey(keyData);
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            var dataGridViewCellStyle1 = new DataGridViewCellStyle();
            var dataGridViewCellStyle2 = new DataGridViewCellStyle();
            var dataGridViewCellStyle3 = new DataGridViewCellStyle();
            var dataGridViewCellStyle4 = new DataGridViewCellStyle();
            var dataGridViewCellStyle5 = new DataGridViewCellStyle();
            mainTabControl = new TabControl();
            generalTab = new System.Windows.Forms.TabPage();
            tblMain = new System.Windows.Forms.TableLayoutPanel();
            lblCreditor = new System.Windows.Forms.Label();
            lblNumberLine = new System.Windows.Forms.Label();
            dgvHist = new System.Windows.Forms.DataGridView();
            paidDateCol = new DataGridViewTextBoxColumn();
            paidSumCol = new DataGridViewTextBoxColumn();
            restSumCol = new DataGridViewTextBoxColumn();
            claimReasonTextBox = new System.Windows.Forms.TextBox();
            totalsPanel = new System.Windows.Forms.Panel();
            lblRestSumTotal = new System.Windows.Forms.Label();
            lblPaidSumTotal = new System.Windows.Forms.Label();
            lblRestTotal = new System.Windows.Forms.Label();
            lblHistTotal = new System.Windows.Forms.Label();
            lblClaimSumTotal = new System.Windows.Forms.Label();
            lblClaimTotal = new System.Windows.Forms.Label();
            lblClaimDate = new System.Windows.Forms.Label();
            lblClaimSumTitle = new System.Windows.Forms.Label();
            claimDateTextBox = new System.Windows.Forms.MaskedTextBox();
            creditorTextBox = new System.Windows.Forms.TextBox();
            claimNumberTextBox = new System.Windows.Forms.TextBox();
            lblCommitment = new System.Windows.Forms.Label();
            historyTitleLabel = new System.Windows.Forms.Label();
            lblClaim = new System.Windows.Forms.Label();
            commitmentTextBox = new System.Windows.Forms.TextBox();
            tblClaimSum = new System.Windows.Forms.TableLayoutPanel();
            claimSumTextBox = new System.Windows.Forms.TextBox();
            lblUnits = new System.Windows.Forms.Label();
            btnCancel = new System.Windows.Forms.Button();
            mainTabControl.SuspendLayout();
            generalTab.SuspendLayout();
            tblMain.SuspendLayout();
            ((ISupportInitialize)dgvHist).BeginInit();
            totalsPanel.SuspendLayout();
            tblClaimSum.SuspendLayout();
            SuspendLayout();
            // 
            // mainTabControl
            // 
            mainTabControl.Controls.Add(generalTab);
            mainTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            mainTabControl.ItemSize = new System.Drawing.Size(52, 20);
            mainTabControl.Location = new System.Drawing.Point(0, 0);
            mainTabControl.Name = "tabMain";
            mainTabControl.SelectedIndex = 0;
            mainTabControl.ShowToolTips = true;
            mainTabControl.Size = new System.Drawing.Size(629, 375);
            mainTabControl.TabIndex = 1;
            // 
            // generalTab
            // 
            generalTab.Controls.Add(tblMain);
            generalTab.Location = new System.Drawing.Point(4, 24);
            generalTab.Name = "tbpGeneral";
            generalTab.Size = new System.Drawing.Size(621, 347);
            generalTab.TabIndex = 0;
            generalTab.Text = " Общее ";
            // 
            // tblMain
            // 
            tblMain.ColumnCount = 2;
            tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            tblMain.Controls.Add(lblCreditor, 0, 0);
            tblMain.Controls.Add(lblNumberLine, 0, 1);
            tblMain.Controls.Add(dgvHist, 0, 7);
            tblMain.Controls.Add(claimReasonTextBox, 1, 5);
            tblMain.Controls.Add(totalsPanel, 0, 8);
            tblMain.Controls.Add(lblClaimDate, 0, 2);
            tblMain.Controls.Add(lblClaimSumTitle, 0, 3);
            tblMain.Controls.Add(claimDateTextBox, 1, 2);
            tblMain.Controls.Add(creditorTextBox, 1, 0);
            tblMain.Controls.Add(claimNumberTextBox, 1, 1);
            tblMain.Controls.Add(lblCommitment, 0, 4);
            tblMain.Controls.Add(historyTitleLabel, 0, 6);
            tblMain.Controls.Add(lblClaim, 0, 5);
            tblMain.Controls.Add(commitmentTextBox, 1, 4);
            tblMain.Controls.Add(tblClaimSum, 1, 3);
            tblMain.Controls.Add(btnCancel, 1, 9);
            tblMain.Dock = System.Windows.Forms.DockStyle.Fill;
            tblMain.Location = new System.Drawing.Point(0, 0);
            tblMain.Margin = new System.Windows.Forms.Padding(0);
            tblMain.Name = "tblMain";
            tblMain.RowCount = 10;
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblMain.Size = new System.Drawing.Size(621, 347);
            tblMain.TabIndex = 37;
            // 
            // lblCreditor
            // 
            lblCreditor.AutoSize = true;
            lblCreditor.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblCreditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            lblCreditor.Location = new System.Drawing.Point(3, 6);
            lblCreditor.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            lblCreditor.Name = "lblCreditor";
            lblCreditor.Size = new System.Drawing.Size(67, 13);
            lblCreditor.TabIndex = 0;
            lblCreditor.Text = "Кредитор:";
            lblCreditor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblNumberLine
            // 
            lblNumberLine.AutoSize = true;
            lblNumberLine.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblNumberLine.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            lblNumberLine.Location = new System.Drawing.Point(3, 33);
            lblNumberLine.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            lblNumberLine.Name = "lblNumberLine";
            lblNumberLine.Size = new System.Drawing.Size(137, 13);
            lblNumberLine.TabIndex = 7;
            lblNumberLine.Text = "№ п/п (номер записи):";
            lblNumberLine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // dgvHist
            // 
            dgvHist.AllowUserToAddRows = false;
            dgvHist.AllowUserToDeleteRows = false;
            dgvHist.AllowUserToResizeColumns = false;
            dgvHist.AllowUserToResizeRows = false;
            dgvHist.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            dgvHist.BackgroundColor = System.Drawing.SystemColors.Window;
            dgvHist.BorderStyle = System.Windows.Forms.BorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dgvHist.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            dgvHist.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dgvHist.Columns.AddRange(new DataGridViewColumn[] { paidDateCol, paidSumCol, restSumCol });
            tblMain.SetColumnSpan(dgvHist, 2);
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ControlLight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.DarkRed;
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.False;
            dgvHist.DefaultCellStyle = dataGridViewCellStyle2;
            dgvHist.Dock = System.Windows.Forms.DockStyle.Fill;
            dgvHist.EditMode = DataGridViewEditMode.EditProgrammatically;
            dgvHist.EnableHeadersVisualStyles = false;
            dgvHist.Location = new System.Drawing.Point(3, 178);
            dgvHist.MultiSelect = false;
            dgvHist.Name = "dgvHist";
            dgvHist.ReadOnly = true;
            dgvHist.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.None;
            dgvHist.RowHeadersVisible = false;
            dgvHist.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            dgvHist.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgvHist.Size = new System.Drawing.Size(615, 113);
            dgvHist.TabIndex = 30;
            // 
            // paidDateCol
            // 
            paidDateCol.DataPropertyName = "DatePaid";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle3.NullValue = null;
            paidDateCol.DefaultCellStyle = dataGridViewCellStyle3;
            paidDateCol.FillWeight = 20F;
            paidDateCol.HeaderText = "Дата погашения";
            paidDateCol.Name = "paidDateCol";
            paidDateCol.ReadOnly = true;
            paidDateCol.Resizable = DataGridViewTriState.False;
            paidDateCol.SortMode = DataGridViewColumnSortMode.NotSortable;
            // 
            // paidSumCol
            // 
            paidSumCol.DataPropertyName = "SumPaid";
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle4.NullValue = null;
            paidSumCol.DefaultCellStyle = dataGridViewCellStyle4;
            paidSumCol.FillWeight = 22F;
            paidSumCol.HeaderText = "Сумма погашения";
            paidSumCol.Name = "paidSumCol";
            paidSumCol.ReadOnly = true;
            paidSumCol.Resizable = DataGridViewTriState.False;
            paidSumCol.SortMode = DataGridViewColumnSortMode.NotSortable;
            // 
            // restSumCol
            // 
            restSumCol.DataPropertyName = "RestSum";
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle5.NullValue = null;
            restSumCol.DefaultCellStyle = dataGridViewCellStyle5;
            restSumCol.FillWeight = 22F;
            restSumCol.HeaderText = "Сумма к погашению";
            restSumCol.Name = "restSumCol";
            restSumCol.ReadOnly = true;
            restSumCol.Resizable = DataGridViewTriState.False;
            restSumCol.SortMode = DataGridViewColumnSortMode.NotSortable;
            // 
            // claimReasonTextBox
            // 
            claimReasonTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            claimReasonTextBox.Location = new System.Drawing.Point(155, 138);
            claimReasonTextBox.Name = "txtClaim";
            claimReasonTextBox.ReadOnly = true;
            claimReasonTextBox.Size = new System.Drawing.Size(463, 21);
            claimReasonTextBox.TabIndex = 28;
            // 
            // totalsPanel
            // 
            totalsPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            tblMain.SetColumnSpan(totalsPanel, 2);
            totalsPanel.Controls.Add(lblRestSumTotal);
            totalsPanel.Controls.Add(lblPaidSumTotal);
            totalsPanel.Controls.Add(lblRestTotal);
            totalsPanel.Controls.Add(lblHistTotal);
            totalsPanel.Controls.Add(lblClaimSumTotal);
            totalsPanel.Controls.Add(lblClaimTotal);
            totalsPanel.Location = new System.Drawing.Point(0, 294);
            totalsPanel.Margin = new System.Windows.Forms.Padding(0);
            totalsPanel.Name = "Panel1";
            totalsPanel.Size = new System.Drawing.Size(621, 24);
            totalsPanel.TabIndex = 14;
            // 
            // lblRestSumTotal
            // 
            lblRestSumTotal.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblRestSumTotal.Location = new System.Drawing.Point(512, 5);
            lblRestSumTotal.Name = "lblRestSumTotal";
            lblRestSumTotal.Size = new System.Drawing.Size(100, 14);
            lblRestSumTotal.TabIndex = 5;
            lblRestSumTotal.Text = "0,00";
            // 
            // lblPaidSumTotal
            // 
            lblPaidSumTotal.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblPaidSumTotal.Location = new System.Drawing.Point(327, 5);
            lblPaidSumTotal.Name = "lblPaidSumTotal";
            lblPaidSumTotal.Size = new System.Drawing.Size(100, 14);
            lblPaidSumTotal.TabIndex = 4;
            lblPaidSumTotal.Text = "0,00";
            // 
            // lblRestTotal
            // 
            lblRestTotal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            lblRestTotal.Location = new System.Drawing.Point(448, 5);
            lblRestTotal.Name = "lblRestTotal";
            lblRestTotal.Size = new System.Drawing.Size(64, 18);
            lblRestTotal.TabIndex = 3;
            lblRestTotal.Text = "Остаток:";
            // 
            // lblHistTotal
            // 
            lblHistTotal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            lblHistTotal.Location = new System.Drawing.Point(251, 5);
            lblHistTotal.Name = "lblHistTotal";
            lblHistTotal.Size = new System.Drawing.Size(76, 18);
            lblHistTotal.TabIndex = 2;
            lblHistTotal.Text = "Погашено:";
            // 
            // lblClaimSumTotal
            // 
            lblClaimSumTotal.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblClaimSumTotal.Location = new System.Drawing.Point(144, 5);
            lblClaimSumTotal.Name = "lblClaimSumTotal";
            lblClaimSumTotal.Size = new System.Drawing.Size(100, 14);
            lblClaimSumTotal.TabIndex = 1;
            lblClaimSumTotal.Text = "0,00";
            // 
            // lblClaimTotal
            // 
            lblClaimTotal.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            lblClaimTotal.Location = new System.Drawing.Point(8, 5);
            lblClaimTotal.Name = "lblClaimTotal";
            lblClaimTotal.Size = new System.Drawing.Size(132, 18);
            lblClaimTotal.TabIndex = 0;
            lblClaimTotal.Text = "Сумма требования:";
            // 
            // lblClaimDate
            // 
            lblClaimDate.AutoSize = true;
            lblClaimDate.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblClaimDate.Location = new System.Drawing.Point(3, 60);
            lblClaimDate.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            lblClaimDate.Name = "lblClaimDate";
            lblClaimDate.Size = new System.Drawing.Size(117, 13);
            lblClaimDate.TabIndex = 11;
            lblClaimDate.Text = "Дата возникновения:";
            lblClaimDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblClaimSumTitle
            // 
            lblClaimSumTitle.AutoSize = true;
            lblClaimSumTitle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblClaimSumTitle.Location = new System.Drawing.Point(3, 87);
            lblClaimSumTitle.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            lblClaimSumTitle.Name = "lblClaimSumTitle";
            lblClaimSumTitle.Size = new System.Drawing.Size(109, 13);
            lblClaimSumTitle.TabIndex = 14;
            lblClaimSumTitle.Text = "Размер требования:";
            lblClaimSumTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // claimDateTextBox
            // 
            claimDateTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            claimDateTextBox.Location = new System.Drawing.Point(155, 57);
            claimDateTextBox.Mask = "00/00/0000";
            claimDateTextBox.Name = "mtbClaimDate";
            claimDateTextBox.ReadOnly = true;
            claimDateTextBox.Size = new System.Drawing.Size(78, 21);
            claimDateTextBox.TabIndex = 12;
            // 
            // creditorTextBox
            // 
            creditorTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            creditorTextBox.Location = new System.Drawing.Point(155, 3);
            creditorTextBox.Name = "txtCreditor";
            creditorTextBox.ReadOnly = true;
            creditorTextBox.Size = new System.Drawing.Size(463, 21);
            creditorTextBox.TabIndex = 30;
            // 
            // claimNumberTextBox
            // 
            claimNumberTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            claimNumberTextBox.Location = new System.Drawing.Point(155, 30);
            claimNumberTextBox.MaxLength = 8;
            claimNumberTextBox.Name = "txtNumberLine";
            claimNumberTextBox.ReadOnly = true;
            claimNumberTextBox.Size = new System.Drawing.Size(78, 21);
            claimNumberTextBox.TabIndex = 8;
            // 
            // lblCommitment
            // 
            lblCommitment.AutoSize = true;
            lblCommitment.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblCommitment.Location = new System.Drawing.Point(3, 114);
            lblCommitment.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            lblCommitment.Name = "lblCommitment";
            lblCommitment.Size = new System.Drawing.Size(71, 13);
            lblCommitment.TabIndex = 25;
            lblCommitment.Text = "Назначение:";
            // 
            // historyTitleLabel
            // 
            historyTitleLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            historyTitleLabel.AutoSize = true;
            historyTitleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            historyTitleLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            historyTitleLabel.Location = new System.Drawing.Point(3, 162);
            historyTitleLabel.Name = "lblHistory";
            historyTitleLabel.Size = new System.Drawing.Size(71, 13);
            historyTitleLabel.TabIndex = 29;
            historyTitleLabel.Text = "Погашение";
            // 
            // lblClaim
            // 
            lblClaim.AutoSize = true;
            lblClaim.FlatStyle = System.Windows.Forms.FlatStyle.System;
            lblClaim.Location = new System.Drawing.Point(3, 141);
            lblClaim.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
            lblClaim.Name = "lblClaim";
            lblClaim.Size = new System.Drawing.Size(146, 13);
            lblClaim.TabIndex = 27;
            lblClaim.Text = "Основание возникновения:";
            lblClaim.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // commitmentTextBox
            // 
            commitmentTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            commitmentTextBox.Location = new System.Drawing.Point(155, 111);
            commitmentTextBox.Name = "txtCommitment";
            commitmentTextBox.ReadOnly = true;
            commitmentTextBox.Size = new System.Drawing.Size(463, 21);
            commitmentTextBox.TabIndex = 31;
            // 
            // tblClaimSum
            // 
            tblClaimSum.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            tblClaimSum.AutoSize = true;
            tblClaimSum.ColumnCount = 2;
            tblClaimSum.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tblClaimSum.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tblClaimSum.Controls.Add(claimSumTextBox, 0, 0);
            tblClaimSum.Controls.Add(lblUnits, 1, 0);
            tblClaimSum.Location = new System.Drawing.Point(152, 81);
            tblClaimSum.Margin = new System.Windows.Forms.Padding(0);
            tblClaimSum.MaximumSize = new System.Drawing.Size(200, 0);
            tblClaimSum.Name = "tblClaimSum";
            tblClaimSum.RowCount = 1;
            tblClaimSum.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tblClaimSum.Size = new System.Drawing.Size(200, 27);
            tblClaimSum.TabIndex = 32;
            // 
            // claimSumTextBox
            // 
            claimSumTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            claimSumTextBox.Location = new System.Drawing.Point(3, 3);
            claimSumTextBox.Name = "txtClaimSum";
            claimSumTextBox.ReadOnly = true;
            claimSumTextBox.Size = new System.Drawing.Size(159, 21);
            claimSumTextBox.TabIndex = 0;
            claimSumTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblUnits
            // 
            lblUnits.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            lblUnits.AutoSize = true;
            lblUnits.Location = new System.Drawing.Point(168, 0);
            lblUnits.Name = "lblUnits";
            lblUnits.Size = new System.Drawing.Size(29, 27);
            lblUnits.TabIndex = 1;
            lblUnits.Text = "руб.";
            lblUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnCancel.Location = new System.Drawing.Point(524, 321);
            btnCancel.Margin = new System.Windows.Forms.Padding(0, 3, 0, 3);
            btnCancel.Name = "btnClose";
            btnCancel.Size = new System.Drawing.Size(97, 23);
            btnCancel.TabIndex = 33;
            btnCancel.Text = "Закрыть";
            btnCancel.UseVisualStyleBackColor = true;
            // 
            // FormCurClaimPropsReadonly
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            CancelButton = btnCancel;
            ClientSize = new System.Drawing.Size(629, 375);
            Controls.Add(mainTabControl);
            Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FormCurClaimPropsReadonly";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Свойства текущего требования";
            mainTabControl.ResumeLayout(false);
            generalTab.ResumeLayout(false);
            tblMain.ResumeLayout(false);
            tblMain.PerformLayout();
            ((ISupportInitialize)dgvHist).EndInit();
            totalsPanel.ResumeLayout(false);
            tblClaimSum.ResumeLayout(false);
            tblClaimSum.PerformLayout();
            ResumeLayout(false);
        }
        private IContainer components;
        internal TabControl mainTabControl;
        internal System.Windows.Forms.TabPage generalTab;
        internal System.Windows.Forms.Label historyTitleLabel;
        internal System.Windows.Forms.TextBox claimNumberTextBox;
        internal System.Windows.Forms.MaskedTextBox claimDateTextBox;
        internal System.Windows.Forms.TextBox claimReasonTextBox;
        internal System.Windows.Forms.Panel totalsPanel;
        private System.Windows.Forms.TableLayoutPanel tblMain;
        private System.Windows.Forms.TextBox creditorTextBox;
        private System.Windows.Forms.TextBox commitmentTextBox;
        private System.Windows.Forms.TableLayoutPanel tblClaimSum;
        private System.Windows.Forms.TextBox claimSumTextBox;
        private System.Windows.Forms.Label lblUnits;
        private System.Windows.Forms.Label lblCreditor;
        private System.Windows.Forms.Label lblClaim;
        private System.Windows.Forms.DataGridView dgvHist;
        private System.Windows.Forms.Label lblCommitment;
        private System.Windows.Forms.Label lblNumberLine;
        private System.Windows.Forms.Label lblClaimDate;
        private System.Windows.Forms.Label lblClaimSumTitle;
        private System.Windows.Forms.Label lblRestSumTotal;
        private System.Windows.Forms.Label lblPaidSumTotal;
        private System.Windows.Forms.Label lblRestTotal;
        private System.Windows.Forms.Label lblHistTotal;
        private System.Windows.Forms.Label lblClaimSumTotal;
        private System.Windows.Forms.Label lblClaimTotal;
        private DataGridViewTextBoxColumn paidDateCol;
        private DataGridViewTextBoxColumn paidSumCol;
        private DataGridViewTextBoxColumn restSumCol;
        private Button btnCancel;
    }
}
