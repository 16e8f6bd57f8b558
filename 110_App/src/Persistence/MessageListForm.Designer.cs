using App.Resources;

namespace Persistence
{
    partial class MessageListForm
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button syncButton;
        private System.Windows.Forms.DataGridView messageDataGridView;
        private System.Windows.Forms.Label labelStatus;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.Button openButton;
        private System.Windows.Forms.Label procedureTypeLabel;
        private System.Windows.Forms.Label courtNameLabel;
        private System.Windows.Forms.Label caseNumberLabel;
        public System.Windows.Forms.TextBox HeaderBox;
        private System.Windows.Forms.Label headerLabel;
        private System.Windows.Forms.DataGridViewTextBoxColumn idColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn publishDateColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn messageTypeColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn messageNumberColumn;
        private System.Windows.Forms.Label debtorNameLabel;
        private System.Windows.Forms.Label managerNameLabel;
        public System.Windows.Forms.TextBox CourtNameBox;
        public System.Windows.Forms.TextBox ProcedureTypeBox;
        public System.Windows.Forms.TextBox CaseNumberBox;
        public System.Windows.Forms.TextBox DebtorNameBox;
        public System.Windows.Forms.TextBox ManagerNameBox;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MessageListForm));
            this.syncButton = new System.Windows.Forms.Button();
            this.messageDataGridView = new System.Windows.Forms.DataGridView();
            this.idColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.publishDateColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.messageTypeColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.messageNumberColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labelStatus = new System.Windows.Forms.Label();
            this.cancelButton = new System.Windows.Forms.Button();
            this.openButton = new System.Windows.Forms.Button();
            this.procedureTypeLabel = new System.Windows.Forms.Label();
            this.courtNameLabel = new System.Windows.Forms.Label();
            this.caseNumberLabel = new System.Windows.Forms.Label();
            this.HeaderBox = new System.Windows.Forms.TextBox();
            this.headerLabel = new System.Windows.Forms.Label();
            this.debtorNameLabel = new System.Windows.Forms.Label();
            this.managerNameLabel = new System.Windows.Forms.Label();
            this.CourtNameBox = new System.Windows.Forms.TextBox();
            this.ProcedureTypeBox = new System.Windows.Forms.TextBox();
            this.CaseNumberBox = new System.Windows.Forms.TextBox();
            this.DebtorNameBox = new System.Windows.Forms.TextBox();
            this.ManagerNameBox = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.messageDataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // syncButton
            // 
            this.syncButton.Location = new System.Drawing.Point(93, 109);
            this.syncButton.Name = "syncButton";
            this.syncButton.Size = new System.Drawing.Size(75, 23);
            this.syncButton.TabIndex = 8;
            this.syncButton.Text = StringTable.CxV();
            this.syncButton.UseVisualStyleBackColor = true;
            this.syncButton.Click += new System.EventHandler(this.syncButton_Click);
            // 
            // messageDataGridView
            // 
            this.messageDataGridView.AllowUserToAddRows = false;
            this.messageDataGridView.AllowUserToDeleteRows = false;
            this.messageDataGridView.AllowUserToResizeColumns = false;
            this.messageDataGridView.AllowUserToResizeRows = false;
            this.messageDataGridView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.messageDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.messageDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.messageDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.idColumn,
            this.publishDateColumn,
            this.messageTypeColumn,
            this.messageNumberColumn});
            this.messageDataGridView.Location = new System.Drawing.Point(12, 136);
            this.messageDataGridView.MultiSelect = false;
            this.messageDataGridView.Name = "messageDataGridView";
            this.messageDataGridView.ReadOnly = true;
            this.messageDataGridView.RowHeadersVisible = false;
            this.messageDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.messageDataGridView.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.messageDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.messageDataGridView.Size = new System.Drawing.Size(760, 413);
            this.messageDataGridView.TabIndex = 1;
            this.messageDataGridView.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.messageDataGridView_CellDoubleClick);
            // 
            // idColumn
            // 
            this.idColumn.HeaderText = StringTable.wN();
            this.idColumn.Name = "idColumn";
            this.idColumn.ReadOnly = true;
            this.idColumn.Visible = false;
            // 
            // publishDateColumn
            // 
            this.publishDateColumn.HeaderText = StringTable.Cxn();
            this.publishDateColumn.Name = "publishDateColumn";
            this.publishDateColumn.ReadOnly = true;
            this.publishDateColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.publishDateColumn.Width = 120;
            // 
            // messageTypeColumn
            // 
            this.messageTypeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.messageTypeColumn.HeaderText = StringTable.bDQ();
            this.messageTypeColumn.Name = "messageTypeColumn";
            this.messageTypeColumn.ReadOnly = true;
            // 
            // messageNumberColumn
            // 
            this.messageNumberColumn.HeaderText = StringTable.CxW();
            this.messageNumberColumn.Name = "messageNumberColumn";
            this.messageNumberColumn.ReadOnly = true;
            this.messageNumberColumn.Width = 130;
            // 
            // labelStatus
            // 
            this.labelStatus.Font = new System.Drawing.Font(StringTable.lX(), 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelStatus.ForeColor = System.Drawing.Color.ForestGreen;
            this.labelStatus.Location = new System.Drawing.Point(176, 112);
            this.labelStatus.Name = "labelStatus";
            this.labelStatus.Size = new System.Drawing.Size(596, 21);
            this.labelStatus.TabIndex = 15;
            this.labelStatus.Text = StringTable.CxX();
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(537, 407);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 14;
            this.cancelButton.Text = StringTable.bv();
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // openButton
            // 
            this.openButton.Location = new System.Drawing.Point(12, 109);
            this.openButton.Name = "openButton";
            this.openButton.Size = new System.Drawing.Size(75, 23);
            this.openButton.TabIndex = 9;
            this.openButton.Text = StringTable.CxY();
            this.openButton.UseVisualStyleBackColor = true;
            this.openButton.Click += new System.EventHandler(this.openButton_Click);
            // 
            // procedureTypeLabel
            // 
            this.procedureTypeLabel.AutoSize = true;
            this.procedureTypeLabel.Location = new System.Drawing.Point(260, 40);
            this.procedureTypeLabel.Name = "procedureTypeLabel";
            this.procedureTypeLabel.Size = new System.Drawing.Size(46, 13);
            this.procedureTypeLabel.TabIndex = 23;
            this.procedureTypeLabel.Text = StringTable.CxZ();
            // 
            // courtNameLabel
            // 
            this.courtNameLabel.AutoSize = true;
            this.courtNameLabel.Location = new System.Drawing.Point(46, 65);
            this.courtNameLabel.Name = "courtNameLabel";
            this.courtNameLabel.Size = new System.Drawing.Size(38, 13);
            this.courtNameLabel.TabIndex = 21;
            this.courtNameLabel.Text = StringTable.CYA();
            // 
            // caseNumberLabel
            // 
            this.caseNumberLabel.AutoSize = true;
            this.caseNumberLabel.Location = new System.Drawing.Point(52, 40);
            this.caseNumberLabel.Name = "caseNumberLabel";
            this.caseNumberLabel.Size = new System.Drawing.Size(32, 13);
            this.caseNumberLabel.TabIndex = 18;
            this.caseNumberLabel.Text = StringTable.CCr();
            // 
            // HeaderBox
            // 
            this.HeaderBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.HeaderBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.HeaderBox.HideSelection = false;
            this.HeaderBox.Location = new System.Drawing.Point(86, 15);
            this.HeaderBox.Name = "HeaderBox";
            this.HeaderBox.ReadOnly = true;
            this.HeaderBox.Size = new System.Drawing.Size(686, 14);
            this.HeaderBox.TabIndex = 100;
            // 
            // headerLabel
            // 
            this.headerLabel.AutoSize = true;
            this.headerLabel.Location = new System.Drawing.Point(27, 15);
            this.headerLabel.Name = "headerLabel";
            this.headerLabel.Size = new System.Drawing.Size(57, 13);
            this.headerLabel.TabIndex = 17;
            this.headerLabel.Text = StringTable.CYC();
            // 
            // debtorNameLabel
            // 
            this.debtorNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.debtorNameLabel.AutoSize = true;
            this.debtorNameLabel.Location = new System.Drawing.Point(496, 65);
            this.debtorNameLabel.Name = "debtorNameLabel";
            this.debtorNameLabel.Size = new System.Drawing.Size(43, 13);
            this.debtorNameLabel.TabIndex = 25;
            this.debtorNameLabel.Text = StringTable.CYD();
            // 
            // managerNameLabel
            // 
            this.managerNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.managerNameLabel.AutoSize = true;
            this.managerNameLabel.Location = new System.Drawing.Point(469, 40);
            this.managerNameLabel.Name = "managerNameLabel";
            this.managerNameLabel.Size = new System.Drawing.Size(70, 13);
            this.managerNameLabel.TabIndex = 29;
            this.managerNameLabel.Text = StringTable.CYE();
            // 
            // CourtNameBox
            // 
            this.CourtNameBox.BackColor = System.Drawing.SystemColors.Control;
            this.CourtNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.CourtNameBox.Location = new System.Drawing.Point(86, 65);
            this.CourtNameBox.Name = "CourtNameBox";
            this.CourtNameBox.Size = new System.Drawing.Size(124, 14);
            this.CourtNameBox.TabIndex = 102;
            // 
            // ProcedureTypeBox
            // 
            this.ProcedureTypeBox.BackColor = System.Drawing.SystemColors.Control;
            this.ProcedureTypeBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.ProcedureTypeBox.Location = new System.Drawing.Point(308, 40);
            this.ProcedureTypeBox.Name = "ProcedureTypeBox";
            this.ProcedureTypeBox.Size = new System.Drawing.Size(124, 14);
            this.ProcedureTypeBox.TabIndex = 103;
            // 
            // CaseNumberBox
            // 
            this.CaseNumberBox.BackColor = System.Drawing.SystemColors.Control;
            this.CaseNumberBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.CaseNumberBox.Location = new System.Drawing.Point(86, 40);
            this.CaseNumberBox.Name = "CaseNumberBox";
            this.CaseNumberBox.Size = new System.Drawing.Size(124, 14);
            this.CaseNumberBox.TabIndex = 101;
            // 
            // DebtorNameBox
            // 
            this.DebtorNameBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.DebtorNameBox.BackColor = System.Drawing.SystemColors.Control;
            this.DebtorNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.DebtorNameBox.Location = new System.Drawing.Point(541, 65);
            this.DebtorNameBox.Name = "DebtorNameBox";
            this.DebtorNameBox.Size = new System.Drawing.Size(231, 14);
            this.DebtorNameBox.TabIndex = 105;
            // 
            // ManagerNameBox
            // 
            this.ManagerNameBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ManagerNameBox.BackColor = System.Drawing.SystemColors.Control;
            this.ManagerNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.ManagerNameBox.Location = new System.Drawing.Point(541, 40);
            this.ManagerNameBox.Name = "ManagerNameBox";
            this.ManagerNameBox.Size = new System.Drawing.Size(231, 14);
            this.ManagerNameBox.TabIndex = 104;
            // 
            // MessageListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 561);
            this.Controls.Add(this.ManagerNameBox);
            this.Controls.Add(this.DebtorNameBox);
            this.Controls.Add(this.CaseNumberBox);
            this.Controls.Add(this.ProcedureTypeBox);
            this.Controls.Add(this.CourtNameBox);
            this.Controls.Add(this.managerNameLabel);
            this.Controls.Add(this.debtorNameLabel);
            this.Controls.Add(this.procedureTypeLabel);
            this.Controls.Add(this.courtNameLabel);
            this.Controls.Add(this.caseNumberLabel);
            this.Controls.Add(this.HeaderBox);
            this.Controls.Add(this.headerLabel);
            this.Controls.Add(this.syncButton);
            this.Controls.Add(this.messageDataGridView);
            this.Controls.Add(this.labelStatus);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.openButton);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(640, 480);
            this.Name = "MessageListForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = StringTable.CYh();
            this.Load += new System.EventHandler(this.MessageListForm_Load);
            this.Shown += new System.EventHandler(this.MessageListForm_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.messageDataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
