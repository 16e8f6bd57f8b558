#pragma warning disable
namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
	partial class FormLoadingBankStatement
	{
		private void InitializeComponent()
		{
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
			this.lblAccount = new System.Windows.Forms.Label();
			this.lblPath = new System.Windows.Forms.Label();
			this.txtPath = new System.Windows.Forms.TextBox();
			this.lblBankStatementData = new System.Windows.Forms.Label();
			this.dgvBankStatementData = new System.Windows.Forms.DataGridView();
			this.applyButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.showDetailsButton = new System.Windows.Forms.Button();
			this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.btnSelectPath = new System.Windows.Forms.Button();
			this.lblLoadedOperations = new System.Windows.Forms.Label();
			this.detailsFromFirstButton = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.pnlLoadingMessage = new System.Windows.Forms.Panel();
			this.lblLoadingMessage = new System.Windows.Forms.Label();
			this.txtAccountNumber = new System.Windows.Forms.TextBox();
			this.tblMain = new System.Windows.Forms.TableLayoutPanel();
			this.tblFirstRow = new System.Windows.Forms.TableLayoutPanel();
			this.tblOperationCounter = new System.Windows.Forms.TableLayoutPanel();
			this.tblShowDetails = new System.Windows.Forms.TableLayoutPanel();
			this.pnlDataGridOperations = new System.Windows.Forms.Panel();
			this.tblSwitchOperation = new System.Windows.Forms.TableLayoutPanel();
			this.buttonOpenSkbExtracts = new System.Windows.Forms.Button();
			this.tblButtons = new System.Windows.Forms.TableLayoutPanel();
			this.buttonProcessGoNext = new System.Windows.Forms.Button();
			this.checkBoxProcessed = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.dgvBankStatementData)).BeginInit();
			this.pnlLoadingMessage.SuspendLayout();
			this.tblMain.SuspendLayout();
			this.tblFirstRow.SuspendLayout();
			this.tblOperationCounter.SuspendLayout();
			this.tblShowDetails.SuspendLayout();
			this.pnlDataGridOperations.SuspendLayout();
			this.tblSwitchOperation.SuspendLayout();
			this.tblButtons.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblAccount
			// 
			this.lblAccount.AutoSize = true;
			this.lblAccount.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblAccount.Location = new System.Drawing.Point(0, 4);
			this.lblAccount.Margin = new System.Windows.Forms.Padding(0, 4, 3, 0);
			this.lblAccount.Name = "lblAccount";
			this.lblAccount.Size = new System.Drawing.Size(96, 13);
			this.lblAccount.TabIndex = 0;
			this.lblAccount.Text = "Банковский счёт:";
			// 
			// lblPath
			// 
			this.lblPath.AutoSize = true;
			this.lblPath.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblPath.Location = new System.Drawing.Point(0, 34);
			this.lblPath.Margin = new System.Windows.Forms.Padding(0, 4, 3, 0);
			this.lblPath.Name = "lblPath";
			this.lblPath.Size = new System.Drawing.Size(83, 13);
			this.lblPath.TabIndex = 1;
			this.lblPath.Text = "Файл выписки:";
			// 
			// txtPath
			// 
			this.txtPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtPath.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.txtPath.Location = new System.Drawing.Point(102, 30);
			this.txtPath.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
			this.txtPath.Name = "txtPath";
			this.txtPath.ReadOnly = true;
			this.txtPath.Size = new System.Drawing.Size(832, 21);
			this.txtPath.TabIndex = 4;
			this.txtPath.TabStop = false;
			// 
			// lblBankStatementData
			// 
			this.lblBankStatementData.AutoSize = true;
			this.lblBankStatementData.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblBankStatementData.Location = new System.Drawing.Point(0, 4);
			this.lblBankStatementData.Margin = new System.Windows.Forms.Padding(0, 4, 3, 0);
			this.lblBankStatementData.Name = "lblBankStatementData";
			this.lblBankStatementData.Size = new System.Drawing.Size(494, 13);
			this.lblBankStatementData.TabIndex = 217;
			this.lblBankStatementData.Text = "Записи из файла и запланированные для них действия по учёту движений денежных ср" +
    "едств:";
			// 
			// dgvBankStatementData
			// 
			this.dgvBankStatementData.AllowUserToAddRows = false;
			this.dgvBankStatementData.AllowUserToDeleteRows = false;
			this.dgvBankStatementData.AllowUserToResizeColumns = false;
			this.dgvBankStatementData.AllowUserToResizeRows = false;
			this.dgvBankStatementData.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dgvBankStatementData.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this.dgvBankStatementData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
			dataGridViewCellStyle2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(230)))), ((int)(((byte)(230)))), ((int)(((byte)(230)))));
			dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dgvBankStatementData.DefaultCellStyle = dataGridViewCellStyle2;
			this.dgvBankStatementData.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvBankStatementData.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
			this.dgvBankStatementData.EnableHeadersVisualStyles = false;
			this.dgvBankStatementData.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(200)))), ((int)(((byte)(200)))), ((int)(((byte)(200)))));
			this.dgvBankStatementData.Location = new System.Drawing.Point(0, 0);
			this.dgvBankStatementData.Margin = new System.Windows.Forms.Padding(0);
			this.dgvBankStatementData.MultiSelect = false;
			this.dgvBankStatementData.Name = "dgvBankStatementData";
			this.dgvBankStatementData.ReadOnly = true;
			dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.ControlLight;
			dataGridViewCellStyle3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.ControlLight;
			dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dgvBankStatementData.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
			this.dgvBankStatementData.RowHeadersVisible = false;
			this.dgvBankStatementData.RowHeadersWidth = 23;
			this.dgvBankStatementData.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
			this.dgvBankStatementData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvBankStatementData.ShowEditingIcon = false;
			this.dgvBankStatementData.Size = new System.Drawing.Size(962, 497);
			this.dgvBankStatementData.TabIndex = 218;
			this.dgvBankStatementData.TabStop = false;
			this.dgvBankStatementData.VirtualMode = true;
			this.dgvBankStatementData.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvBankStatementData_CellDoubleClick);
			// 
			// applyButton
			// 
			this.applyButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.applyButton.Enabled = false;
			this.applyButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.applyButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.applyButton.Location = new System.Drawing.Point(685, 0);
			this.applyButton.Margin = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.applyButton.Name = "btnOK";
			this.applyButton.Size = new System.Drawing.Size(171, 24);
			this.applyButton.TabIndex = 6;
			this.applyButton.Text = "Выполнить учёт операций";
			this.applyButton.UseVisualStyleBackColor = false;
			this.applyButton.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cancelButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.cancelButton.Location = new System.Drawing.Point(866, 0);
			this.cancelButton.Margin = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.cancelButton.Name = "btnCancel";
			this.cancelButton.Size = new System.Drawing.Size(96, 24);
			this.cancelButton.TabIndex = 7;
			this.cancelButton.Text = "Отмена";
			// 
			// showDetailsButton
			// 
			this.showDetailsButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.showDetailsButton.Enabled = false;
			this.showDetailsButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.showDetailsButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.showDetailsButton.Location = new System.Drawing.Point(700, 0);
			this.showDetailsButton.Margin = new System.Windows.Forms.Padding(0);
			this.showDetailsButton.Name = "btnShowDetails";
			this.showDetailsButton.Size = new System.Drawing.Size(262, 24);
			this.showDetailsButton.TabIndex = 3;
			this.showDetailsButton.Text = "Показать детали учёта выбранной записи";
			this.showDetailsButton.Click += new System.EventHandler(this.btnShowDetails_Click);
			// 
			// openFileDialog
			// 
			this.openFileDialog.DefaultExt = "txt";
			this.openFileDialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*";
			this.openFileDialog.RestoreDirectory = true;
			this.openFileDialog.Title = "Выбрать файл для загрузки";
			// 
			// btnSelectPath
			// 
			this.btnSelectPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnSelectPath.BackColor = System.Drawing.Color.Transparent;
			this.btnSelectPath.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray;
			this.btnSelectPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnSelectPath.Location = new System.Drawing.Point(937, 30);
			this.btnSelectPath.Margin = new System.Windows.Forms.Padding(0);
			this.btnSelectPath.Name = "btnSelectPath";
			this.btnSelectPath.Size = new System.Drawing.Size(25, 21);
			this.btnSelectPath.TabIndex = 2;
			this.btnSelectPath.UseVisualStyleBackColor = false;
			this.btnSelectPath.Click += new System.EventHandler(this.btnSelectPath_Click);
			// 
			// lblLoadedOperations
			// 
			this.lblLoadedOperations.AutoSize = true;
			this.lblLoadedOperations.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblLoadedOperations.Location = new System.Drawing.Point(0, 0);
			this.lblLoadedOperations.Margin = new System.Windows.Forms.Padding(0);
			this.lblLoadedOperations.MaximumSize = new System.Drawing.Size(972, 0);
			this.lblLoadedOperations.Name = "lblLoadedOperations";
			this.lblLoadedOperations.Size = new System.Drawing.Size(910, 26);
			this.lblLoadedOperations.TabIndex = 221;
			this.lblLoadedOperations.Text = "Прочитано 99 записей, учтено ранее - 99 записей, будет создано движений средств " +
    "- 99, будет подтверждено расходов - 99, текущих требований - 99, требуют уточне" +
    "ния - 99 записей";
			this.lblLoadedOperations.Visible = false;
			// 
			// detailsFromFirstButton
			// 
			this.detailsFromFirstButton.Enabled = false;
			this.detailsFromFirstButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.detailsFromFirstButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.detailsFromFirstButton.Location = new System.Drawing.Point(223, 3);
			this.detailsFromFirstButton.Margin = new System.Windows.Forms.Padding(0, 3, 10, 0);
			this.detailsFromFirstButton.Name = "btnDetailsFromFirst";
			this.detailsFromFirstButton.Size = new System.Drawing.Size(91, 24);
			this.detailsFromFirstButton.TabIndex = 4;
			this.detailsFromFirstButton.Text = "с первой";
			this.detailsFromFirstButton.Click += new System.EventHandler(this.btnDetailsFromFirst_Click);
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.label1.Location = new System.Drawing.Point(0, 8);
			this.label1.Margin = new System.Windows.Forms.Padding(0, 8, 3, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(220, 13);
			this.label1.TabIndex = 223;
			this.label1.Text = "Показать детали учёта записей, начиная";
			// 
			// pnlLoadingMessage
			// 
			this.pnlLoadingMessage.BackColor = System.Drawing.Color.White;
			this.pnlLoadingMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pnlLoadingMessage.Controls.Add(this.lblLoadingMessage);
			this.pnlLoadingMessage.Location = new System.Drawing.Point(326, 192);
			this.pnlLoadingMessage.Name = "pnlLoadingMessage";
			this.pnlLoadingMessage.Size = new System.Drawing.Size(325, 104);
			this.pnlLoadingMessage.TabIndex = 224;
			this.pnlLoadingMessage.Visible = false;
			// 
			// lblLoadingMessage
			// 
			this.lblLoadingMessage.AutoSize = true;
			this.lblLoadingMessage.Location = new System.Drawing.Point(66, 41);
			this.lblLoadingMessage.Name = "lblLoadingMessage";
			this.lblLoadingMessage.Size = new System.Drawing.Size(196, 13);
			this.lblLoadingMessage.TabIndex = 0;
			this.lblLoadingMessage.Text = "Загружаются банковские выписки...";
			// 
			// txtAccountNumber
			// 
			this.txtAccountNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblFirstRow.SetColumnSpan(this.txtAccountNumber, 2);
			this.txtAccountNumber.Location = new System.Drawing.Point(102, 0);
			this.txtAccountNumber.Margin = new System.Windows.Forms.Padding(3, 0, 0, 10);
			this.txtAccountNumber.Name = "txtAccountNumber";
			this.txtAccountNumber.ReadOnly = true;
			this.txtAccountNumber.Size = new System.Drawing.Size(860, 21);
			this.txtAccountNumber.TabIndex = 225;
			// 
			// tblMain
			// 
			this.tblMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblMain.AutoSize = true;
			this.tblMain.ColumnCount = 1;
			this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblMain.Controls.Add(this.tblFirstRow, 0, 0);
			this.tblMain.Controls.Add(this.tblOperationCounter, 0, 1);
			this.tblMain.Controls.Add(this.tblShowDetails, 0, 2);
			this.tblMain.Controls.Add(this.pnlDataGridOperations, 0, 3);
			this.tblMain.Controls.Add(this.tblSwitchOperation, 0, 4);
			this.tblMain.Controls.Add(this.tblButtons, 0, 5);
			this.tblMain.Location = new System.Drawing.Point(10, 10);
			this.tblMain.Name = "tblMain";
			this.tblMain.RowCount = 6;
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.tblMain.Size = new System.Drawing.Size(962, 682);
			this.tblMain.TabIndex = 226;
			// 
			// tblFirstRow
			// 
			this.tblFirstRow.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblFirstRow.AutoSize = true;
			this.tblFirstRow.ColumnCount = 3;
			this.tblFirstRow.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblFirstRow.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblFirstRow.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
			this.tblFirstRow.Controls.Add(this.lblPath, 0, 1);
			this.tblFirstRow.Controls.Add(this.lblAccount, 0, 0);
			this.tblFirstRow.Controls.Add(this.txtPath, 1, 1);
			this.tblFirstRow.Controls.Add(this.txtAccountNumber, 1, 0);
			this.tblFirstRow.Controls.Add(this.btnSelectPath, 2, 1);
			this.tblFirstRow.Location = new System.Drawing.Point(0, 0);
			this.tblFirstRow.Margin = new System.Windows.Forms.Padding(0, 0, 0, 3);
			this.tblFirstRow.Name = "tblFirstRow";
			this.tblFirstRow.RowCount = 2;
			this.tblFirstRow.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tblFirstRow.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.tblFirstRow.Size = new System.Drawing.Size(962, 60);
			this.tblFirstRow.TabIndex = 0;
			// 
			// tblOperationCounter
			// 
			this.tblOperationCounter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblOperationCounter.AutoSize = true;
			this.tblOperationCounter.ColumnCount = 1;
			this.tblOperationCounter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblOperationCounter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.tblOperationCounter.Controls.Add(this.lblLoadedOperations, 0, 0);
			this.tblOperationCounter.Location = new System.Drawing.Point(0, 63);
			this.tblOperationCounter.Margin = new System.Windows.Forms.Padding(0, 0, 0, 3);
			this.tblOperationCounter.Name = "tblOperationCounter";
			this.tblOperationCounter.RowCount = 1;
			this.tblOperationCounter.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblOperationCounter.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
			this.tblOperationCounter.Size = new System.Drawing.Size(962, 26);
			this.tblOperationCounter.TabIndex = 2;
			// 
			// tblShowDetails
			// 
			this.tblShowDetails.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblShowDetails.AutoSize = true;
			this.tblShowDetails.ColumnCount = 3;
			this.tblShowDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblShowDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblShowDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblShowDetails.Controls.Add(this.lblBankStatementData, 0, 0);
			this.tblShowDetails.Controls.Add(this.showDetailsButton, 2, 0);
			this.tblShowDetails.Location = new System.Drawing.Point(0, 92);
			this.tblShowDetails.Margin = new System.Windows.Forms.Padding(0, 0, 0, 3);
			this.tblShowDetails.Name = "tblShowDetails";
			this.tblShowDetails.RowCount = 1;
			this.tblShowDetails.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblShowDetails.Size = new System.Drawing.Size(962, 24);
			this.tblShowDetails.TabIndex = 3;
			// 
			// pnlDataGridOperations
			// 
			this.pnlDataGridOperations.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlDataGridOperations.Controls.Add(this.pnlLoadingMessage);
			this.pnlDataGridOperations.Controls.Add(this.dgvBankStatementData);
			this.pnlDataGridOperations.Location = new System.Drawing.Point(0, 119);
			this.pnlDataGridOperations.Margin = new System.Windows.Forms.Padding(0, 0, 0, 3);
			this.pnlDataGridOperations.Name = "pnlDataGridOperations";
			this.pnlDataGridOperations.Size = new System.Drawing.Size(962, 497);
			this.pnlDataGridOperations.TabIndex = 4;
			// 
			// tblSwitchOperation
			// 
			this.tblSwitchOperation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblSwitchOperation.AutoSize = true;
			this.tblSwitchOperation.ColumnCount = 4;
			this.tblSwitchOperation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblSwitchOperation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblSwitchOperation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblSwitchOperation.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblSwitchOperation.Controls.Add(this.label1, 0, 0);
			this.tblSwitchOperation.Controls.Add(this.detailsFromFirstButton, 1, 0);
			this.tblSwitchOperation.Controls.Add(this.buttonOpenSkbExtracts, 2, 0);
			this.tblSwitchOperation.Location = new System.Drawing.Point(0, 619);
			this.tblSwitchOperation.Margin = new System.Windows.Forms.Padding(0, 0, 0, 10);
			this.tblSwitchOperation.Name = "tblSwitchOperation";
			this.tblSwitchOperation.RowCount = 1;
			this.tblSwitchOperation.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblSwitchOperation.Size = new System.Drawing.Size(962, 29);
			this.tblSwitchOperation.TabIndex = 5;
			// 
			// buttonOpenSkbExtracts
			// 
			this.buttonOpenSkbExtracts.ForeColor = System.Drawing.SystemColors.Highlight;
			this.buttonOpenSkbExtracts.Location = new System.Drawing.Point(327, 3);
			this.buttonOpenSkbExtracts.Name = "buttonOpenSkbExtracts";
			this.buttonOpenSkbExtracts.Size = new System.Drawing.Size(286, 23);
			this.buttonOpenSkbExtracts.TabIndex = 224;
			this.buttonOpenSkbExtracts.Text = "Открыть Запросы выписок по счетам Совкомбанка";
			this.buttonOpenSkbExtracts.UseVisualStyleBackColor = true;
			this.buttonOpenSkbExtracts.Visible = false;
			this.buttonOpenSkbExtracts.Click += new System.EventHandler(this.buttonOpenSkbExtracts_Click);
			// 
			// tblButtons
			// 
			this.tblButtons.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.tblButtons.AutoSize = true;
			this.tblButtons.ColumnCount = 4;
			this.tblButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tblButtons.Controls.Add(this.cancelButton, 3, 0);
			this.tblButtons.Controls.Add(this.applyButton, 2, 0);
			this.tblButtons.Controls.Add(this.buttonProcessGoNext, 1, 0);
			this.tblButtons.Controls.Add(this.checkBoxProcessed, 0, 0);
			this.tblButtons.Location = new System.Drawing.Point(0, 658);
			this.tblButtons.Margin = new System.Windows.Forms.Padding(0);
			this.tblButtons.Name = "tblButtons";
			this.tblButtons.RowCount = 1;
			this.tblButtons.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblButtons.Size = new System.Drawing.Size(962, 24);
			this.tblButtons.TabIndex = 6;
			// 
			// buttonProcessGoNext
			// 
			this.buttonProcessGoNext.Location = new System.Drawing.Point(346, 0);
			this.buttonProcessGoNext.Margin = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.buttonProcessGoNext.Name = "buttonProcessGoNext";
			this.buttonProcessGoNext.Size = new System.Drawing.Size(329, 23);
			this.buttonProcessGoNext.TabIndex = 8;
			this.buttonProcessGoNext.Text = "Выполнить учёт операций и перейти к следующей выписке";
			this.buttonProcessGoNext.UseVisualStyleBackColor = true;
			this.buttonProcessGoNext.Visible = false;
			this.buttonProcessGoNext.Click += new System.EventHandler(this.buttonProcessGoNext_Click);
			// 
			// checkBoxProcessed
			// 
			this.checkBoxProcessed.AutoSize = true;
			this.checkBoxProcessed.Location = new System.Drawing.Point(3, 3);
			this.checkBoxProcessed.Name = "checkBoxProcessed";
			this.checkBoxProcessed.Size = new System.Drawing.Size(219, 17);
			this.checkBoxProcessed.TabIndex = 9;
			this.checkBoxProcessed.Text = "отметить выписку как обработанную";
			this.checkBoxProcessed.UseVisualStyleBackColor = true;
			this.checkBoxProcessed.Visible = false;
			// 
			// FormLoadingBankStatement
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(984, 700);
			this.Controls.Add(this.tblMain);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(803, 600);
			this.Name = "FormLoadingBankStatement";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Учёт записей из файла выписки из банка";
			this.Load += new System.EventHandler(this.FormLoadingBankStatement_Load);
			this.Shown += new System.EventHandler(this.FormLoadingBankStatement_Shown);
			((System.ComponentModel.ISupportInitialize)(this.dgvBankStatementData)).EndInit();
			this.pnlLoadingMessage.ResumeLayout(false);
			this.pnlLoadingMessage.PerformLayout();
			this.tblMain.ResumeLayout(false);
			this.tblMain.PerformLayout();
			this.tblFirstRow.ResumeLayout(false);
			this.tblFirstRow.PerformLayout();
			this.tblOperationCounter.ResumeLayout(false);
			this.tblOperationCounter.PerformLayout();
			this.tblShowDetails.ResumeLayout(false);
			this.tblShowDetails.PerformLayout();
			this.pnlDataGridOperations.ResumeLayout(false);
			this.tblSwitchOperation.ResumeLayout(false);
			this.tblSwitchOperation.PerformLayout();
			this.tblButtons.ResumeLayout(false);
			this.tblButtons.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label lblAccount;
		private System.Windows.Forms.Label lblPath;
		private System.Windows.Forms.TextBox txtPath;
		private System.Windows.Forms.Label lblBankStatementData;
		private System.Windows.Forms.DataGridView dgvBankStatementData;
		internal System.Windows.Forms.Button applyButton;
		internal System.Windows.Forms.Button cancelButton;
		internal System.Windows.Forms.Button showDetailsButton;
		internal System.Windows.Forms.OpenFileDialog openFileDialog;
		private System.Windows.Forms.Button btnSelectPath;
		private System.Windows.Forms.Label lblLoadedOperations;
		internal System.Windows.Forms.Button detailsFromFirstButton;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Panel pnlLoadingMessage;
		private System.Windows.Forms.Label lblLoadingMessage;
		private System.Windows.Forms.TextBox txtAccountNumber;
		private System.Windows.Forms.TableLayoutPanel tblMain;
		private System.Windows.Forms.TableLayoutPanel tblFirstRow;
		private System.Windows.Forms.TableLayoutPanel tblOperationCounter;
		private System.Windows.Forms.TableLayoutPanel tblShowDetails;
		private System.Windows.Forms.Panel pnlDataGridOperations;
		private System.Windows.Forms.TableLayoutPanel tblSwitchOperation;
		private System.Windows.Forms.TableLayoutPanel tblButtons;
		private System.Windows.Forms.Button buttonOpenSkbExtracts;
		public System.Windows.Forms.CheckBox checkBoxProcessed;
		private System.Windows.Forms.Button buttonProcessGoNext;

	}
}
#pragma warning restore
