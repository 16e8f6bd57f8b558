namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    using System.Drawing;
    using System.Windows.Forms;

    internal partial class OutcomeOperationView
    {
        private System.ComponentModel.IContainer components = null;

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
            this.gbOperationDetails = new BorderedGroupBox();
            this.tblDetails = new TableLayoutPanel();
            this.txtNote = new TextBox();
            this.tblContactRad = new TableLayoutPanel();
            this.lblDetailsContactEnd = new Label();
            this.radInDatabase = new RadioButton();
            this.radDetailsNewContact = new RadioButton();
            this.lblDetailContactBegin = new Label();
            this.lnkDetailsContact = new LinkLabel();
            this.lblDetailsContact = new Label();
            this.lblNote = new Label();
            this.lblPaymentBasing = new Label();
            this.lblPaymentBasingValue = new Label();
            this.ucSubCategory = new OBVEVO.UIBase.Lookup.ListLookup.UCListLookup();
            this.lblSubCategory = new Label();
            this.cmbCategory = new ComboBox();
            this.lblCategory = new Label();
            this.tblInProcedure = new TableLayoutPanel();
            this.lblShowOutcomeInReportHint = new Label();
            this.cbIsOutcomeOnProcedure = new CheckBox();
            this.flpClaims = new FlowLayoutPanel();
            this.tblAddClaim = new TableLayoutPanel();
            this.cbDontOpenCurClaimCreateDialog = new CheckBox();
            this.lblAddOutcomeInCurClaims = new Label();
            this.cmbCurClaimsQueue = new ComboBox();
            this.lnkShowClaim = new LinkLabel();
            this.pvContact = new Label();
            this.gbOperationAfterConfirm = new BorderedGroupBox();
            this.tblOpAction = new TableLayoutPanel();
            this.lblPartialOutcomeSumInfo = new Label();
            this.radAddOperation = new RadioButton();
            this.radIgnoreOperation = new RadioButton();
            this.radConfirmOperation = new RadioButton();
            this.cmbConnectedOperation = new ComboBox();
            this.radConnectCurClaim = new RadioButton();
            this.lblPartialPaidInfo = new Label();
            this.gbBankStatementInfo = new BorderedGroupBox();
            this.tblBankStatementInfo = new TableLayoutPanel();
            this.txtDatePaid = new TextBox();
            this.lblDocumentNumber = new Label();
            this.txtDocumentNumber = new TextBox();
            this.lblDocumentFromDate = new Label();
            this.txtDocumentFromDate = new TextBox();
            this.lblINN = new Label();
            this.txtINN = new TextBox();
            this.txtPaymentPurpose = new TextBox();
            this.lblAccountTransactionSum = new Label();
            this.txtContact = new TextBox();
            this.lblPaymentPurpose = new Label();
            this.txtDocumentName = new TextBox();
            this.lblDocumentName = new Label();
            this.lblContact = new Label();
            this.tblSum = new TableLayoutPanel();
            this.txtAccountTransactionSum = new TextBox();
            this.lblAccountTransactionSumRub = new Label();
            this.lblDatePaid = new Label();
            this.tblMain = new TableLayoutPanel();
            this.gbOperationDetails.SuspendLayout();
            this.tblDetails.SuspendLayout();
            this.tblContactRad.SuspendLayout();
            this.tblInProcedure.SuspendLayout();
            this.flpClaims.SuspendLayout();
            this.tblAddClaim.SuspendLayout();
            this.gbOperationAfterConfirm.SuspendLayout();
            this.tblOpAction.SuspendLayout();
            this.gbBankStatementInfo.SuspendLayout();
            this.tblBankStatementInfo.SuspendLayout();
            this.tblSum.SuspendLayout();
            this.tblMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbOperationDetails
            // 
            this.gbOperationDetails.AutoSize = true;
            this.gbOperationDetails.BorderColor = Color.Black;
            this.gbOperationDetails.Controls.Add(this.tblDetails);
            this.gbOperationDetails.Dock = DockStyle.Fill;
            this.gbOperationDetails.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.gbOperationDetails.Location = new Point(3, 282);
            this.gbOperationDetails.Name = "gbOperationDetails";
            this.gbOperationDetails.Size = new Size(706, 229);
            this.gbOperationDetails.TabIndex = 15;
            this.gbOperationDetails.TabStop = false;
            this.gbOperationDetails.Text = "Детали регистрации расхода";
            // 
            // tblDetails
            // 
            this.tblDetails.AutoSize = true;
            this.tblDetails.ColumnCount = 2;
            this.tblDetails.ColumnStyles.Add(new ColumnStyle());
            this.tblDetails.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tblDetails.Controls.Add(this.txtNote, 1, 5);
            this.tblDetails.Controls.Add(this.tblContactRad, 1, 0);
            this.tblDetails.Controls.Add(this.lnkDetailsContact, 1, 1);
            this.tblDetails.Controls.Add(this.lblDetailsContact, 0, 0);
            this.tblDetails.Controls.Add(this.lblNote, 0, 5);
            this.tblDetails.Controls.Add(this.lblPaymentBasing, 0, 4);
            this.tblDetails.Controls.Add(this.lblPaymentBasingValue, 1, 4);
            this.tblDetails.Controls.Add(this.ucSubCategory, 1, 3);
            this.tblDetails.Controls.Add(this.lblSubCategory, 0, 3);
            this.tblDetails.Controls.Add(this.cmbCategory, 1, 2);
            this.tblDetails.Controls.Add(this.lblCategory, 0, 2);
            this.tblDetails.Controls.Add(this.tblInProcedure, 0, 6);
            this.tblDetails.Controls.Add(this.flpClaims, 0, 7);
            this.tblDetails.Controls.Add(this.pvContact, 0, 1);
            this.tblDetails.Dock = DockStyle.Fill;
            this.tblDetails.Location = new Point(3, 17);
            this.tblDetails.Name = "tblDetails";
            this.tblDetails.RowCount = 8;
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle());
            this.tblDetails.RowStyles.Add(new RowStyle(SizeType.Absolute, 0F));
            this.tblDetails.Size = new Size(700, 209);
            this.tblDetails.TabIndex = 17;
            // 
            // txtNote
            // 
            this.txtNote.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtNote.Location = new Point(140, 114);
            this.txtNote.Name = "txtNote";
            this.txtNote.Size = new Size(557, 21);
            this.txtNote.TabIndex = 7;
            // 
            // tblContactRad
            // 
            this.tblContactRad.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.tblContactRad.AutoSize = true;
            this.tblContactRad.ColumnCount = 4;
            this.tblContactRad.ColumnStyles.Add(new ColumnStyle());
            this.tblContactRad.ColumnStyles.Add(new ColumnStyle());
            this.tblContactRad.ColumnStyles.Add(new ColumnStyle());
            this.tblContactRad.ColumnStyles.Add(new ColumnStyle());
            this.tblContactRad.Controls.Add(this.lblDetailsContactEnd, 3, 0);
            this.tblContactRad.Controls.Add(this.radInDatabase, 1, 0);
            this.tblContactRad.Controls.Add(this.radDetailsNewContact, 2, 0);
            this.tblContactRad.Controls.Add(this.lblDetailContactBegin, 0, 0);
            this.tblContactRad.Location = new Point(137, 0);
            this.tblContactRad.Margin = new Padding(0);
            this.tblContactRad.Name = "tblContactRad";
            this.tblContactRad.RowCount = 1;
            this.tblContactRad.RowStyles.Add(new RowStyle());
            this.tblContactRad.Size = new Size(563, 23);
            this.tblContactRad.TabIndex = 18;
            // 
            // lblDetailsContactEnd
            // 
            this.lblDetailsContactEnd.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblDetailsContactEnd.AutoSize = true;
            this.lblDetailsContactEnd.Location = new Point(372, 0);
            this.lblDetailsContactEnd.Margin = new Padding(0, 0, 3, 0);
            this.lblDetailsContactEnd.Name = "lblDetailsContactEnd";
            this.lblDetailsContactEnd.Size = new Size(11, 23);
            this.lblDetailsContactEnd.TabIndex = 3;
            this.lblDetailsContactEnd.Text = ")";
            this.lblDetailsContactEnd.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // radInDatabase
            // 
            this.radInDatabase.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.radInDatabase.AutoSize = true;
            this.radInDatabase.Checked = true;
            this.radInDatabase.Enabled = false;
            this.radInDatabase.Font = new Font("Tahoma", 8.25F, FontStyle.Underline, GraphicsUnit.Point, ((byte)(204)));
            this.radInDatabase.Location = new Point(14, 3);
            this.radInDatabase.Margin = new Padding(0, 3, 3, 3);
            this.radInDatabase.Name = "radInDatabase";
            this.radInDatabase.Size = new Size(171, 17);
            this.radInDatabase.TabIndex = 1;
            this.radInDatabase.TabStop = true;
            this.radInDatabase.Text = "Уже зарегистрирован в базе";
            this.radInDatabase.UseVisualStyleBackColor = true;
            // 
            // radDetailsNewContact
            // 
            this.radDetailsNewContact.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.radDetailsNewContact.AutoSize = true;
            this.radDetailsNewContact.Enabled = false;
            this.radDetailsNewContact.Location = new Point(191, 3);
            this.radDetailsNewContact.Margin = new Padding(3, 3, 0, 3);
            this.radDetailsNewContact.Name = "radDetailsNewContact";
            this.radDetailsNewContact.Size = new Size(181, 17);
            this.radDetailsNewContact.TabIndex = 2;
            this.radDetailsNewContact.Text = "Будет зарегистрирован в базе";
            this.radDetailsNewContact.UseVisualStyleBackColor = true;
            // 
            // lblDetailContactBegin
            // 
            this.lblDetailContactBegin.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblDetailContactBegin.AutoSize = true;
            this.lblDetailContactBegin.Location = new Point(3, 0);
            this.lblDetailContactBegin.Margin = new Padding(3, 0, 0, 0);
            this.lblDetailContactBegin.Name = "lblDetailContactBegin";
            this.lblDetailContactBegin.Size = new Size(11, 23);
            this.lblDetailContactBegin.TabIndex = 4;
            this.lblDetailContactBegin.Text = "(";
            this.lblDetailContactBegin.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lnkDetailsContact
            // 
            this.lnkDetailsContact.AutoSize = true;
            this.lnkDetailsContact.Location = new Point(137, 23);
            this.lnkDetailsContact.Margin = new Padding(0, 0, 3, 0);
            this.lnkDetailsContact.Name = "linkDetailsContact";
            this.lnkDetailsContact.Size = new Size(139, 13);
            this.lnkDetailsContact.TabIndex = 4;
            this.lnkDetailsContact.TabStop = true;
            this.lnkDetailsContact.Text = "Выбрать из контрагентов";
            // 
            // lblDetailsContact
            // 
            this.lblDetailsContact.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblDetailsContact.AutoSize = true;
            this.lblDetailsContact.Location = new Point(3, 0);
            this.lblDetailsContact.Name = "lblDetailsContact";
            this.lblDetailsContact.Size = new Size(131, 23);
            this.lblDetailsContact.TabIndex = 0;
            this.lblDetailsContact.Text = "Контрагент-получатель";
            this.lblDetailsContact.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblNote
            // 
            this.lblNote.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblNote.AutoSize = true;
            this.lblNote.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblNote.Location = new Point(3, 111);
            this.lblNote.Name = "lblNote";
            this.lblNote.Size = new Size(72, 27);
            this.lblNote.TabIndex = 0;
            this.lblNote.Text = "Примечание:";
            this.lblNote.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblPaymentBasing
            // 
            this.lblPaymentBasing.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblPaymentBasing.AutoSize = true;
            this.lblPaymentBasing.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblPaymentBasing.Location = new Point(3, 93);
            this.lblPaymentBasing.Name = "lblPaymentBasing";
            this.lblPaymentBasing.Size = new Size(125, 18);
            this.lblPaymentBasing.TabIndex = 0;
            this.lblPaymentBasing.Text = "Обоснование платежа:";
            this.lblPaymentBasing.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblPaymentBasingValue
            // 
            this.lblPaymentBasingValue.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblPaymentBasingValue.AutoEllipsis = true;
            this.lblPaymentBasingValue.AutoSize = true;
            this.lblPaymentBasingValue.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblPaymentBasingValue.ForeColor = Color.Black;
            this.lblPaymentBasingValue.Location = new Point(140, 93);
            this.lblPaymentBasingValue.Name = "lblPaymentBasingValue";
            this.lblPaymentBasingValue.Size = new Size(129, 18);
            this.lblPaymentBasingValue.TabIndex = 1;
            this.lblPaymentBasingValue.TabStop = true;
            this.lblPaymentBasingValue.Text = "[Обоснование платежа]";
            this.lblPaymentBasingValue.TextAlign = ContentAlignment.MiddleLeft;
            this.lblPaymentBasingValue.UseCompatibleTextRendering = true;
            // 
            // ucSubCategory
            // 
            this.ucSubCategory.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.ucSubCategory.BackColor = Color.White;
            this.ucSubCategory.Location = new Point(140, 69);
            this.ucSubCategory.Name = "cmbSubCategory";
            this.ucSubCategory.Size = new Size(557, 21);
            this.ucSubCategory.TabIndex = 6;
            // 
            // lblSubCategory
            // 
            this.lblSubCategory.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblSubCategory.AutoSize = true;
            this.lblSubCategory.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblSubCategory.Location = new Point(3, 66);
            this.lblSubCategory.Name = "lblSubCategory";
            this.lblSubCategory.Size = new Size(82, 27);
            this.lblSubCategory.TabIndex = 0;
            this.lblSubCategory.Text = "Цель расхода:";
            this.lblSubCategory.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // cmbCategory
            // 
            this.cmbCategory.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cmbCategory.BackColor = Color.White;
            this.cmbCategory.Location = new Point(140, 42);
            this.cmbCategory.Name = "cmbCategory";
            this.cmbCategory.Size = new Size(557, 21);
            this.cmbCategory.TabIndex = 5;
            // 
            // lblCategory
            // 
            this.lblCategory.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblCategory.AutoSize = true;
            this.lblCategory.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblCategory.Location = new Point(3, 39);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new Size(75, 27);
            this.lblCategory.TabIndex = 0;
            this.lblCategory.Text = "Вид расхода:";
            this.lblCategory.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tblInProcedure
            // 
            this.tblInProcedure.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tblInProcedure.AutoSize = true;
            this.tblInProcedure.ColumnCount = 2;
            this.tblDetails.SetColumnSpan(this.tblInProcedure, 2);
            this.tblInProcedure.ColumnStyles.Add(new ColumnStyle());
            this.tblInProcedure.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tblInProcedure.Controls.Add(this.lblShowOutcomeInReportHint, 1, 0);
            this.tblInProcedure.Controls.Add(this.cbIsOutcomeOnProcedure, 0, 0);
            this.tblInProcedure.Location = new Point(0, 138);
            this.tblInProcedure.Margin = new Padding(0);
            this.tblInProcedure.Name = "tblInProcedure";
            this.tblInProcedure.RowCount = 1;
            this.tblInProcedure.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tblInProcedure.Size = new Size(700, 23);
            this.tblInProcedure.TabIndex = 18;
            // 
            // lblShowOutcomeInReportHint
            // 
            this.lblShowOutcomeInReportHint.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblShowOutcomeInReportHint.AutoSize = true;
            this.lblShowOutcomeInReportHint.Enabled = false;
            this.lblShowOutcomeInReportHint.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblShowOutcomeInReportHint.ForeColor = Color.Gray;
            this.lblShowOutcomeInReportHint.Location = new Point(228, 0);
            this.lblShowOutcomeInReportHint.Name = "lblShowOutcomeInReportHint";
            this.lblShowOutcomeInReportHint.Size = new Size(169, 23);
            this.lblShowOutcomeInReportHint.TabIndex = 1;
            this.lblShowOutcomeInReportHint.Text = "(отражать расход в отчете АУ)";
            this.lblShowOutcomeInReportHint.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // cbIsOutcomeOnProcedure
            // 
            this.cbIsOutcomeOnProcedure.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.cbIsOutcomeOnProcedure.AutoSize = true;
            this.cbIsOutcomeOnProcedure.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.cbIsOutcomeOnProcedure.Location = new Point(6, 3);
            this.cbIsOutcomeOnProcedure.Margin = new Padding(6, 3, 3, 3);
            this.cbIsOutcomeOnProcedure.Name = "cbIsOutcomeOnProcedure";
            this.cbIsOutcomeOnProcedure.Size = new Size(216, 17);
            this.cbIsOutcomeOnProcedure.TabIndex = 8;
            this.cbIsOutcomeOnProcedure.Text = "Учитывать как расход на процедуру";
            this.cbIsOutcomeOnProcedure.UseVisualStyleBackColor = true;
            // 
            // flpClaims
            // 
            this.flpClaims.AutoSize = true;
            this.tblDetails.SetColumnSpan(this.flpClaims, 2);
            this.flpClaims.Controls.Add(this.tblAddClaim);
            this.flpClaims.Controls.Add(this.lnkShowClaim);
            this.flpClaims.Dock = DockStyle.Fill;
            this.flpClaims.FlowDirection = FlowDirection.TopDown;
            this.flpClaims.Location = new Point(0, 161);
            this.flpClaims.Margin = new Padding(0);
            this.flpClaims.Name = "flpClaims";
            this.flpClaims.Size = new Size(700, 48);
            this.flpClaims.TabIndex = 18;
            // 
            // tblAddClaim
            // 
            this.tblAddClaim.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tblAddClaim.AutoSize = true;
            this.tblAddClaim.ColumnCount = 3;
            this.tblAddClaim.ColumnStyles.Add(new ColumnStyle());
            this.tblAddClaim.ColumnStyles.Add(new ColumnStyle());
            this.tblAddClaim.ColumnStyles.Add(new ColumnStyle());
            this.tblAddClaim.Controls.Add(this.cbDontOpenCurClaimCreateDialog, 2, 0);
            this.tblAddClaim.Controls.Add(this.lblAddOutcomeInCurClaims, 0, 0);
            this.tblAddClaim.Controls.Add(this.cmbCurClaimsQueue, 1, 0);
            this.tblAddClaim.Location = new Point(0, 0);
            this.tblAddClaim.Margin = new Padding(0);
            this.tblAddClaim.Name = "tblAddClaim";
            this.tblAddClaim.RowCount = 1;
            this.tblAddClaim.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tblAddClaim.Size = new Size(690, 27);
            this.tblAddClaim.TabIndex = 0;
            // 
            // cbDontOpenCurClaimCreateDialog
            // 
            this.cbDontOpenCurClaimCreateDialog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.cbDontOpenCurClaimCreateDialog.AutoSize = true;
            this.cbDontOpenCurClaimCreateDialog.Checked = true;
            this.cbDontOpenCurClaimCreateDialog.CheckState = CheckState.Checked;
            this.cbDontOpenCurClaimCreateDialog.Enabled = false;
            this.cbDontOpenCurClaimCreateDialog.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.cbDontOpenCurClaimCreateDialog.Location = new Point(426, 3);
            this.cbDontOpenCurClaimCreateDialog.Name = "cbDontOpenCurClaimCreateDialog";
            this.cbDontOpenCurClaimCreateDialog.Size = new Size(261, 21);
            this.cbDontOpenCurClaimCreateDialog.TabIndex = 9;
            this.cbDontOpenCurClaimCreateDialog.TabStop = false;
            this.cbDontOpenCurClaimCreateDialog.Text = "без открытия окна создания тек. требования";
            this.cbDontOpenCurClaimCreateDialog.UseVisualStyleBackColor = true;
            // 
            // lblAddOutcomeInCurClaims
            // 
            this.lblAddOutcomeInCurClaims.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblAddOutcomeInCurClaims.AutoSize = true;
            this.lblAddOutcomeInCurClaims.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblAddOutcomeInCurClaims.Location = new Point(3, 0);
            this.lblAddOutcomeInCurClaims.Name = "lblAddOutcomeInCurClaims";
            this.lblAddOutcomeInCurClaims.Size = new Size(258, 27);
            this.lblAddOutcomeInCurClaims.TabIndex = 0;
            this.lblAddOutcomeInCurClaims.Text = "Добавить расход в реестр текущих требований:";
            this.lblAddOutcomeInCurClaims.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // cmbCurClaimsQueue
            // 
            this.cmbCurClaimsQueue.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbCurClaimsQueue.DropDownWidth = 525;
            this.cmbCurClaimsQueue.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.cmbCurClaimsQueue.FormattingEnabled = true;
            this.cmbCurClaimsQueue.Location = new Point(267, 3);
            this.cmbCurClaimsQueue.Name = "cmbCurClaimsQueue";
            this.cmbCurClaimsQueue.Size = new Size(153, 21);
            this.cmbCurClaimsQueue.TabIndex = 9;
            // 
            // lnkShowClaim
            // 
            this.lnkShowClaim.AutoSize = true;
            this.lnkShowClaim.Location = new Point(3, 27);
            this.lnkShowClaim.Name = "lnkShowClaim";
            this.lnkShowClaim.Size = new Size(172, 13);
            this.lnkShowClaim.TabIndex = 11;
            this.lnkShowClaim.TabStop = true;
            this.lnkShowClaim.Text = "Связанное текущее требование";
            // 
            // pvContact
            // 
            this.pvContact.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.pvContact.AutoSize = true;
            this.pvContact.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.pvContact.ForeColor = Color.Lime;
            this.pvContact.Location = new Point(124, 23);
            this.pvContact.Margin = new Padding(3, 0, 0, 0);
            this.pvContact.Name = "pvContact";
            this.pvContact.Size = new Size(13, 16);
            this.pvContact.TabIndex = 19;
            this.pvContact.Text = "•";
            // 
            // gbOperationAfterConfirm
            // 
            this.gbOperationAfterConfirm.AutoSize = true;
            this.gbOperationAfterConfirm.BorderColor = Color.Black;
            this.gbOperationAfterConfirm.Controls.Add(this.tblOpAction);
            this.gbOperationAfterConfirm.Dock = DockStyle.Fill;
            this.gbOperationAfterConfirm.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.gbOperationAfterConfirm.Location = new Point(3, 137);
            this.gbOperationAfterConfirm.Name = "gbOperationAfterConfirm";
            this.gbOperationAfterConfirm.Size = new Size(706, 139);
            this.gbOperationAfterConfirm.TabIndex = 14;
            this.gbOperationAfterConfirm.TabStop = false;
            this.gbOperationAfterConfirm.Text = "Произвести следующие действия для записи о денежной операции";
            // 
            // tblOpAction
            // 
            this.tblOpAction.AutoSize = true;
            this.tblOpAction.ColumnCount = 3;
            this.tblOpAction.ColumnStyles.Add(new ColumnStyle());
            this.tblOpAction.ColumnStyles.Add(new ColumnStyle());
            this.tblOpAction.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tblOpAction.Controls.Add(this.lblPartialOutcomeSumInfo, 2, 2);
            this.tblOpAction.Controls.Add(this.radAddOperation, 0, 0);
            this.tblOpAction.Controls.Add(this.radIgnoreOperation, 0, 1);
            this.tblOpAction.Controls.Add(this.radConfirmOperation, 0, 2);
            this.tblOpAction.Controls.Add(this.cmbConnectedOperation, 0, 4);
            this.tblOpAction.Controls.Add(this.radConnectCurClaim, 0, 3);
            this.tblOpAction.Controls.Add(this.lblPartialPaidInfo, 1, 3);
            this.tblOpAction.Dock = DockStyle.Fill;
            this.tblOpAction.Location = new Point(3, 17);
            this.tblOpAction.Margin = new Padding(0);
            this.tblOpAction.Name = "tblOpAction";
            this.tblOpAction.RowCount = 5;
            this.tblOpAction.RowStyles.Add(new RowStyle());
            this.tblOpAction.RowStyles.Add(new RowStyle());
            this.tblOpAction.RowStyles.Add(new RowStyle());
            this.tblOpAction.RowStyles.Add(new RowStyle());
            this.tblOpAction.RowStyles.Add(new RowStyle());
            this.tblOpAction.Size = new Size(700, 119);
            this.tblOpAction.TabIndex = 17;
            // 
            // lblPartialOutcomeSumInfo
            // 
            this.lblPartialOutcomeSumInfo.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblPartialOutcomeSumInfo.AutoEllipsis = true;
            this.lblPartialOutcomeSumInfo.AutoSize = true;
            this.lblPartialOutcomeSumInfo.ForeColor = Color.Red;
            this.lblPartialOutcomeSumInfo.Location = new Point(385, 46);
            this.lblPartialOutcomeSumInfo.Name = "lblPartialOutcomeSumInfo";
            this.lblPartialOutcomeSumInfo.Size = new Size(300, 23);
            this.lblPartialOutcomeSumInfo.TabIndex = 5;
            this.lblPartialOutcomeSumInfo.Text = "Будет подтверждено [часть] руб. из [полная сумма] руб.";
            this.lblPartialOutcomeSumInfo.TextAlign = ContentAlignment.MiddleLeft;
            this.lblPartialOutcomeSumInfo.Visible = false;
            // 
            // radAddOperation
            // 
            this.radAddOperation.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.radAddOperation.AutoSize = true;
            this.tblOpAction.SetColumnSpan(this.radAddOperation, 3);
            this.radAddOperation.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.radAddOperation.Location = new Point(3, 3);
            this.radAddOperation.Name = "radAddOperation";
            this.radAddOperation.Size = new Size(246, 17);
            this.radAddOperation.TabIndex = 1;
            this.radAddOperation.TabStop = true;
            this.radAddOperation.Text = "Зарегистрировать новую запись о расходе";
            this.radAddOperation.UseVisualStyleBackColor = true;
            // 
            // radIgnoreOperation
            // 
            this.radIgnoreOperation.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.radIgnoreOperation.AutoSize = true;
            this.tblOpAction.SetColumnSpan(this.radIgnoreOperation, 3);
            this.radIgnoreOperation.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.radIgnoreOperation.Location = new Point(3, 26);
            this.radIgnoreOperation.Name = "radIgnoreOperation";
            this.radIgnoreOperation.Size = new Size(348, 17);
            this.radIgnoreOperation.TabIndex = 2;
            this.radIgnoreOperation.TabStop = true;
            this.radIgnoreOperation.Text = "Пропустить запись (проигнорировать ее), чтобы учесть позже";
            this.radIgnoreOperation.UseVisualStyleBackColor = true;
            // 
            // radConfirmOperation
            // 
            this.radConfirmOperation.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.radConfirmOperation.AutoSize = true;
            this.tblOpAction.SetColumnSpan(this.radConfirmOperation, 2);
            this.radConfirmOperation.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.radConfirmOperation.Location = new Point(3, 49);
            this.radConfirmOperation.Name = "radConfirmOperation";
            this.radConfirmOperation.Size = new Size(376, 17);
            this.radConfirmOperation.TabIndex = 3;
            this.radConfirmOperation.TabStop = true;
            this.radConfirmOperation.Text = "Связать запись с неподтвержденным расходом (и подтвердить его)";
            this.radConfirmOperation.UseVisualStyleBackColor = true;
            // 
            // cmbConnectedOperation
            // 
            this.cmbConnectedOperation.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tblOpAction.SetColumnSpan(this.cmbConnectedOperation, 3);
            this.cmbConnectedOperation.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cmbConnectedOperation.Location = new Point(3, 95);
            this.cmbConnectedOperation.Name = "cmbConnectedOperation";
            this.cmbConnectedOperation.Size = new Size(694, 21);
            this.cmbConnectedOperation.TabIndex = 4;
            // 
            // radConnectCurClaim
            // 
            this.radConnectCurClaim.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.radConnectCurClaim.AutoSize = true;
            this.radConnectCurClaim.Location = new Point(3, 72);
            this.radConnectCurClaim.Name = "radConnectCurClaim";
            this.radConnectCurClaim.Size = new Size(315, 17);
            this.radConnectCurClaim.TabIndex = 6;
            this.radConnectCurClaim.TabStop = true;
            this.radConnectCurClaim.Text = "Связать запись с текущим требованием (и погасить его)";
            this.radConnectCurClaim.UseVisualStyleBackColor = true;
            // 
            // lblPartialPaidInfo
            // 
            this.lblPartialPaidInfo.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblPartialPaidInfo.AutoSize = true;
            this.tblOpAction.SetColumnSpan(this.lblPartialPaidInfo, 2);
            this.lblPartialPaidInfo.ForeColor = Color.Red;
            this.lblPartialPaidInfo.Location = new Point(324, 69);
            this.lblPartialPaidInfo.Name = "lblPartialPaidInfo";
            this.lblPartialPaidInfo.Size = new Size(273, 23);
            this.lblPartialPaidInfo.TabIndex = 7;
            this.lblPartialPaidInfo.Text = "Будет погашено [часть] руб. из [полная сумма] руб.";
            this.lblPartialPaidInfo.TextAlign = ContentAlignment.MiddleLeft;
            this.lblPartialPaidInfo.Visible = false;
            // 
            // gbBankStatementInfo
            // 
            this.gbBankStatementInfo.AutoSize = true;
            this.gbBankStatementInfo.BorderColor = Color.Black;
            this.gbBankStatementInfo.Controls.Add(this.tblBankStatementInfo);
            this.gbBankStatementInfo.Dock = DockStyle.Fill;
            this.gbBankStatementInfo.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.gbBankStatementInfo.Location = new Point(3, 3);
            this.gbBankStatementInfo.Name = "gbBankStatementInfo";
            this.gbBankStatementInfo.Size = new Size(706, 128);
            this.gbBankStatementInfo.TabIndex = 13;
            this.gbBankStatementInfo.TabStop = false;
            this.gbBankStatementInfo.Text = "Запись о денежной операции из банковской выписки по счету [название счета] [номер счета]";
            // 
            // tblBankStatementInfo
            // 
            this.tblBankStatementInfo.AutoSize = true;
            this.tblBankStatementInfo.ColumnCount = 6;
            this.tblBankStatementInfo.ColumnStyles.Add(new ColumnStyle());
            this.tblBankStatementInfo.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tblBankStatementInfo.ColumnStyles.Add(new ColumnStyle());
            this.tblBankStatementInfo.ColumnStyles.Add(new ColumnStyle());
            this.tblBankStatementInfo.ColumnStyles.Add(new ColumnStyle());
            this.tblBankStatementInfo.ColumnStyles.Add(new ColumnStyle());
            this.tblBankStatementInfo.Controls.Add(this.txtDatePaid, 5, 0);
            this.tblBankStatementInfo.Controls.Add(this.lblDocumentNumber, 2, 1);
            this.tblBankStatementInfo.Controls.Add(this.txtDocumentNumber, 3, 1);
            this.tblBankStatementInfo.Controls.Add(this.lblDocumentFromDate, 4, 1);
            this.tblBankStatementInfo.Controls.Add(this.txtDocumentFromDate, 5, 1);
            this.tblBankStatementInfo.Controls.Add(this.lblINN, 4, 2);
            this.tblBankStatementInfo.Controls.Add(this.txtINN, 5, 2);
            this.tblBankStatementInfo.Controls.Add(this.txtPaymentPurpose, 1, 3);
            this.tblBankStatementInfo.Controls.Add(this.lblAccountTransactionSum, 0, 0);
            this.tblBankStatementInfo.Controls.Add(this.txtContact, 1, 2);
            this.tblBankStatementInfo.Controls.Add(this.lblPaymentPurpose, 0, 3);
            this.tblBankStatementInfo.Controls.Add(this.txtDocumentName, 1, 1);
            this.tblBankStatementInfo.Controls.Add(this.lblDocumentName, 0, 1);
            this.tblBankStatementInfo.Controls.Add(this.lblContact, 0, 2);
            this.tblBankStatementInfo.Controls.Add(this.tblSum, 1, 0);
            this.tblBankStatementInfo.Controls.Add(this.lblDatePaid, 3, 0);
            this.tblBankStatementInfo.Dock = DockStyle.Fill;
            this.tblBankStatementInfo.Location = new Point(3, 17);
            this.tblBankStatementInfo.Margin = new Padding(0);
            this.tblBankStatementInfo.Name = "tblBankStatementInfo";
            this.tblBankStatementInfo.RowCount = 5;
            this.tblBankStatementInfo.RowStyles.Add(new RowStyle());
            this.tblBankStatementInfo.RowStyles.Add(new RowStyle());
            this.tblBankStatementInfo.RowStyles.Add(new RowStyle());
            this.tblBankStatementInfo.RowStyles.Add(new RowStyle());
            this.tblBankStatementInfo.RowStyles.Add(new RowStyle(SizeType.Absolute, 0F));
            this.tblBankStatementInfo.Size = new Size(700, 108);
            this.tblBankStatementInfo.TabIndex = 17;
            // 
            // txtDatePaid
            // 
            this.txtDatePaid.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtDatePaid.Location = new Point(570, 3);
            this.txtDatePaid.Name = "txtDatePaid";
            this.txtDatePaid.ReadOnly = true;
            this.txtDatePaid.Size = new Size(127, 21);
            this.txtDatePaid.TabIndex = 5;
            this.txtDatePaid.TabStop = false;
            // 
            // lblDocumentNumber
            // 
            this.lblDocumentNumber.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.lblDocumentNumber.AutoSize = true;
            this.lblDocumentNumber.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblDocumentNumber.Location = new Point(440, 27);
            this.lblDocumentNumber.Name = "lblDocumentNumber";
            this.lblDocumentNumber.Size = new Size(20, 27);
            this.lblDocumentNumber.TabIndex = 2;
            this.lblDocumentNumber.Text = "№";
            this.lblDocumentNumber.TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtDocumentNumber
            // 
            this.txtDocumentNumber.Location = new Point(466, 30);
            this.txtDocumentNumber.Name = "txtDocumentNumber";
            this.txtDocumentNumber.ReadOnly = true;
            this.txtDocumentNumber.Size = new Size(60, 21);
            this.txtDocumentNumber.TabIndex = 3;
            this.txtDocumentNumber.TabStop = false;
            // 
            // lblDocumentFromDate
            // 
            this.lblDocumentFromDate.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.lblDocumentFromDate.AutoSize = true;
            this.lblDocumentFromDate.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblDocumentFromDate.Location = new Point(545, 27);
            this.lblDocumentFromDate.Name = "lblDocumentFromDate";
            this.lblDocumentFromDate.Size = new Size(19, 27);
            this.lblDocumentFromDate.TabIndex = 4;
            this.lblDocumentFromDate.Text = "от";
            this.lblDocumentFromDate.TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtDocumentFromDate
            // 
            this.txtDocumentFromDate.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtDocumentFromDate.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.txtDocumentFromDate.Location = new Point(570, 30);
            this.txtDocumentFromDate.Name = "txtDocumentFromDate";
            this.txtDocumentFromDate.ReadOnly = true;
            this.txtDocumentFromDate.Size = new Size(127, 21);
            this.txtDocumentFromDate.TabIndex = 5;
            this.txtDocumentFromDate.TabStop = false;
            // 
            // lblINN
            // 
            this.lblINN.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.lblINN.AutoSize = true;
            this.lblINN.Location = new Point(532, 54);
            this.lblINN.Name = "lblINN";
            this.lblINN.Size = new Size(32, 27);
            this.lblINN.TabIndex = 2;
            this.lblINN.Text = "ИНН:";
            this.lblINN.TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtINN
            // 
            this.txtINN.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtINN.Location = new Point(570, 57);
            this.txtINN.Name = "txtINN";
            this.txtINN.ReadOnly = true;
            this.txtINN.Size = new Size(127, 21);
            this.txtINN.TabIndex = 3;
            this.txtINN.TabStop = false;
            // 
            // txtPaymentPurpose
            // 
            this.txtPaymentPurpose.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tblBankStatementInfo.SetColumnSpan(this.txtPaymentPurpose, 5);
            this.txtPaymentPurpose.Location = new Point(131, 84);
            this.txtPaymentPurpose.Name = "txtPaymentPurpose";
            this.txtPaymentPurpose.ReadOnly = true;
            this.txtPaymentPurpose.Size = new Size(566, 21);
            this.txtPaymentPurpose.TabIndex = 1;
            this.txtPaymentPurpose.TabStop = false;
            // 
            // lblAccountTransactionSum
            // 
            this.lblAccountTransactionSum.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblAccountTransactionSum.AutoSize = true;
            this.lblAccountTransactionSum.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblAccountTransactionSum.Location = new Point(3, 0);
            this.lblAccountTransactionSum.Name = "lblAccountTransactionSum";
            this.lblAccountTransactionSum.Size = new Size(89, 27);
            this.lblAccountTransactionSum.TabIndex = 1;
            this.lblAccountTransactionSum.Text = "Сумма платежа:";
            this.lblAccountTransactionSum.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // txtContact
            // 
            this.txtContact.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tblBankStatementInfo.SetColumnSpan(this.txtContact, 3);
            this.txtContact.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.txtContact.Location = new Point(131, 57);
            this.txtContact.Name = "txtContact";
            this.txtContact.ReadOnly = true;
            this.txtContact.Size = new Size(395, 21);
            this.txtContact.TabIndex = 1;
            this.txtContact.TabStop = false;
            // 
            // lblPaymentPurpose
            // 
            this.lblPaymentPurpose.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblPaymentPurpose.AutoSize = true;
            this.lblPaymentPurpose.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblPaymentPurpose.Location = new Point(3, 81);
            this.lblPaymentPurpose.Name = "lblPaymentPurpose";
            this.lblPaymentPurpose.Size = new Size(118, 27);
            this.lblPaymentPurpose.TabIndex = 0;
            this.lblPaymentPurpose.Text = "Назначение платежа:";
            this.lblPaymentPurpose.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // txtDocumentName
            // 
            this.txtDocumentName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtDocumentName.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.txtDocumentName.Location = new Point(131, 30);
            this.txtDocumentName.Name = "txtDocumentName";
            this.txtDocumentName.ReadOnly = true;
            this.txtDocumentName.Size = new Size(303, 21);
            this.txtDocumentName.TabIndex = 1;
            this.txtDocumentName.TabStop = false;
            // 
            // lblDocumentName
            // 
            this.lblDocumentName.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblDocumentName.AutoSize = true;
            this.lblDocumentName.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblDocumentName.Location = new Point(3, 27);
            this.lblDocumentName.Name = "lblDocumentName";
            this.lblDocumentName.Size = new Size(122, 27);
            this.lblDocumentName.TabIndex = 0;
            this.lblDocumentName.Text = "Платежный документ:";
            this.lblDocumentName.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblContact
            // 
            this.lblContact.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblContact.AutoSize = true;
            this.lblContact.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblContact.Location = new Point(3, 54);
            this.lblContact.Name = "lblContact";
            this.lblContact.Size = new Size(72, 27);
            this.lblContact.TabIndex = 0;
            this.lblContact.Text = "Получатель:";
            this.lblContact.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tblSum
            // 
            this.tblSum.AutoSize = true;
            this.tblSum.ColumnCount = 2;
            this.tblSum.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tblSum.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tblSum.Controls.Add(this.txtAccountTransactionSum, 0, 0);
            this.tblSum.Controls.Add(this.lblAccountTransactionSumRub, 1, 0);
            this.tblSum.Location = new Point(128, 0);
            this.tblSum.Margin = new Padding(0);
            this.tblSum.Name = "tblSum";
            this.tblSum.RowCount = 1;
            this.tblSum.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tblSum.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tblSum.Size = new Size(178, 27);
            this.tblSum.TabIndex = 2;
            // 
            // txtAccountTransactionSum
            // 
            this.txtAccountTransactionSum.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtAccountTransactionSum.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.txtAccountTransactionSum.Location = new Point(3, 3);
            this.txtAccountTransactionSum.MaximumSize = new Size(100, 0);
            this.txtAccountTransactionSum.Name = "txtAccountTransactionSum";
            this.txtAccountTransactionSum.ReadOnly = true;
            this.txtAccountTransactionSum.Size = new Size(83, 21);
            this.txtAccountTransactionSum.TabIndex = 2;
            this.txtAccountTransactionSum.TabStop = false;
            this.txtAccountTransactionSum.TextAlign = HorizontalAlignment.Right;
            // 
            // lblAccountTransactionSumRub
            // 
            this.lblAccountTransactionSumRub.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblAccountTransactionSumRub.AutoSize = true;
            this.lblAccountTransactionSumRub.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.lblAccountTransactionSumRub.Location = new Point(92, 0);
            this.lblAccountTransactionSumRub.Name = "lblAccountTransactionSumRub";
            this.lblAccountTransactionSumRub.Size = new Size(29, 27);
            this.lblAccountTransactionSumRub.TabIndex = 3;
            this.lblAccountTransactionSumRub.Text = "руб.";
            this.lblAccountTransactionSumRub.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblDatePaid
            // 
            this.lblDatePaid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            this.lblDatePaid.AutoSize = true;
            this.tblBankStatementInfo.SetColumnSpan(this.lblDatePaid, 2);
            this.lblDatePaid.Location = new Point(480, 0);
            this.lblDatePaid.Name = "lblDatePaid";
            this.lblDatePaid.Size = new Size(84, 27);
            this.lblDatePaid.TabIndex = 4;
            this.lblDatePaid.Text = "Дата платежа:";
            this.lblDatePaid.TextAlign = ContentAlignment.MiddleRight;
            // 
            // tblMain
            // 
            this.tblMain.AutoSize = true;
            this.tblMain.ColumnCount = 1;
            this.tblMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tblMain.Controls.Add(this.gbOperationDetails, 0, 2);
            this.tblMain.Controls.Add(this.gbBankStatementInfo, 0, 0);
            this.tblMain.Controls.Add(this.gbOperationAfterConfirm, 0, 1);
            this.tblMain.Dock = DockStyle.Fill;
            this.tblMain.Location = new Point(0, 0);
            this.tblMain.Margin = new Padding(0);
            this.tblMain.Name = "tblMain";
            this.tblMain.RowCount = 3;
            this.tblMain.RowStyles.Add(new RowStyle());
            this.tblMain.RowStyles.Add(new RowStyle());
            this.tblMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tblMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tblMain.Size = new Size(712, 514);
            this.tblMain.TabIndex = 16;
            // 
            // OutcomeOperationView
            // 
            this.AutoScaleMode = AutoScaleMode.Inherit;
            this.AutoSize = true;
            this.Controls.Add(this.tblMain);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.Margin = new Padding(0);
            this.Name = "OutcomeOperationView";
            this.Size = new Size(712, 514);
            this.gbOperationDetails.ResumeLayout(false);
            this.gbOperationDetails.PerformLayout();
            this.tblDetails.ResumeLayout(false);
            this.tblDetails.PerformLayout();
            this.tblContactRad.ResumeLayout(false);
            this.tblContactRad.PerformLayout();
            this.tblInProcedure.ResumeLayout(false);
            this.tblInProcedure.PerformLayout();
            this.flpClaims.ResumeLayout(false);
            this.flpClaims.PerformLayout();
            this.tblAddClaim.ResumeLayout(false);
            this.tblAddClaim.PerformLayout();
            this.gbOperationAfterConfirm.ResumeLayout(false);
            this.gbOperationAfterConfirm.PerformLayout();
            this.tblOpAction.ResumeLayout(false);
            this.tblOpAction.PerformLayout();
            this.gbBankStatementInfo.ResumeLayout(false);
            this.gbBankStatementInfo.PerformLayout();
            this.tblBankStatementInfo.ResumeLayout(false);
            this.tblBankStatementInfo.PerformLayout();
            this.tblSum.ResumeLayout(false);
            this.tblSum.PerformLayout();
            this.tblMain.ResumeLayout(false);
            this.tblMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Label lblAccountTransactionSumRub;
        private Label lblAccountTransactionSum;
        private TextBox txtDocumentFromDate;
        private Label lblDocumentFromDate;
        private TextBox txtDocumentNumber;
        private Label lblDocumentNumber;
        private TextBox txtDocumentName;
        private Label lblDocumentName;
        private TextBox txtAccountTransactionSum;
        private TextBox txtContact;
        private Label lblPaymentPurpose;
        private Label lblContact;
        private BorderedGroupBox gbBankStatementInfo;
        private BorderedGroupBox gbOperationAfterConfirm;
        private ComboBox cmbConnectedOperation;
        private RadioButton radConfirmOperation;
        private RadioButton radAddOperation;
        private RadioButton radIgnoreOperation;
        private BorderedGroupBox gbOperationDetails;
        private CheckBox cbDontOpenCurClaimCreateDialog;
        private ComboBox cmbCurClaimsQueue;
        private Label lblAddOutcomeInCurClaims;
        private Label lblShowOutcomeInReportHint;
        private CheckBox cbIsOutcomeOnProcedure;
        private Label lblCategory;
        private TextBox txtNote;
        private Label lblNote;
        private OBVEVO.UIBase.Lookup.ListLookup.UCListLookup ucSubCategory;
        private Label lblSubCategory;
        private Label lblPaymentBasingValue;
        private Label lblPaymentBasing;
        private LinkLabel lnkShowClaim;
        private ComboBox cmbCategory;
        private TextBox txtPaymentPurpose;
        private Label lblINN;
        private TextBox txtINN;
        private LinkLabel lnkDetailsContact;
        private Label lblDetailsContactEnd;
        private RadioButton radDetailsNewContact;
        private RadioButton radInDatabase;
        private Label lblDetailsContact;
        private TextBox txtDatePaid;
        private Label lblDatePaid;
        private Label lblPartialOutcomeSumInfo;
        private TableLayoutPanel tblBankStatementInfo;
        private TableLayoutPanel tblSum;
        private TableLayoutPanel tblOpAction;
        private TableLayoutPanel tblDetails;
        private TableLayoutPanel tblContactRad;
        private Label lblDetailContactBegin;
        private TableLayoutPanel tblInProcedure;
        private FlowLayoutPanel flpClaims;
        private TableLayoutPanel tblAddClaim;
        private TableLayoutPanel tblMain;
        private Label pvContact;
        private RadioButton radConnectCurClaim;
        private Label lblPartialPaidInfo;
    }
}
