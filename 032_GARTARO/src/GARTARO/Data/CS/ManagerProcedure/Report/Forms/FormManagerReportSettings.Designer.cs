namespace GARTARO.Data.CS.ManagerProcedure.Report.Forms
{
	partial class FormManagerReportSettings
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.pnlMain = new System.Windows.Forms.Panel();
			this.tabCntProcedures = new System.Windows.Forms.TabControl();
			this.tabProcedureN = new System.Windows.Forms.TabPage();
			this.cbNMails = new System.Windows.Forms.CheckBox();
			this.flpOtherDataN = new System.Windows.Forms.FlowLayoutPanel();
			this.cbNOther = new System.Windows.Forms.CheckBox();
			this.NOtherDataIcon = new System.Windows.Forms.PictureBox();
			this.flpActionReportN = new System.Windows.Forms.FlowLayoutPanel();
			this.cbNReport = new System.Windows.Forms.CheckBox();
			this.iconActionReportN = new System.Windows.Forms.PictureBox();
			this.cbNSubsidiary = new System.Windows.Forms.CheckBox();
			this.cbNExprense = new System.Windows.Forms.CheckBox();
			this.cbNMeetings = new System.Windows.Forms.CheckBox();
			this.cbNCurrent = new System.Windows.Forms.CheckBox();
			this.label1 = new System.Windows.Forms.Label();
			this.tabProcedureKP = new System.Windows.Forms.TabPage();
			this.cbKPReport = new System.Windows.Forms.CheckBox();
			this.iconActionReportKP = new System.Windows.Forms.PictureBox();
			this.cbKPExceptionsFromKM = new System.Windows.Forms.CheckBox();
			this.cbKPMails = new System.Windows.Forms.CheckBox();
			this.fplOtherDataKP = new System.Windows.Forms.FlowLayoutPanel();
			this.cbKPOther = new System.Windows.Forms.CheckBox();
			this.KPOtherDataIcon = new System.Windows.Forms.PictureBox();
			this.flpActionReportKP = new System.Windows.Forms.FlowLayoutPanel();
			this.cbKPMeetings = new System.Windows.Forms.CheckBox();
			this.cbKPCurrent = new System.Windows.Forms.CheckBox();
			this.label2 = new System.Windows.Forms.Label();
			this.tabProcedureRD = new System.Windows.Forms.TabPage();
			this.cbRDMaritalStatusDebtor = new System.Windows.Forms.CheckBox();
			this.cbRDMails = new System.Windows.Forms.CheckBox();
			this.flpOtherDataRD = new System.Windows.Forms.FlowLayoutPanel();
			this.cbRDOther = new System.Windows.Forms.CheckBox();
			this.RDOtherDataIcon = new System.Windows.Forms.PictureBox();
			this.flpActionReportRD = new System.Windows.Forms.FlowLayoutPanel();
			this.cbRDReport = new System.Windows.Forms.CheckBox();
			this.iconActionReportRD = new System.Windows.Forms.PictureBox();
			this.cbRDExpense = new System.Windows.Forms.CheckBox();
			this.cbRDMeetins = new System.Windows.Forms.CheckBox();
			this.label3 = new System.Windows.Forms.Label();
			this.tabProcedureRI = new System.Windows.Forms.TabPage();
			this.cbRICashReceipt = new System.Windows.Forms.CheckBox();
			this.cbRIReceiptToMainAccount = new System.Windows.Forms.CheckBox();
			this.cbRIDebtorBankCards = new System.Windows.Forms.CheckBox();
			this.cbRIMaritalStatusDebtor = new System.Windows.Forms.CheckBox();
			this.cbRIProcedureDuration = new System.Windows.Forms.CheckBox();
			this.cbRICostsOfProcedure = new System.Windows.Forms.CheckBox();
			this.iconActionReportRI = new System.Windows.Forms.PictureBox();
			this.cbRIMails = new System.Windows.Forms.CheckBox();
			this.flpOtherDataRI = new System.Windows.Forms.FlowLayoutPanel();
			this.cbRIOther = new System.Windows.Forms.CheckBox();
			this.RIOtherDataIcon = new System.Windows.Forms.PictureBox();
			this.flpActionReportRI = new System.Windows.Forms.FlowLayoutPanel();
			this.cbRIReport = new System.Windows.Forms.CheckBox();
			this.cbRILivingWage = new System.Windows.Forms.CheckBox();
			this.cbRIMeetings = new System.Windows.Forms.CheckBox();
			this.label4 = new System.Windows.Forms.Label();
			this.tabProcedureOD = new System.Windows.Forms.TabPage();
			this.cbODExceptionsFromKM = new System.Windows.Forms.CheckBox();
			this.cbODMails = new System.Windows.Forms.CheckBox();
			this.flpOtherDataOD = new System.Windows.Forms.FlowLayoutPanel();
			this.cbODOther = new System.Windows.Forms.CheckBox();
			this.ODOtherDataIcon = new System.Windows.Forms.PictureBox();
			this.flpActionReportOD = new System.Windows.Forms.FlowLayoutPanel();
			this.cbODReport = new System.Windows.Forms.CheckBox();
			this.iconActionReportOD = new System.Windows.Forms.PictureBox();
			this.cbODMeetings = new System.Windows.Forms.CheckBox();
			this.cbODCurrent = new System.Windows.Forms.CheckBox();
			this.label5 = new System.Windows.Forms.Label();
			this.tabProcedureVU = new System.Windows.Forms.TabPage();
			this.label6 = new System.Windows.Forms.Label();
			this.cbVUExtended = new System.Windows.Forms.CheckBox();
			this.tabProcedureUD = new System.Windows.Forms.TabPage();
			this.cbUDCashReceipt = new System.Windows.Forms.CheckBox();
			this.cbUDReceiptToMainAccount = new System.Windows.Forms.CheckBox();
			this.cbUDDebtorBankCards = new System.Windows.Forms.CheckBox();
			this.cbUDMaritalStatusDebtor = new System.Windows.Forms.CheckBox();
			this.cbUDProcedureDuration = new System.Windows.Forms.CheckBox();
			this.cbUDCostsOfProcedure = new System.Windows.Forms.CheckBox();
			this.pbUDReportHelp = new System.Windows.Forms.PictureBox();
			this.cbUDMails = new System.Windows.Forms.CheckBox();
			this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
			this.cbUDOther = new System.Windows.Forms.CheckBox();
			this.UDOtherDataIcon = new System.Windows.Forms.PictureBox();
			this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
			this.cbUDReport = new System.Windows.Forms.CheckBox();
			this.cbUDLivingWage = new System.Windows.Forms.CheckBox();
			this.cbUDMeetings = new System.Windows.Forms.CheckBox();
			this.label7 = new System.Windows.Forms.Label();
			this.pnlButton = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.pnlMain.SuspendLayout();
			this.tabCntProcedures.SuspendLayout();
			this.tabProcedureN.SuspendLayout();
			this.flpOtherDataN.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.NOtherDataIcon)).BeginInit();
			this.flpActionReportN.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportN)).BeginInit();
			this.tabProcedureKP.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportKP)).BeginInit();
			this.fplOtherDataKP.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.KPOtherDataIcon)).BeginInit();
			this.tabProcedureRD.SuspendLayout();
			this.flpOtherDataRD.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.RDOtherDataIcon)).BeginInit();
			this.flpActionReportRD.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportRD)).BeginInit();
			this.tabProcedureRI.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportRI)).BeginInit();
			this.flpOtherDataRI.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.RIOtherDataIcon)).BeginInit();
			this.flpActionReportRI.SuspendLayout();
			this.tabProcedureOD.SuspendLayout();
			this.flpOtherDataOD.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ODOtherDataIcon)).BeginInit();
			this.flpActionReportOD.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportOD)).BeginInit();
			this.tabProcedureVU.SuspendLayout();
			this.tabProcedureUD.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pbUDReportHelp)).BeginInit();
			this.flowLayoutPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.UDOtherDataIcon)).BeginInit();
			this.flowLayoutPanel2.SuspendLayout();
			this.pnlButton.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.tabCntProcedures);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(528, 325);
			this.pnlMain.TabIndex = 0;
			// 
			// tabCntProcedures
			// 
			this.tabCntProcedures.Controls.Add(this.tabProcedureN);
			this.tabCntProcedures.Controls.Add(this.tabProcedureKP);
			this.tabCntProcedures.Controls.Add(this.tabProcedureRD);
			this.tabCntProcedures.Controls.Add(this.tabProcedureRI);
			this.tabCntProcedures.Controls.Add(this.tabProcedureOD);
			this.tabCntProcedures.Controls.Add(this.tabProcedureVU);
			this.tabCntProcedures.Controls.Add(this.tabProcedureUD);
			this.tabCntProcedures.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabCntProcedures.Location = new System.Drawing.Point(0, 0);
			this.tabCntProcedures.Name = "tabCntProcedures";
			this.tabCntProcedures.SelectedIndex = 0;
			this.tabCntProcedures.Size = new System.Drawing.Size(528, 325);
			this.tabCntProcedures.TabIndex = 0;
			// 
			// tabProcedureN
			// 
			this.tabProcedureN.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureN.Controls.Add(this.cbNMails);
			this.tabProcedureN.Controls.Add(this.flpOtherDataN);
			this.tabProcedureN.Controls.Add(this.flpActionReportN);
			this.tabProcedureN.Controls.Add(this.cbNSubsidiary);
			this.tabProcedureN.Controls.Add(this.cbNExprense);
			this.tabProcedureN.Controls.Add(this.cbNMeetings);
			this.tabProcedureN.Controls.Add(this.cbNCurrent);
			this.tabProcedureN.Controls.Add(this.label1);
			this.tabProcedureN.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureN.Name = "tabProcedureN";
			this.tabProcedureN.Padding = new System.Windows.Forms.Padding(3);
			this.tabProcedureN.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureN.TabIndex = 0;
			this.tabProcedureN.Text = "Н";
			// 
			// cbNMails
			// 
			this.cbNMails.AutoSize = true;
			this.cbNMails.Location = new System.Drawing.Point(28, 153);
			this.cbNMails.Name = "cbNMails";
			this.cbNMails.Size = new System.Drawing.Size(239, 17);
			this.cbNMails.TabIndex = 13;
			this.cbNMails.Text = "Исходящая / входящая корреспонденция";
			this.cbNMails.UseVisualStyleBackColor = true;
			// 
			// flpOtherDataN
			// 
			this.flpOtherDataN.Controls.Add(this.cbNOther);
			this.flpOtherDataN.Controls.Add(this.NOtherDataIcon);
			this.flpOtherDataN.Location = new System.Drawing.Point(25, 175);
			this.flpOtherDataN.Name = "flpOtherDataN";
			this.flpOtherDataN.Size = new System.Drawing.Size(285, 20);
			this.flpOtherDataN.TabIndex = 12;
			// 
			// cbNOther
			// 
			this.cbNOther.AutoSize = true;
			this.cbNOther.Location = new System.Drawing.Point(3, 3);
			this.cbNOther.Name = "cbNOther";
			this.cbNOther.Size = new System.Drawing.Size(95, 17);
			this.cbNOther.TabIndex = 6;
			this.cbNOther.Text = "Иные данные";
			this.cbNOther.UseVisualStyleBackColor = true;
			// 
			// NOtherDataIcon
			// 
			this.NOtherDataIcon.Cursor = System.Windows.Forms.Cursors.Hand;
			this.NOtherDataIcon.Location = new System.Drawing.Point(101, 0);
			this.NOtherDataIcon.Margin = new System.Windows.Forms.Padding(0);
			this.NOtherDataIcon.Name = "iconOtherDataN";
			this.NOtherDataIcon.Size = new System.Drawing.Size(16, 16);
			this.NOtherDataIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.NOtherDataIcon.TabIndex = 50;
			this.NOtherDataIcon.TabStop = false;
			this.toolTip.SetToolTip(this.NOtherDataIcon, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nрасположенной в свойствах процедуры\r\n");
			this.NOtherDataIcon.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.NOtherDataIcon.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// flpActionReportN
			// 
			this.flpActionReportN.Controls.Add(this.cbNReport);
			this.flpActionReportN.Controls.Add(this.iconActionReportN);
			this.flpActionReportN.Location = new System.Drawing.Point(25, 106);
			this.flpActionReportN.Name = "flpActionReportN";
			this.flpActionReportN.Size = new System.Drawing.Size(285, 20);
			this.flpActionReportN.TabIndex = 11;
			// 
			// cbNReport
			// 
			this.cbNReport.AutoSize = true;
			this.cbNReport.Location = new System.Drawing.Point(3, 3);
			this.cbNReport.Name = "cbNReport";
			this.cbNReport.Size = new System.Drawing.Size(148, 17);
			this.cbNReport.TabIndex = 4;
			this.cbNReport.Text = "Отчет по мероприятиям";
			this.cbNReport.UseVisualStyleBackColor = true;
			// 
			// iconActionReportN
			// 
			this.iconActionReportN.Cursor = System.Windows.Forms.Cursors.Hand;
			this.iconActionReportN.Location = new System.Drawing.Point(154, 0);
			this.iconActionReportN.Margin = new System.Windows.Forms.Padding(0);
			this.iconActionReportN.Name = "iconActionReportN";
			this.iconActionReportN.Size = new System.Drawing.Size(16, 16);
			this.iconActionReportN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.iconActionReportN.TabIndex = 48;
			this.iconActionReportN.TabStop = false;
			this.toolTip.SetToolTip(this.iconActionReportN, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет мероприятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
			this.iconActionReportN.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.iconActionReportN.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// cbNSubsidiary
			// 
			this.cbNSubsidiary.AutoSize = true;
			this.cbNSubsidiary.Location = new System.Drawing.Point(28, 61);
			this.cbNSubsidiary.Name = "cbNSubsidiary";
			this.cbNSubsidiary.Size = new System.Drawing.Size(93, 17);
			this.cbNSubsidiary.TabIndex = 10;
			this.cbNSubsidiary.Text = "Субсидиарка";
			this.cbNSubsidiary.UseVisualStyleBackColor = true;
			// 
			// cbNExprense
			// 
			this.cbNExprense.AutoSize = true;
			this.cbNExprense.Location = new System.Drawing.Point(28, 38);
			this.cbNExprense.Name = "cbNExprense";
			this.cbNExprense.Size = new System.Drawing.Size(143, 17);
			this.cbNExprense.TabIndex = 9;
			this.cbNExprense.Text = "Расходы на процедуру";
			this.cbNExprense.UseVisualStyleBackColor = true;
			// 
			// cbNMeetings
			// 
			this.cbNMeetings.AutoSize = true;
			this.cbNMeetings.Location = new System.Drawing.Point(28, 130);
			this.cbNMeetings.Name = "cbNMeetings";
			this.cbNMeetings.Size = new System.Drawing.Size(146, 17);
			this.cbNMeetings.TabIndex = 4;
			this.cbNMeetings.Text = "Проведенные собрания";
			this.cbNMeetings.UseVisualStyleBackColor = true;
			// 
			// cbNCurrent
			// 
			this.cbNCurrent.AutoSize = true;
			this.cbNCurrent.Location = new System.Drawing.Point(28, 84);
			this.cbNCurrent.Name = "cbNCurrent";
			this.cbNCurrent.Size = new System.Drawing.Size(134, 17);
			this.cbNCurrent.TabIndex = 1;
			this.cbNCurrent.Text = "Текущие требования";
			this.cbNCurrent.UseVisualStyleBackColor = true;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(12, 13);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(274, 13);
			this.label1.TabIndex = 0;
			this.label1.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// tabProcedureKP
			// 
			this.tabProcedureKP.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureKP.Controls.Add(this.cbKPReport);
			this.tabProcedureKP.Controls.Add(this.iconActionReportKP);
			this.tabProcedureKP.Controls.Add(this.cbKPExceptionsFromKM);
			this.tabProcedureKP.Controls.Add(this.cbKPMails);
			this.tabProcedureKP.Controls.Add(this.fplOtherDataKP);
			this.tabProcedureKP.Controls.Add(this.flpActionReportKP);
			this.tabProcedureKP.Controls.Add(this.cbKPMeetings);
			this.tabProcedureKP.Controls.Add(this.cbKPCurrent);
			this.tabProcedureKP.Controls.Add(this.label2);
			this.tabProcedureKP.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureKP.Name = "tabProcedureKP";
			this.tabProcedureKP.Padding = new System.Windows.Forms.Padding(3);
			this.tabProcedureKP.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureKP.TabIndex = 1;
			this.tabProcedureKP.Text = "КП";
			// 
			// cbKPReport
			// 
			this.cbKPReport.AutoSize = true;
			this.cbKPReport.Location = new System.Drawing.Point(31, 85);
			this.cbKPReport.Name = "cbKPReport";
			this.cbKPReport.Size = new System.Drawing.Size(148, 17);
			this.cbKPReport.TabIndex = 50;
			this.cbKPReport.Text = "Отчет по мероприятиям";
			this.cbKPReport.UseVisualStyleBackColor = true;
			// 
			// iconActionReportKP
			// 
			this.iconActionReportKP.Cursor = System.Windows.Forms.Cursors.Hand;
			this.iconActionReportKP.Location = new System.Drawing.Point(182, 82);
			this.iconActionReportKP.Margin = new System.Windows.Forms.Padding(0);
			this.iconActionReportKP.Name = "iconActionReportKP";
			this.iconActionReportKP.Size = new System.Drawing.Size(16, 16);
			this.iconActionReportKP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.iconActionReportKP.TabIndex = 49;
			this.iconActionReportKP.TabStop = false;
			this.toolTip.SetToolTip(this.iconActionReportKP, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет мероприятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
			this.iconActionReportKP.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.iconActionReportKP.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// cbKPExceptionsFromKM
			// 
			this.cbKPExceptionsFromKM.AutoSize = true;
			this.cbKPExceptionsFromKM.Location = new System.Drawing.Point(31, 59);
			this.cbKPExceptionsFromKM.Name = "cbKPExceptionsFromKM";
			this.cbKPExceptionsFromKM.Size = new System.Drawing.Size(255, 17);
			this.cbKPExceptionsFromKM.TabIndex = 15;
			this.cbKPExceptionsFromKM.Text = "Основания исключения из конкурсной массы";
			this.cbKPExceptionsFromKM.UseVisualStyleBackColor = true;
			// 
			// cbKPMails
			// 
			this.cbKPMails.AutoSize = true;
			this.cbKPMails.Location = new System.Drawing.Point(31, 129);
			this.cbKPMails.Name = "cbKPMails";
			this.cbKPMails.Size = new System.Drawing.Size(239, 17);
			this.cbKPMails.TabIndex = 14;
			this.cbKPMails.Text = "Исходящая / входящая корреспонденция";
			this.cbKPMails.UseVisualStyleBackColor = true;
			// 
			// fplOtherDataKP
			// 
			this.fplOtherDataKP.Controls.Add(this.cbKPOther);
			this.fplOtherDataKP.Controls.Add(this.KPOtherDataIcon);
			this.fplOtherDataKP.Location = new System.Drawing.Point(28, 151);
			this.fplOtherDataKP.Name = "fplOtherDataKP";
			this.fplOtherDataKP.Size = new System.Drawing.Size(280, 20);
			this.fplOtherDataKP.TabIndex = 13;
			// 
			// cbKPOther
			// 
			this.cbKPOther.AutoSize = true;
			this.cbKPOther.Location = new System.Drawing.Point(3, 3);
			this.cbKPOther.Name = "cbKPOther";
			this.cbKPOther.Size = new System.Drawing.Size(95, 17);
			this.cbKPOther.TabIndex = 52;
			this.cbKPOther.Text = "Иные данные";
			this.cbKPOther.UseVisualStyleBackColor = true;
			// 
			// KPOtherDataIcon
			// 
			this.KPOtherDataIcon.Cursor = System.Windows.Forms.Cursors.Hand;
			this.KPOtherDataIcon.Location = new System.Drawing.Point(101, 0);
			this.KPOtherDataIcon.Margin = new System.Windows.Forms.Padding(0);
			this.KPOtherDataIcon.Name = "iconOtherDataKP";
			this.KPOtherDataIcon.Size = new System.Drawing.Size(16, 16);
			this.KPOtherDataIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.KPOtherDataIcon.TabIndex = 51;
			this.KPOtherDataIcon.TabStop = false;
			this.toolTip.SetToolTip(this.KPOtherDataIcon, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nрасположенной в свойствах процедуры\r\n");
			this.KPOtherDataIcon.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.KPOtherDataIcon.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// flpActionReportKP
			// 
			this.flpActionReportKP.Location = new System.Drawing.Point(28, 82);
			this.flpActionReportKP.Name = "flpActionReportKP";
			this.flpActionReportKP.Size = new System.Drawing.Size(280, 20);
			this.flpActionReportKP.TabIndex = 12;
			// 
			// cbKPMeetings
			// 
			this.cbKPMeetings.AutoSize = true;
			this.cbKPMeetings.Location = new System.Drawing.Point(31, 106);
			this.cbKPMeetings.Name = "cbKPMeetings";
			this.cbKPMeetings.Size = new System.Drawing.Size(146, 17);
			this.cbKPMeetings.TabIndex = 10;
			this.cbKPMeetings.Text = "Проведенные собрания";
			this.cbKPMeetings.UseVisualStyleBackColor = true;
			// 
			// cbKPCurrent
			// 
			this.cbKPCurrent.AutoSize = true;
			this.cbKPCurrent.Location = new System.Drawing.Point(31, 36);
			this.cbKPCurrent.Name = "cbKPCurrent";
			this.cbKPCurrent.Size = new System.Drawing.Size(134, 17);
			this.cbKPCurrent.TabIndex = 7;
			this.cbKPCurrent.Text = "Текущие требования";
			this.cbKPCurrent.UseVisualStyleBackColor = true;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(12, 13);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(274, 13);
			this.label2.TabIndex = 6;
			this.label2.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// tabProcedureRD
			// 
			this.tabProcedureRD.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureRD.Controls.Add(this.cbRDMaritalStatusDebtor);
			this.tabProcedureRD.Controls.Add(this.cbRDMails);
			this.tabProcedureRD.Controls.Add(this.flpOtherDataRD);
			this.tabProcedureRD.Controls.Add(this.flpActionReportRD);
			this.tabProcedureRD.Controls.Add(this.cbRDExpense);
			this.tabProcedureRD.Controls.Add(this.cbRDMeetins);
			this.tabProcedureRD.Controls.Add(this.label3);
			this.tabProcedureRD.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureRD.Name = "tabProcedureRD";
			this.tabProcedureRD.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureRD.TabIndex = 2;
			this.tabProcedureRD.Text = "РД";
			// 
			// cbRDMaritalStatusDebtor
			// 
			this.cbRDMaritalStatusDebtor.AutoSize = true;
			this.cbRDMaritalStatusDebtor.Location = new System.Drawing.Point(30, 37);
			this.cbRDMaritalStatusDebtor.Name = "cbRDMaritalStatusDebtor";
			this.cbRDMaritalStatusDebtor.Size = new System.Drawing.Size(168, 17);
			this.cbRDMaritalStatusDebtor.TabIndex = 19;
			this.cbRDMaritalStatusDebtor.Text = "Семейный статус должника";
			this.cbRDMaritalStatusDebtor.UseVisualStyleBackColor = true;
			// 
			// cbRDMails
			// 
			this.cbRDMails.AutoSize = true;
			this.cbRDMails.Location = new System.Drawing.Point(30, 129);
			this.cbRDMails.Name = "cbRDMails";
			this.cbRDMails.Size = new System.Drawing.Size(239, 17);
			this.cbRDMails.TabIndex = 18;
			this.cbRDMails.Text = "Исходящая / входящая корреспонденция";
			this.cbRDMails.UseVisualStyleBackColor = true;
			// 
			// flpOtherDataRD
			// 
			this.flpOtherDataRD.Controls.Add(this.cbRDOther);
			this.flpOtherDataRD.Controls.Add(this.RDOtherDataIcon);
			this.flpOtherDataRD.Location = new System.Drawing.Point(27, 151);
			this.flpOtherDataRD.Name = "flpOtherDataRD";
			this.flpOtherDataRD.Size = new System.Drawing.Size(280, 20);
			this.flpOtherDataRD.TabIndex = 17;
			// 
			// cbRDOther
			// 
			this.cbRDOther.AutoSize = true;
			this.cbRDOther.Location = new System.Drawing.Point(3, 3);
			this.cbRDOther.Name = "cbRDOther";
			this.cbRDOther.Size = new System.Drawing.Size(95, 17);
			this.cbRDOther.TabIndex = 52;
			this.cbRDOther.Text = "Иные данные";
			this.cbRDOther.UseVisualStyleBackColor = true;
			// 
			// RDOtherDataIcon
			// 
			this.RDOtherDataIcon.Cursor = System.Windows.Forms.Cursors.Hand;
			this.RDOtherDataIcon.Location = new System.Drawing.Point(101, 0);
			this.RDOtherDataIcon.Margin = new System.Windows.Forms.Padding(0);
			this.RDOtherDataIcon.Name = "iconOtherDataRD";
			this.RDOtherDataIcon.Size = new System.Drawing.Size(16, 16);
			this.RDOtherDataIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.RDOtherDataIcon.TabIndex = 51;
			this.RDOtherDataIcon.TabStop = false;
			this.toolTip.SetToolTip(this.RDOtherDataIcon, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nрасположенной в свойствах процедуры\r\n");
			this.RDOtherDataIcon.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.RDOtherDataIcon.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// flpActionReportRD
			// 
			this.flpActionReportRD.Controls.Add(this.cbRDReport);
			this.flpActionReportRD.Controls.Add(this.iconActionReportRD);
			this.flpActionReportRD.Location = new System.Drawing.Point(27, 82);
			this.flpActionReportRD.Name = "flpActionReportRD";
			this.flpActionReportRD.Size = new System.Drawing.Size(280, 20);
			this.flpActionReportRD.TabIndex = 16;
			// 
			// cbRDReport
			// 
			this.cbRDReport.AutoSize = true;
			this.cbRDReport.Location = new System.Drawing.Point(3, 3);
			this.cbRDReport.Name = "cbRDReport";
			this.cbRDReport.Size = new System.Drawing.Size(148, 17);
			this.cbRDReport.TabIndex = 50;
			this.cbRDReport.Text = "Отчет по мероприятиям";
			this.cbRDReport.UseVisualStyleBackColor = true;
			// 
			// iconActionReportRD
			// 
			this.iconActionReportRD.Cursor = System.Windows.Forms.Cursors.Hand;
			this.iconActionReportRD.Location = new System.Drawing.Point(154, 0);
			this.iconActionReportRD.Margin = new System.Windows.Forms.Padding(0);
			this.iconActionReportRD.Name = "iconActionReportRD";
			this.iconActionReportRD.Size = new System.Drawing.Size(16, 16);
			this.iconActionReportRD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.iconActionReportRD.TabIndex = 49;
			this.iconActionReportRD.TabStop = false;
			this.toolTip.SetToolTip(this.iconActionReportRD, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет мероприятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
			this.iconActionReportRD.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.iconActionReportRD.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// cbRDExpense
			// 
			this.cbRDExpense.AutoSize = true;
			this.cbRDExpense.Location = new System.Drawing.Point(30, 60);
			this.cbRDExpense.Name = "cbRDExpense";
			this.cbRDExpense.Size = new System.Drawing.Size(143, 17);
			this.cbRDExpense.TabIndex = 15;
			this.cbRDExpense.Text = "Расходы на процедуру";
			this.cbRDExpense.UseVisualStyleBackColor = true;
			// 
			// cbRDMeetins
			// 
			this.cbRDMeetins.AutoSize = true;
			this.cbRDMeetins.Location = new System.Drawing.Point(30, 106);
			this.cbRDMeetins.Name = "cbRDMeetins";
			this.cbRDMeetins.Size = new System.Drawing.Size(146, 17);
			this.cbRDMeetins.TabIndex = 13;
			this.cbRDMeetins.Text = "Проведенные собрания";
			this.cbRDMeetins.UseVisualStyleBackColor = true;
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(12, 13);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(274, 13);
			this.label3.TabIndex = 10;
			this.label3.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// tabProcedureRI
			// 
			this.tabProcedureRI.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureRI.Controls.Add(this.cbRICashReceipt);
			this.tabProcedureRI.Controls.Add(this.cbRIReceiptToMainAccount);
			this.tabProcedureRI.Controls.Add(this.cbRIDebtorBankCards);
			this.tabProcedureRI.Controls.Add(this.cbRIMaritalStatusDebtor);
			this.tabProcedureRI.Controls.Add(this.cbRIProcedureDuration);
			this.tabProcedureRI.Controls.Add(this.cbRICostsOfProcedure);
			this.tabProcedureRI.Controls.Add(this.iconActionReportRI);
			this.tabProcedureRI.Controls.Add(this.cbRIMails);
			this.tabProcedureRI.Controls.Add(this.flpOtherDataRI);
			this.tabProcedureRI.Controls.Add(this.flpActionReportRI);
			this.tabProcedureRI.Controls.Add(this.cbRILivingWage);
			this.tabProcedureRI.Controls.Add(this.cbRIMeetings);
			this.tabProcedureRI.Controls.Add(this.label4);
			this.tabProcedureRI.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureRI.Name = "tabProcedureRI";
			this.tabProcedureRI.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureRI.TabIndex = 3;
			this.tabProcedureRI.Text = "РИ";
			// 
			// cbRICashReceipt
			// 
			this.cbRICashReceipt.AutoSize = true;
			this.cbRICashReceipt.Location = new System.Drawing.Point(30, 129);
			this.cbRICashReceipt.Name = "cbRICashReceipt";
			this.cbRICashReceipt.Size = new System.Drawing.Size(189, 17);
			this.cbRICashReceipt.TabIndex = 55;
			this.cbRICashReceipt.Text = "Поступления наличных средств";
			this.cbRICashReceipt.UseVisualStyleBackColor = true;
			// 
			// cbRIReceiptToMainAccount
			// 
			this.cbRIReceiptToMainAccount.AutoSize = true;
			this.cbRIReceiptToMainAccount.Location = new System.Drawing.Point(30, 106);
			this.cbRIReceiptToMainAccount.Name = "cbRIReceiptToMainAccount";
			this.cbRIReceiptToMainAccount.Size = new System.Drawing.Size(183, 17);
			this.cbRIReceiptToMainAccount.TabIndex = 54;
			this.cbRIReceiptToMainAccount.Text = "Поступления на основной счет";
			this.cbRIReceiptToMainAccount.UseVisualStyleBackColor = true;
			// 
			// cbRIDebtorBankCards
			// 
			this.cbRIDebtorBankCards.AutoSize = true;
			this.cbRIDebtorBankCards.Location = new System.Drawing.Point(30, 83);
			this.cbRIDebtorBankCards.Name = "cbRIDebtorBankCards";
			this.cbRIDebtorBankCards.Size = new System.Drawing.Size(174, 17);
			this.cbRIDebtorBankCards.TabIndex = 53;
			this.cbRIDebtorBankCards.Text = "Банковские карты должника";
			this.cbRIDebtorBankCards.UseVisualStyleBackColor = true;
			// 
			// cbRIMaritalStatusDebtor
			// 
			this.cbRIMaritalStatusDebtor.AutoSize = true;
			this.cbRIMaritalStatusDebtor.Location = new System.Drawing.Point(30, 60);
			this.cbRIMaritalStatusDebtor.Name = "cbRIMaritalStatusDebtor";
			this.cbRIMaritalStatusDebtor.Size = new System.Drawing.Size(168, 17);
			this.cbRIMaritalStatusDebtor.TabIndex = 52;
			this.cbRIMaritalStatusDebtor.Text = "Семейный статус должника";
			this.cbRIMaritalStatusDebtor.UseVisualStyleBackColor = true;
			// 
			// cbRIProcedureDuration
			// 
			this.cbRIProcedureDuration.AutoSize = true;
			this.cbRIProcedureDuration.Location = new System.Drawing.Point(30, 37);
			this.cbRIProcedureDuration.Name = "cbRIProcedureDuration";
			this.cbRIProcedureDuration.Size = new System.Drawing.Size(111, 17);
			this.cbRIProcedureDuration.TabIndex = 51;
			this.cbRIProcedureDuration.Text = "Срок процедуры";
			this.cbRIProcedureDuration.UseVisualStyleBackColor = true;
			// 
			// cbRICostsOfProcedure
			// 
			this.cbRICostsOfProcedure.AutoSize = true;
			this.cbRICostsOfProcedure.Location = new System.Drawing.Point(30, 175);
			this.cbRICostsOfProcedure.Name = "cbRICostsOfProcedure";
			this.cbRICostsOfProcedure.Size = new System.Drawing.Size(143, 17);
			this.cbRICostsOfProcedure.TabIndex = 50;
			this.cbRICostsOfProcedure.Text = "Расходы на процедуру";
			this.cbRICostsOfProcedure.UseVisualStyleBackColor = true;
			// 
			// iconActionReportRI
			// 
			this.iconActionReportRI.Cursor = System.Windows.Forms.Cursors.Hand;
			this.iconActionReportRI.Location = new System.Drawing.Point(179, 195);
			this.iconActionReportRI.Margin = new System.Windows.Forms.Padding(0);
			this.iconActionReportRI.Name = "iconActionReportRI";
			this.iconActionReportRI.Size = new System.Drawing.Size(16, 16);
			this.iconActionReportRI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.iconActionReportRI.TabIndex = 49;
			this.iconActionReportRI.TabStop = false;
			this.toolTip.SetToolTip(this.iconActionReportRI, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет мероприятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
			this.iconActionReportRI.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.iconActionReportRI.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// cbRIMails
			// 
			this.cbRIMails.AutoSize = true;
			this.cbRIMails.Location = new System.Drawing.Point(30, 244);
			this.cbRIMails.Name = "cbRIMails";
			this.cbRIMails.Size = new System.Drawing.Size(239, 17);
			this.cbRIMails.TabIndex = 24;
			this.cbRIMails.Text = "Исходящая / входящая корреспонденция";
			this.cbRIMails.UseVisualStyleBackColor = true;
			// 
			// flpOtherDataRI
			// 
			this.flpOtherDataRI.Controls.Add(this.cbRIOther);
			this.flpOtherDataRI.Controls.Add(this.RIOtherDataIcon);
			this.flpOtherDataRI.Location = new System.Drawing.Point(27, 266);
			this.flpOtherDataRI.Name = "flpOtherDataRI";
			this.flpOtherDataRI.Size = new System.Drawing.Size(280, 20);
			this.flpOtherDataRI.TabIndex = 23;
			// 
			// cbRIOther
			// 
			this.cbRIOther.AutoSize = true;
			this.cbRIOther.Location = new System.Drawing.Point(3, 3);
			this.cbRIOther.Name = "cbRIOther";
			this.cbRIOther.Size = new System.Drawing.Size(95, 17);
			this.cbRIOther.TabIndex = 52;
			this.cbRIOther.Text = "Иные данные";
			this.cbRIOther.UseVisualStyleBackColor = true;
			// 
			// RIOtherDataIcon
			// 
			this.RIOtherDataIcon.Cursor = System.Windows.Forms.Cursors.Hand;
			this.RIOtherDataIcon.Location = new System.Drawing.Point(101, 0);
			this.RIOtherDataIcon.Margin = new System.Windows.Forms.Padding(0);
			this.RIOtherDataIcon.Name = "iconOtherDataRI";
			this.RIOtherDataIcon.Size = new System.Drawing.Size(16, 16);
			this.RIOtherDataIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.RIOtherDataIcon.TabIndex = 51;
			this.RIOtherDataIcon.TabStop = false;
			this.toolTip.SetToolTip(this.RIOtherDataIcon, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nрасположенной в свойствах процедуры\r\n");
			this.RIOtherDataIcon.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.RIOtherDataIcon.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// flpActionReportRI
			// 
			this.flpActionReportRI.Controls.Add(this.cbRIReport);
			this.flpActionReportRI.Location = new System.Drawing.Point(27, 197);
			this.flpActionReportRI.Name = "flpActionReportRI";
			this.flpActionReportRI.Size = new System.Drawing.Size(280, 20);
			this.flpActionReportRI.TabIndex = 22;
			// 
			// cbRIReport
			// 
			this.cbRIReport.AutoSize = true;
			this.cbRIReport.Location = new System.Drawing.Point(3, 3);
			this.cbRIReport.Name = "cbRIReport";
			this.cbRIReport.Size = new System.Drawing.Size(148, 17);
			this.cbRIReport.TabIndex = 50;
			this.cbRIReport.Text = "Отчет по мероприятиям";
			this.cbRIReport.UseVisualStyleBackColor = true;
			// 
			// cbRILivingWage
			// 
			this.cbRILivingWage.AutoSize = true;
			this.cbRILivingWage.Location = new System.Drawing.Point(30, 152);
			this.cbRILivingWage.Name = "cbRILivingWage";
			this.cbRILivingWage.Size = new System.Drawing.Size(199, 17);
			this.cbRILivingWage.TabIndex = 21;
			this.cbRILivingWage.Text = "Выплаты прожиточного минимума";
			this.cbRILivingWage.UseVisualStyleBackColor = true;
			// 
			// cbRIMeetings
			// 
			this.cbRIMeetings.AutoSize = true;
			this.cbRIMeetings.Location = new System.Drawing.Point(30, 221);
			this.cbRIMeetings.Name = "cbRIMeetings";
			this.cbRIMeetings.Size = new System.Drawing.Size(146, 17);
			this.cbRIMeetings.TabIndex = 19;
			this.cbRIMeetings.Text = "Проведенные собрания";
			this.cbRIMeetings.UseVisualStyleBackColor = true;
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(12, 13);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(274, 13);
			this.label4.TabIndex = 16;
			this.label4.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// tabProcedureOD
			// 
			this.tabProcedureOD.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureOD.Controls.Add(this.cbODExceptionsFromKM);
			this.tabProcedureOD.Controls.Add(this.cbODMails);
			this.tabProcedureOD.Controls.Add(this.flpOtherDataOD);
			this.tabProcedureOD.Controls.Add(this.flpActionReportOD);
			this.tabProcedureOD.Controls.Add(this.cbODMeetings);
			this.tabProcedureOD.Controls.Add(this.cbODCurrent);
			this.tabProcedureOD.Controls.Add(this.label5);
			this.tabProcedureOD.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureOD.Name = "tabProcedureOD";
			this.tabProcedureOD.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureOD.TabIndex = 4;
			this.tabProcedureOD.Text = "ОД";
			// 
			// cbODExceptionsFromKM
			// 
			this.cbODExceptionsFromKM.AutoSize = true;
			this.cbODExceptionsFromKM.Location = new System.Drawing.Point(31, 61);
			this.cbODExceptionsFromKM.Name = "cbODExceptionsFromKM";
			this.cbODExceptionsFromKM.Size = new System.Drawing.Size(255, 17);
			this.cbODExceptionsFromKM.TabIndex = 27;
			this.cbODExceptionsFromKM.Text = "Основания исключения из конкурсной массы";
			this.cbODExceptionsFromKM.UseVisualStyleBackColor = true;
			// 
			// cbODMails
			// 
			this.cbODMails.AutoSize = true;
			this.cbODMails.Location = new System.Drawing.Point(31, 131);
			this.cbODMails.Name = "cbODMails";
			this.cbODMails.Size = new System.Drawing.Size(239, 17);
			this.cbODMails.TabIndex = 26;
			this.cbODMails.Text = "Исходящая / входящая корреспонденция";
			this.cbODMails.UseVisualStyleBackColor = true;
			// 
			// flpOtherDataOD
			// 
			this.flpOtherDataOD.Controls.Add(this.cbODOther);
			this.flpOtherDataOD.Controls.Add(this.ODOtherDataIcon);
			this.flpOtherDataOD.Location = new System.Drawing.Point(28, 154);
			this.flpOtherDataOD.Name = "flpOtherDataOD";
			this.flpOtherDataOD.Size = new System.Drawing.Size(280, 20);
			this.flpOtherDataOD.TabIndex = 25;
			// 
			// cbODOther
			// 
			this.cbODOther.AutoSize = true;
			this.cbODOther.Location = new System.Drawing.Point(3, 3);
			this.cbODOther.Name = "cbODOther";
			this.cbODOther.Size = new System.Drawing.Size(95, 17);
			this.cbODOther.TabIndex = 52;
			this.cbODOther.Text = "Иные данные";
			this.cbODOther.UseVisualStyleBackColor = true;
			// 
			// ODOtherDataIcon
			// 
			this.ODOtherDataIcon.Cursor = System.Windows.Forms.Cursors.Hand;
			this.ODOtherDataIcon.Location = new System.Drawing.Point(101, 0);
			this.ODOtherDataIcon.Margin = new System.Windows.Forms.Padding(0);
			this.ODOtherDataIcon.Name = "iconOtherDataOD";
			this.ODOtherDataIcon.Size = new System.Drawing.Size(16, 16);
			this.ODOtherDataIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.ODOtherDataIcon.TabIndex = 51;
			this.ODOtherDataIcon.TabStop = false;
			this.toolTip.SetToolTip(this.ODOtherDataIcon, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nрасположенной в свойствах процедуры");
			this.ODOtherDataIcon.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.ODOtherDataIcon.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// flpActionReportOD
			// 
			this.flpActionReportOD.Controls.Add(this.cbODReport);
			this.flpActionReportOD.Controls.Add(this.iconActionReportOD);
			this.flpActionReportOD.Location = new System.Drawing.Point(28, 84);
			this.flpActionReportOD.Name = "flpActionReportOD";
			this.flpActionReportOD.Size = new System.Drawing.Size(280, 20);
			this.flpActionReportOD.TabIndex = 24;
			// 
			// cbODReport
			// 
			this.cbODReport.AutoSize = true;
			this.cbODReport.Location = new System.Drawing.Point(3, 3);
			this.cbODReport.Name = "cbODReport";
			this.cbODReport.Size = new System.Drawing.Size(148, 17);
			this.cbODReport.TabIndex = 50;
			this.cbODReport.Text = "Отчет по мероприятиям";
			this.cbODReport.UseVisualStyleBackColor = true;
			// 
			// iconActionReportOD
			// 
			this.iconActionReportOD.Cursor = System.Windows.Forms.Cursors.Hand;
			this.iconActionReportOD.Location = new System.Drawing.Point(154, 0);
			this.iconActionReportOD.Margin = new System.Windows.Forms.Padding(0);
			this.iconActionReportOD.Name = "iconActionReportOD";
			this.iconActionReportOD.Size = new System.Drawing.Size(16, 16);
			this.iconActionReportOD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.iconActionReportOD.TabIndex = 49;
			this.iconActionReportOD.TabStop = false;
			this.toolTip.SetToolTip(this.iconActionReportOD, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет мероприятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
			this.iconActionReportOD.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Control_MouseClick);
			this.iconActionReportOD.MouseLeave += new System.EventHandler(this.Control_MouseLeave);
			// 
			// cbODMeetings
			// 
			this.cbODMeetings.AutoSize = true;
			this.cbODMeetings.Location = new System.Drawing.Point(31, 108);
			this.cbODMeetings.Name = "cbODMeetings";
			this.cbODMeetings.Size = new System.Drawing.Size(146, 17);
			this.cbODMeetings.TabIndex = 22;
			this.cbODMeetings.Text = "Проведенные собрания";
			this.cbODMeetings.UseVisualStyleBackColor = true;
			// 
			// cbODCurrent
			// 
			this.cbODCurrent.AutoSize = true;
			this.cbODCurrent.Location = new System.Drawing.Point(31, 38);
			this.cbODCurrent.Name = "cbODCurrent";
			this.cbODCurrent.Size = new System.Drawing.Size(134, 17);
			this.cbODCurrent.TabIndex = 20;
			this.cbODCurrent.Text = "Текущие требования";
			this.cbODCurrent.UseVisualStyleBackColor = true;
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(12, 13);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(274, 13);
			this.label5.TabIndex = 19;
			this.label5.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// tabProcedureVU
			// 
			this.tabProcedureVU.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureVU.Controls.Add(this.label6);
			this.tabProcedureVU.Controls.Add(this.cbVUExtended);
			this.tabProcedureVU.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureVU.Name = "tabProcedureVU";
			this.tabProcedureVU.Padding = new System.Windows.Forms.Padding(3);
			this.tabProcedureVU.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureVU.TabIndex = 5;
			this.tabProcedureVU.Text = "ВУ";
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(12, 13);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(274, 13);
			this.label6.TabIndex = 21;
			this.label6.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// cbVUExtended
			// 
			this.cbVUExtended.AutoSize = true;
			this.cbVUExtended.Location = new System.Drawing.Point(28, 38);
			this.cbVUExtended.Name = "cbVUExtended";
			this.cbVUExtended.Size = new System.Drawing.Size(146, 17);
			this.cbVUExtended.TabIndex = 20;
			this.cbVUExtended.Text = "Расширенные сведения";
			this.cbVUExtended.UseVisualStyleBackColor = true;
			// 
			// tabProcedureUD
			// 
			this.tabProcedureUD.BackColor = System.Drawing.SystemColors.Control;
			this.tabProcedureUD.Controls.Add(this.cbUDCashReceipt);
			this.tabProcedureUD.Controls.Add(this.cbUDReceiptToMainAccount);
			this.tabProcedureUD.Controls.Add(this.cbUDDebtorBankCards);
			this.tabProcedureUD.Controls.Add(this.cbUDMaritalStatusDebtor);
			this.tabProcedureUD.Controls.Add(this.cbUDProcedureDuration);
			this.tabProcedureUD.Controls.Add(this.cbUDCostsOfProcedure);
			this.tabProcedureUD.Controls.Add(this.pbUDReportHelp);
			this.tabProcedureUD.Controls.Add(this.cbUDMails);
			this.tabProcedureUD.Controls.Add(this.flowLayoutPanel1);
			this.tabProcedureUD.Controls.Add(this.flowLayoutPanel2);
			this.tabProcedureUD.Controls.Add(this.cbUDLivingWage);
			this.tabProcedureUD.Controls.Add(this.cbUDMeetings);
			this.tabProcedureUD.Controls.Add(this.label7);
			this.tabProcedureUD.Location = new System.Drawing.Point(4, 22);
			this.tabProcedureUD.Name = "tabProcedureUD";
			this.tabProcedureUD.Size = new System.Drawing.Size(520, 299);
			this.tabProcedureUD.TabIndex = 6;
			this.tabProcedureUD.Text = "УД";
			// 
			// cbUDCashReceipt
			// 
			this.cbUDCashReceipt.AutoSize = true;
			this.cbUDCashReceipt.Location = new System.Drawing.Point(30, 129);
			this.cbUDCashReceipt.Name = "cbUDCashReceipt";
			this.cbUDCashReceipt.Size = new System.Drawing.Size(189, 17);
			this.cbUDCashReceipt.TabIndex = 64;
			this.cbUDCashReceipt.Text = "Поступления наличных средств";
			this.cbUDCashReceipt.UseVisualStyleBackColor = true;
			// 
			// cbUDReceiptToMainAccount
			// 
			this.cbUDReceiptToMainAccount.AutoSize = true;
			this.cbUDReceiptToMainAccount.Location = new System.Drawing.Point(30, 106);
			this.cbUDReceiptToMainAccount.Name = "cbUDReceiptToMainAccount";
			this.cbUDReceiptToMainAccount.Size = new System.Drawing.Size(183, 17);
			this.cbUDReceiptToMainAccount.TabIndex = 63;
			this.cbUDReceiptToMainAccount.Text = "Поступления на основной счет";
			this.cbUDReceiptToMainAccount.UseVisualStyleBackColor = true;
			// 
			// cbUDDebtorBankCards
			// 
			this.cbUDDebtorBankCards.AutoSize = true;
			this.cbUDDebtorBankCards.Location = new System.Drawing.Point(30, 83);
			this.cbUDDebtorBankCards.Name = "cbUDDebtorBankCards";
			this.cbUDDebtorBankCards.Size = new System.Drawing.Size(174, 17);
			this.cbUDDebtorBankCards.TabIndex = 62;
			this.cbUDDebtorBankCards.Text = "Банковские карты должника";
			this.cbUDDebtorBankCards.UseVisualStyleBackColor = true;
			// 
			// cbUDMaritalStatusDebtor
			// 
			this.cbUDMaritalStatusDebtor.AutoSize = true;
			this.cbUDMaritalStatusDebtor.Location = new System.Drawing.Point(30, 60);
			this.cbUDMaritalStatusDebtor.Name = "cbUDMaritalStatusDebtor";
			this.cbUDMaritalStatusDebtor.Size = new System.Drawing.Size(168, 17);
			this.cbUDMaritalStatusDebtor.TabIndex = 61;
			this.cbUDMaritalStatusDebtor.Text = "Семейный статус должника";
			this.cbUDMaritalStatusDebtor.UseVisualStyleBackColor = true;
			// 
			// cbUDProcedureDuration
			// 
			this.cbUDProcedureDuration.AutoSize = true;
			this.cbUDProcedureDuration.Location = new System.Drawing.Point(30, 37);
			this.cbUDProcedureDuration.Name = "cbUDProcedureDuration";
			this.cbUDProcedureDuration.Size = new System.Drawing.Size(111, 17);
			this.cbUDProcedureDuration.TabIndex = 60;
			this.cbUDProcedureDuration.Text = "Срок процедуры";
			this.cbUDProcedureDuration.UseVisualStyleBackColor = true;
			// 
			// cbUDCostsOfProcedure
			// 
			this.cbUDCostsOfProcedure.AutoSize = true;
			this.cbUDCostsOfProcedure.Location = new System.Drawing.Point(30, 175);
			this.cbUDCostsOfProcedure.Name = "cbUDCostsOfProcedure";
			this.cbUDCostsOfProcedure.Size = new System.Drawing.Size(143, 17);
			this.cbUDCostsOfProcedure.TabIndex = 59;
			this.cbUDCostsOfProcedure.Text = "Расходы на процедуру";
			this.cbUDCostsOfProcedure.UseVisualStyleBackColor = true;
			// 
			// pbUDReportHelp
			// 
			this.pbUDReportHelp.Cursor = System.Windows.Forms.Cursors.Hand;
			this.pbUDReportHelp.Location = new System.Drawing.Point(179, 195);
			this.pbUDReportHelp.Margin = new System.Windows.Forms.Padding(0);
			this.pbUDReportHelp.Name = "pbUDReportHelp";
			this.pbUDReportHelp.Size = new System.Drawing.Size(16, 16);
			this.pbUDReportHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pbUDReportHelp.TabIndex = 58;
			this.pbUDReportHelp.TabStop = false;
			this.toolTip.SetToolTip(this.pbUDReportHelp, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет мероприятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
			// 
			// cbUDMails
			// 
			this.cbUDMails.AutoSize = true;
			this.cbUDMails.Location = new System.Drawing.Point(30, 244);
			this.cbUDMails.Name = "cbUDMails";
			this.cbUDMails.Size = new System.Drawing.Size(239, 17);
			this.cbUDMails.TabIndex = 56;
			this.cbUDMails.Text = "Исходящая / входящая корреспонденция";
			this.cbUDMails.UseVisualStyleBackColor = true;
			// 
			// flowLayoutPanel1
			// 
			this.flowLayoutPanel1.Controls.Add(this.cbUDOther);
			this.flowLayoutPanel1.Controls.Add(this.UDOtherDataIcon);
			this.flowLayoutPanel1.Location = new System.Drawing.Point(27, 266);
			this.flowLayoutPanel1.Name = "flowLayoutPanel1";
			this.flowLayoutPanel1.Size = new System.Drawing.Size(280, 20);
			this.flowLayoutPanel1.TabIndex = 55;
			// 
			// cbUDOther
			// 
			this.cbUDOther.AutoSize = true;
			this.cbUDOther.Location = new System.Drawing.Point(3, 3);
			this.cbUDOther.Name = "cbUDOther";
			this.cbUDOther.Size = new System.Drawing.Size(95, 17);
			this.cbUDOther.TabIndex = 52;
			this.cbUDOther.Text = "Иные данные";
			this.cbUDOther.UseVisualStyleBackColor = true;
			// 
			// UDOtherDataIcon
			// 
			this.UDOtherDataIcon.Cursor = System.Windows.Forms.Cursors.Hand;
			this.UDOtherDataIcon.Location = new System.Drawing.Point(101, 0);
			this.UDOtherDataIcon.Margin = new System.Windows.Forms.Padding(0);
			this.UDOtherDataIcon.Name = "pbUDOtherHelp";
			this.UDOtherDataIcon.Size = new System.Drawing.Size(16, 16);
			this.UDOtherDataIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.UDOtherDataIcon.TabIndex = 51;
			this.UDOtherDataIcon.TabStop = false;
			this.toolTip.SetToolTip(this.UDOtherDataIcon, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nрасположенной в свойствах процедуры\r\n");
			// 
			// flowLayoutPanel2
			// 
			this.flowLayoutPanel2.Controls.Add(this.cbUDReport);
			this.flowLayoutPanel2.Location = new System.Drawing.Point(27, 197);
			this.flowLayoutPanel2.Name = "flowLayoutPanel2";
			this.flowLayoutPanel2.Size = new System.Drawing.Size(280, 20);
			this.flowLayoutPanel2.TabIndex = 54;
			// 
			// cbUDReport
			// 
			this.cbUDReport.AutoSize = true;
			this.cbUDReport.Location = new System.Drawing.Point(3, 3);
			this.cbUDReport.Name = "cbUDReport";
			this.cbUDReport.Size = new System.Drawing.Size(148, 17);
			this.cbUDReport.TabIndex = 50;
			this.cbUDReport.Text = "Отчет по мероприятиям";
			this.cbUDReport.UseVisualStyleBackColor = true;
			// 
			// cbUDLivingWage
			// 
			this.cbUDLivingWage.AutoSize = true;
			this.cbUDLivingWage.Location = new System.Drawing.Point(30, 152);
			this.cbUDLivingWage.Name = "cbUDLivingWage";
			this.cbUDLivingWage.Size = new System.Drawing.Size(199, 17);
			this.cbUDLivingWage.TabIndex = 53;
			this.cbUDLivingWage.Text = "Выплаты прожиточного минимума";
			this.cbUDLivingWage.UseVisualStyleBackColor = true;
			// 
			// cbUDMeetings
			// 
			this.cbUDMeetings.AutoSize = true;
			this.cbUDMeetings.Location = new System.Drawing.Point(30, 221);
			this.cbUDMeetings.Name = "cbUDMeetings";
			this.cbUDMeetings.Size = new System.Drawing.Size(146, 17);
			this.cbUDMeetings.TabIndex = 52;
			this.cbUDMeetings.Text = "Проведенные собрания";
			this.cbUDMeetings.UseVisualStyleBackColor = true;
			// 
			// label7
			// 
			this.label7.AutoSize = true;
			this.label7.Location = new System.Drawing.Point(12, 13);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(274, 13);
			this.label7.TabIndex = 50;
			this.label7.Text = "В отчете АУ в разделе \"Иные сведения\" указывать:";
			// 
			// pnlButton
			// 
			this.pnlButton.Controls.Add(this.btnOK);
			this.pnlButton.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlButton.Location = new System.Drawing.Point(0, 325);
			this.pnlButton.Name = "pnlButton";
			this.pnlButton.Size = new System.Drawing.Size(528, 41);
			this.pnlButton.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(441, 9);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 0;
			this.btnOK.Text = "ОК";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// FormManagerReportSettings
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.ClientSize = new System.Drawing.Size(528, 366);
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.pnlButton);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(540, 330);
			this.Name = "FormManagerReportSettings";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Настройка формирования иных сведений в отчете АУ";
			this.Load += new System.EventHandler(this.FormManagerReportSettings_Load);
			this.pnlMain.ResumeLayout(false);
			this.tabCntProcedures.ResumeLayout(false);
			this.tabProcedureN.ResumeLayout(false);
			this.tabProcedureN.PerformLayout();
			this.flpOtherDataN.ResumeLayout(false);
			this.flpOtherDataN.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.NOtherDataIcon)).EndInit();
			this.flpActionReportN.ResumeLayout(false);
			this.flpActionReportN.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportN)).EndInit();
			this.tabProcedureKP.ResumeLayout(false);
			this.tabProcedureKP.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportKP)).EndInit();
			this.fplOtherDataKP.ResumeLayout(false);
			this.fplOtherDataKP.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.KPOtherDataIcon)).EndInit();
			this.tabProcedureRD.ResumeLayout(false);
			this.tabProcedureRD.PerformLayout();
			this.flpOtherDataRD.ResumeLayout(false);
			this.flpOtherDataRD.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.RDOtherDataIcon)).EndInit();
			this.flpActionReportRD.ResumeLayout(false);
			this.flpActionReportRD.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportRD)).EndInit();
			this.tabProcedureRI.ResumeLayout(false);
			this.tabProcedureRI.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportRI)).EndInit();
			this.flpOtherDataRI.ResumeLayout(false);
			this.flpOtherDataRI.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.RIOtherDataIcon)).EndInit();
			this.flpActionReportRI.ResumeLayout(false);
			this.flpActionReportRI.PerformLayout();
			this.tabProcedureOD.ResumeLayout(false);
			this.tabProcedureOD.PerformLayout();
			this.flpOtherDataOD.ResumeLayout(false);
			this.flpOtherDataOD.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.ODOtherDataIcon)).EndInit();
			this.flpActionReportOD.ResumeLayout(false);
			this.flpActionReportOD.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconActionReportOD)).EndInit();
			this.tabProcedureVU.ResumeLayout(false);
			this.tabProcedureVU.PerformLayout();
			this.tabProcedureUD.ResumeLayout(false);
			this.tabProcedureUD.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pbUDReportHelp)).EndInit();
			this.flowLayoutPanel1.ResumeLayout(false);
			this.flowLayoutPanel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.UDOtherDataIcon)).EndInit();
			this.flowLayoutPanel2.ResumeLayout(false);
			this.flowLayoutPanel2.PerformLayout();
			this.pnlButton.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion

		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.TabControl tabCntProcedures;
		private System.Windows.Forms.TabPage tabProcedureN;
		private System.Windows.Forms.TabPage tabProcedureKP;
		private System.Windows.Forms.TabPage tabProcedureRD;
		private System.Windows.Forms.TabPage tabProcedureRI;
		private System.Windows.Forms.TabPage tabProcedureOD;
		private System.Windows.Forms.Panel pnlButton;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.CheckBox cbNMeetings;
		private System.Windows.Forms.CheckBox cbNCurrent;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.CheckBox cbKPMeetings;
		private System.Windows.Forms.CheckBox cbKPCurrent;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.CheckBox cbNExprense;
		private System.Windows.Forms.CheckBox cbRDExpense;
		private System.Windows.Forms.CheckBox cbRDMeetins;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.CheckBox cbRILivingWage;
		private System.Windows.Forms.CheckBox cbRIMeetings;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.CheckBox cbNSubsidiary;
		private System.Windows.Forms.CheckBox cbODMeetings;
		private System.Windows.Forms.CheckBox cbODCurrent;
		private System.Windows.Forms.TabPage tabProcedureVU;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.CheckBox cbVUExtended;
		private System.Windows.Forms.FlowLayoutPanel flpOtherDataN;
		private System.Windows.Forms.FlowLayoutPanel flpActionReportN;
		private System.Windows.Forms.ToolTip toolTip;
		private System.Windows.Forms.CheckBox cbNOther;
		private System.Windows.Forms.CheckBox cbNReport;
		internal System.Windows.Forms.PictureBox NOtherDataIcon;
		protected System.Windows.Forms.PictureBox iconActionReportN;
		private System.Windows.Forms.FlowLayoutPanel fplOtherDataKP;
		private System.Windows.Forms.FlowLayoutPanel flpActionReportKP;
		protected System.Windows.Forms.PictureBox iconActionReportKP;
		internal System.Windows.Forms.PictureBox KPOtherDataIcon;
		private System.Windows.Forms.FlowLayoutPanel flpOtherDataRD;
		internal System.Windows.Forms.PictureBox RDOtherDataIcon;
		private System.Windows.Forms.FlowLayoutPanel flpActionReportRD;
		protected System.Windows.Forms.PictureBox iconActionReportRD;
		private System.Windows.Forms.FlowLayoutPanel flpOtherDataRI;
		internal System.Windows.Forms.PictureBox RIOtherDataIcon;
		private System.Windows.Forms.FlowLayoutPanel flpActionReportRI;
		protected System.Windows.Forms.PictureBox iconActionReportRI;
		private System.Windows.Forms.FlowLayoutPanel flpOtherDataOD;
		internal System.Windows.Forms.PictureBox ODOtherDataIcon;
		private System.Windows.Forms.FlowLayoutPanel flpActionReportOD;
		protected System.Windows.Forms.PictureBox iconActionReportOD;
		private System.Windows.Forms.CheckBox cbKPOther;
		private System.Windows.Forms.CheckBox cbKPReport;
		private System.Windows.Forms.CheckBox cbRDOther;
		private System.Windows.Forms.CheckBox cbRDReport;
		private System.Windows.Forms.CheckBox cbRIOther;
		private System.Windows.Forms.CheckBox cbRIReport;
		private System.Windows.Forms.CheckBox cbODOther;
		private System.Windows.Forms.CheckBox cbODReport;
		private System.Windows.Forms.CheckBox cbNMails;
		private System.Windows.Forms.CheckBox cbKPMails;
		private System.Windows.Forms.CheckBox cbRDMails;
		private System.Windows.Forms.CheckBox cbRIMails;
		private System.Windows.Forms.CheckBox cbODMails;
		private System.Windows.Forms.CheckBox cbKPExceptionsFromKM;
		private System.Windows.Forms.CheckBox cbODExceptionsFromKM;
		private System.Windows.Forms.TabPage tabProcedureUD;
		protected System.Windows.Forms.PictureBox pbUDReportHelp;
		private System.Windows.Forms.CheckBox cbUDMails;
		private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
		private System.Windows.Forms.CheckBox cbUDOther;
		internal System.Windows.Forms.PictureBox UDOtherDataIcon;
		private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
		private System.Windows.Forms.CheckBox cbUDReport;
		private System.Windows.Forms.CheckBox cbUDLivingWage;
		private System.Windows.Forms.CheckBox cbUDMeetings;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.CheckBox cbRDMaritalStatusDebtor;
		private System.Windows.Forms.CheckBox cbRICostsOfProcedure;
		private System.Windows.Forms.CheckBox cbUDCostsOfProcedure;
		private System.Windows.Forms.CheckBox cbRIReceiptToMainAccount;
		private System.Windows.Forms.CheckBox cbRIDebtorBankCards;
		private System.Windows.Forms.CheckBox cbRIMaritalStatusDebtor;
		private System.Windows.Forms.CheckBox cbRIProcedureDuration;
		private System.Windows.Forms.CheckBox cbRICashReceipt;
		private System.Windows.Forms.CheckBox cbUDCashReceipt;
		private System.Windows.Forms.CheckBox cbUDReceiptToMainAccount;
		private System.Windows.Forms.CheckBox cbUDDebtorBankCards;
		private System.Windows.Forms.CheckBox cbUDMaritalStatusDebtor;
		private System.Windows.Forms.CheckBox cbUDProcedureDuration;
	}
}
