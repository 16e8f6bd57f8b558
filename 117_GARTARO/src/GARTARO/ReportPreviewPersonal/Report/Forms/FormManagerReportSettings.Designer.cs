namespace GARTARO.ReportPreviewPersonal.Report.Forms
{
    partial class FormManagerReportSettings
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tabCntProcedures = new System.Windows.Forms.TabControl();
            this.tabProcedureN = new System.Windows.Forms.TabPage();
            this.cbNMails = new System.Windows.Forms.CheckBox();
            this.flpOtherDataN = new System.Windows.Forms.FlowLayoutPanel();
            this.cbNOther = new System.Windows.Forms.CheckBox();
            this.iconOtherDataN = new System.Windows.Forms.PictureBox();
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
            this.iconOtherDataKP = new System.Windows.Forms.PictureBox();
            this.flpActionReportKP = new System.Windows.Forms.FlowLayoutPanel();
            this.cbKPMeetings = new System.Windows.Forms.CheckBox();
            this.cbKPCurrent = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tabProcedureRD = new System.Windows.Forms.TabPage();
            this.cbRDMails = new System.Windows.Forms.CheckBox();
            this.flpOtherDataRD = new System.Windows.Forms.FlowLayoutPanel();
            this.cbRDOther = new System.Windows.Forms.CheckBox();
            this.iconOtherDataRD = new System.Windows.Forms.PictureBox();
            this.flpActionReportRD = new System.Windows.Forms.FlowLayoutPanel();
            this.cbRDReport = new System.Windows.Forms.CheckBox();
            this.iconActionReportRD = new System.Windows.Forms.PictureBox();
            this.cbRDExpense = new System.Windows.Forms.CheckBox();
            this.cbRDMeetins = new System.Windows.Forms.CheckBox();
            this.cbRDCurrent = new System.Windows.Forms.CheckBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tabProcedureRI = new System.Windows.Forms.TabPage();
            this.cbRIExceptionsFromKM = new System.Windows.Forms.CheckBox();
            this.iconActionReportRI = new System.Windows.Forms.PictureBox();
            this.cbRIMails = new System.Windows.Forms.CheckBox();
            this.flpOtherDataRI = new System.Windows.Forms.FlowLayoutPanel();
            this.cbRIOther = new System.Windows.Forms.CheckBox();
            this.iconOtherDataRI = new System.Windows.Forms.PictureBox();
            this.flpActionReportRI = new System.Windows.Forms.FlowLayoutPanel();
            this.cbRIReport = new System.Windows.Forms.CheckBox();
            this.cbRILivingWage = new System.Windows.Forms.CheckBox();
            this.cbRIMeetings = new System.Windows.Forms.CheckBox();
            this.cbRICurrent = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.tabProcedureOD = new System.Windows.Forms.TabPage();
            this.cbODExceptionsFromKM = new System.Windows.Forms.CheckBox();
            this.cbODMails = new System.Windows.Forms.CheckBox();
            this.flpOtherDataOD = new System.Windows.Forms.FlowLayoutPanel();
            this.cbODOther = new System.Windows.Forms.CheckBox();
            this.iconOtherDataOD = new System.Windows.Forms.PictureBox();
            this.flpActionReportOD = new System.Windows.Forms.FlowLayoutPanel();
            this.cbODReport = new System.Windows.Forms.CheckBox();
            this.iconActionReportOD = new System.Windows.Forms.PictureBox();
            this.cbODMeetings = new System.Windows.Forms.CheckBox();
            this.cbODCurrent = new System.Windows.Forms.CheckBox();
            this.label5 = new System.Windows.Forms.Label();
            this.tabProcedureVU = new System.Windows.Forms.TabPage();
            this.label6 = new System.Windows.Forms.Label();
            this.cbVUExtended = new System.Windows.Forms.CheckBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.tabProcedureUD = new System.Windows.Forms.TabPage();
            this.cbUDExceptionsFromKM = new System.Windows.Forms.CheckBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.cbUDMails = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.cbUDOther = new System.Windows.Forms.CheckBox();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.cbUDReport = new System.Windows.Forms.CheckBox();
            this.cbUDLivingWage = new System.Windows.Forms.CheckBox();
            this.cbUDMeetings = new System.Windows.Forms.CheckBox();
            this.cbUDCurrent = new System.Windows.Forms.CheckBox();
            this.label7 = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.tabCntProcedures.SuspendLayout();
            this.tabProcedureN.SuspendLayout();
            this.flpOtherDataN.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataN)).BeginInit();
            this.flpActionReportN.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportN)).BeginInit();
            this.tabProcedureKP.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportKP)).BeginInit();
            this.fplOtherDataKP.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataKP)).BeginInit();
            this.tabProcedureRD.SuspendLayout();
            this.flpOtherDataRD.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataRD)).BeginInit();
            this.flpActionReportRD.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportRD)).BeginInit();
            this.tabProcedureRI.SuspendLayout();
            this.flpOtherDataRI.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataRI)).BeginInit();
            this.flpActionReportRI.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportRI)).BeginInit();
            this.tabProcedureOD.SuspendLayout();
            this.flpOtherDataOD.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataOD)).BeginInit();
            this.flpActionReportOD.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportOD)).BeginInit();
            this.tabProcedureVU.SuspendLayout();
            this.panel2.SuspendLayout();
            this.tabProcedureUD.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.flowLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.flowLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.tabCntProcedures);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(528, 250);
            this.panel1.TabIndex = 0;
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
            this.tabCntProcedures.Size = new System.Drawing.Size(528, 250);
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
            this.tabProcedureN.Size = new System.Drawing.Size(520, 224);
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
            this.flpOtherDataN.Controls.Add(this.iconOtherDataN);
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
            // iconOtherDataN
            // 
            this.iconOtherDataN.Cursor = System.Windows.Forms.Cursors.Hand;
            this.iconOtherDataN.Location = new System.Drawing.Point(101, 0);
            this.iconOtherDataN.Margin = new System.Windows.Forms.Padding(0);
            this.iconOtherDataN.Name = "iconOtherDataN";
            this.iconOtherDataN.Size = new System.Drawing.Size(16, 16);
            this.iconOtherDataN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconOtherDataN.TabIndex = 50;
            this.iconOtherDataN.TabStop = false;
            this.toolTip.SetToolTip(this.iconOtherDataN, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данные\",\r\nр" +
        "асположенной в свойствах процедуры\r\n");
            this.iconOtherDataN.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconOtherDataN.MouseLeave += new System.EventHandler(this.toolTip_Hide);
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
            this.toolTip.SetToolTip(this.iconActionReportN, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет меро" +
        "приятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
            this.iconActionReportN.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconActionReportN.MouseLeave += new System.EventHandler(this.toolTip_Hide);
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
            this.tabProcedureKP.Size = new System.Drawing.Size(520, 224);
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
            this.toolTip.SetToolTip(this.iconActionReportKP, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет меро" +
        "приятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
            this.iconActionReportKP.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconActionReportKP.MouseLeave += new System.EventHandler(this.toolTip_Hide);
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
            this.fplOtherDataKP.Controls.Add(this.iconOtherDataKP);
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
            // iconOtherDataKP
            // 
            this.iconOtherDataKP.Cursor = System.Windows.Forms.Cursors.Hand;
            this.iconOtherDataKP.Location = new System.Drawing.Point(101, 0);
            this.iconOtherDataKP.Margin = new System.Windows.Forms.Padding(0);
            this.iconOtherDataKP.Name = "iconOtherDataKP";
            this.iconOtherDataKP.Size = new System.Drawing.Size(16, 16);
            this.iconOtherDataKP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconOtherDataKP.TabIndex = 51;
            this.iconOtherDataKP.TabStop = false;
            this.toolTip.SetToolTip(this.iconOtherDataKP, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данны" +
        "е\",\r\nрасположенной в свойствах процедуры\r\n");
            this.iconOtherDataKP.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconOtherDataKP.MouseLeave += new System.EventHandler(this.toolTip_Hide);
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
            this.tabProcedureRD.Controls.Add(this.cbRDMails);
            this.tabProcedureRD.Controls.Add(this.flpOtherDataRD);
            this.tabProcedureRD.Controls.Add(this.flpActionReportRD);
            this.tabProcedureRD.Controls.Add(this.cbRDExpense);
            this.tabProcedureRD.Controls.Add(this.cbRDMeetins);
            this.tabProcedureRD.Controls.Add(this.cbRDCurrent);
            this.tabProcedureRD.Controls.Add(this.label3);
            this.tabProcedureRD.Location = new System.Drawing.Point(4, 22);
            this.tabProcedureRD.Name = "tabProcedureRD";
            this.tabProcedureRD.Size = new System.Drawing.Size(520, 224);
            this.tabProcedureRD.TabIndex = 2;
            this.tabProcedureRD.Text = "РД";
            // 
            // cbRDMails
            // 
            this.cbRDMails.AutoSize = true;
            this.cbRDMails.Location = new System.Drawing.Point(28, 130);
            this.cbRDMails.Name = "cbRDMails";
            this.cbRDMails.Size = new System.Drawing.Size(239, 17);
            this.cbRDMails.TabIndex = 18;
            this.cbRDMails.Text = "Исходящая / входящая корреспонденция";
            this.cbRDMails.UseVisualStyleBackColor = true;
            // 
            // flpOtherDataRD
            // 
            this.flpOtherDataRD.Controls.Add(this.cbRDOther);
            this.flpOtherDataRD.Controls.Add(this.iconOtherDataRD);
            this.flpOtherDataRD.Location = new System.Drawing.Point(25, 152);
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
            // iconOtherDataRD
            // 
            this.iconOtherDataRD.Cursor = System.Windows.Forms.Cursors.Hand;
            this.iconOtherDataRD.Location = new System.Drawing.Point(101, 0);
            this.iconOtherDataRD.Margin = new System.Windows.Forms.Padding(0);
            this.iconOtherDataRD.Name = "iconOtherDataRD";
            this.iconOtherDataRD.Size = new System.Drawing.Size(16, 16);
            this.iconOtherDataRD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconOtherDataRD.TabIndex = 51;
            this.iconOtherDataRD.TabStop = false;
            this.toolTip.SetToolTip(this.iconOtherDataRD, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данны" +
        "е\",\r\nрасположенной в свойствах процедуры\r\n");
            this.iconOtherDataRD.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconOtherDataRD.MouseLeave += new System.EventHandler(this.toolTip_Hide);
            // 
            // flpActionReportRD
            // 
            this.flpActionReportRD.Controls.Add(this.cbRDReport);
            this.flpActionReportRD.Controls.Add(this.iconActionReportRD);
            this.flpActionReportRD.Location = new System.Drawing.Point(25, 83);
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
            this.toolTip.SetToolTip(this.iconActionReportRD, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет меро" +
        "приятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
            this.iconActionReportRD.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconActionReportRD.MouseLeave += new System.EventHandler(this.toolTip_Hide);
            // 
            // cbRDExpense
            // 
            this.cbRDExpense.AutoSize = true;
            this.cbRDExpense.Location = new System.Drawing.Point(28, 38);
            this.cbRDExpense.Name = "cbRDExpense";
            this.cbRDExpense.Size = new System.Drawing.Size(143, 17);
            this.cbRDExpense.TabIndex = 15;
            this.cbRDExpense.Text = "Расходы на процедуру";
            this.cbRDExpense.UseVisualStyleBackColor = true;
            // 
            // cbRDMeetins
            // 
            this.cbRDMeetins.AutoSize = true;
            this.cbRDMeetins.Location = new System.Drawing.Point(28, 107);
            this.cbRDMeetins.Name = "cbRDMeetins";
            this.cbRDMeetins.Size = new System.Drawing.Size(146, 17);
            this.cbRDMeetins.TabIndex = 13;
            this.cbRDMeetins.Text = "Проведенные собрания";
            this.cbRDMeetins.UseVisualStyleBackColor = true;
            // 
            // cbRDCurrent
            // 
            this.cbRDCurrent.AutoSize = true;
            this.cbRDCurrent.Location = new System.Drawing.Point(28, 61);
            this.cbRDCurrent.Name = "cbRDCurrent";
            this.cbRDCurrent.Size = new System.Drawing.Size(134, 17);
            this.cbRDCurrent.TabIndex = 11;
            this.cbRDCurrent.Text = "Текущие требования";
            this.cbRDCurrent.UseVisualStyleBackColor = true;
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
            this.tabProcedureRI.Controls.Add(this.cbRIExceptionsFromKM);
            this.tabProcedureRI.Controls.Add(this.iconActionReportRI);
            this.tabProcedureRI.Controls.Add(this.cbRIMails);
            this.tabProcedureRI.Controls.Add(this.flpOtherDataRI);
            this.tabProcedureRI.Controls.Add(this.flpActionReportRI);
            this.tabProcedureRI.Controls.Add(this.cbRILivingWage);
            this.tabProcedureRI.Controls.Add(this.cbRIMeetings);
            this.tabProcedureRI.Controls.Add(this.cbRICurrent);
            this.tabProcedureRI.Controls.Add(this.label4);
            this.tabProcedureRI.Location = new System.Drawing.Point(4, 22);
            this.tabProcedureRI.Name = "tabProcedureRI";
            this.tabProcedureRI.Size = new System.Drawing.Size(520, 224);
            this.tabProcedureRI.TabIndex = 3;
            this.tabProcedureRI.Text = "РИ";
            // 
            // cbRIExceptionsFromKM
            // 
            this.cbRIExceptionsFromKM.AutoSize = true;
            this.cbRIExceptionsFromKM.Location = new System.Drawing.Point(30, 81);
            this.cbRIExceptionsFromKM.Name = "cbRIExceptionsFromKM";
            this.cbRIExceptionsFromKM.Size = new System.Drawing.Size(255, 17);
            this.cbRIExceptionsFromKM.TabIndex = 25;
            this.cbRIExceptionsFromKM.Text = "Основания исключения из конкурсной массы";
            this.cbRIExceptionsFromKM.UseVisualStyleBackColor = true;
            // 
            // iconActionReportRI
            // 
            this.iconActionReportRI.Cursor = System.Windows.Forms.Cursors.Hand;
            this.iconActionReportRI.Location = new System.Drawing.Point(179, 101);
            this.iconActionReportRI.Margin = new System.Windows.Forms.Padding(0);
            this.iconActionReportRI.Name = "iconActionReportRI";
            this.iconActionReportRI.Size = new System.Drawing.Size(16, 16);
            this.iconActionReportRI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconActionReportRI.TabIndex = 49;
            this.iconActionReportRI.TabStop = false;
            this.toolTip.SetToolTip(this.iconActionReportRI, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет меро" +
        "приятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
            this.iconActionReportRI.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconActionReportRI.MouseLeave += new System.EventHandler(this.toolTip_Hide);
            // 
            // cbRIMails
            // 
            this.cbRIMails.AutoSize = true;
            this.cbRIMails.Location = new System.Drawing.Point(30, 147);
            this.cbRIMails.Name = "cbRIMails";
            this.cbRIMails.Size = new System.Drawing.Size(239, 17);
            this.cbRIMails.TabIndex = 24;
            this.cbRIMails.Text = "Исходящая / входящая корреспонденция";
            this.cbRIMails.UseVisualStyleBackColor = true;
            // 
            // flpOtherDataRI
            // 
            this.flpOtherDataRI.Controls.Add(this.cbRIOther);
            this.flpOtherDataRI.Controls.Add(this.iconOtherDataRI);
            this.flpOtherDataRI.Location = new System.Drawing.Point(27, 170);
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
            // iconOtherDataRI
            // 
            this.iconOtherDataRI.Cursor = System.Windows.Forms.Cursors.Hand;
            this.iconOtherDataRI.Location = new System.Drawing.Point(101, 0);
            this.iconOtherDataRI.Margin = new System.Windows.Forms.Padding(0);
            this.iconOtherDataRI.Name = "iconOtherDataRI";
            this.iconOtherDataRI.Size = new System.Drawing.Size(16, 16);
            this.iconOtherDataRI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconOtherDataRI.TabIndex = 51;
            this.iconOtherDataRI.TabStop = false;
            this.toolTip.SetToolTip(this.iconOtherDataRI, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данны" +
        "е\",\r\nрасположенной в свойствах процедуры\r\n");
            this.iconOtherDataRI.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconOtherDataRI.MouseLeave += new System.EventHandler(this.toolTip_Hide);
            // 
            // flpActionReportRI
            // 
            this.flpActionReportRI.Controls.Add(this.cbRIReport);
            this.flpActionReportRI.Location = new System.Drawing.Point(27, 101);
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
            this.cbRILivingWage.Location = new System.Drawing.Point(30, 58);
            this.cbRILivingWage.Name = "cbRILivingWage";
            this.cbRILivingWage.Size = new System.Drawing.Size(199, 17);
            this.cbRILivingWage.TabIndex = 21;
            this.cbRILivingWage.Text = "Выплаты прожиточного минимума";
            this.cbRILivingWage.UseVisualStyleBackColor = true;
            // 
            // cbRIMeetings
            // 
            this.cbRIMeetings.AutoSize = true;
            this.cbRIMeetings.Location = new System.Drawing.Point(30, 127);
            this.cbRIMeetings.Name = "cbRIMeetings";
            this.cbRIMeetings.Size = new System.Drawing.Size(146, 17);
            this.cbRIMeetings.TabIndex = 19;
            this.cbRIMeetings.Text = "Проведенные собрания";
            this.cbRIMeetings.UseVisualStyleBackColor = true;
            // 
            // cbRICurrent
            // 
            this.cbRICurrent.AutoSize = true;
            this.cbRICurrent.Location = new System.Drawing.Point(30, 35);
            this.cbRICurrent.Name = "cbRICurrent";
            this.cbRICurrent.Size = new System.Drawing.Size(134, 17);
            this.cbRICurrent.TabIndex = 17;
            this.cbRICurrent.Text = "Текущие требования";
            this.cbRICurrent.UseVisualStyleBackColor = true;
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
            this.tabProcedureOD.Size = new System.Drawing.Size(520, 224);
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
            this.flpOtherDataOD.Controls.Add(this.iconOtherDataOD);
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
            // iconOtherDataOD
            // 
            this.iconOtherDataOD.Cursor = System.Windows.Forms.Cursors.Hand;
            this.iconOtherDataOD.Location = new System.Drawing.Point(101, 0);
            this.iconOtherDataOD.Margin = new System.Windows.Forms.Padding(0);
            this.iconOtherDataOD.Name = "iconOtherDataOD";
            this.iconOtherDataOD.Size = new System.Drawing.Size(16, 16);
            this.iconOtherDataOD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconOtherDataOD.TabIndex = 51;
            this.iconOtherDataOD.TabStop = false;
            this.toolTip.SetToolTip(this.iconOtherDataOD, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данны" +
        "е\",\r\nрасположенной в свойствах процедуры");
            this.iconOtherDataOD.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconOtherDataOD.MouseLeave += new System.EventHandler(this.toolTip_Hide);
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
            this.toolTip.SetToolTip(this.iconActionReportOD, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет меро" +
        "приятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
            this.iconActionReportOD.MouseClick += new System.Windows.Forms.MouseEventHandler(this.Icon_OtherAdditional_MouseClick);
            this.iconActionReportOD.MouseLeave += new System.EventHandler(this.toolTip_Hide);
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
            this.tabProcedureVU.Size = new System.Drawing.Size(520, 224);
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
            // panel2
            // 
            this.panel2.Controls.Add(this.btnOK);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(0, 250);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(528, 41);
            this.panel2.TabIndex = 1;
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
            // tabProcedureUD
            // 
            this.tabProcedureUD.BackColor = System.Drawing.SystemColors.Control;
            this.tabProcedureUD.Controls.Add(this.cbUDExceptionsFromKM);
            this.tabProcedureUD.Controls.Add(this.pictureBox1);
            this.tabProcedureUD.Controls.Add(this.cbUDMails);
            this.tabProcedureUD.Controls.Add(this.flowLayoutPanel1);
            this.tabProcedureUD.Controls.Add(this.flowLayoutPanel2);
            this.tabProcedureUD.Controls.Add(this.cbUDLivingWage);
            this.tabProcedureUD.Controls.Add(this.cbUDMeetings);
            this.tabProcedureUD.Controls.Add(this.cbUDCurrent);
            this.tabProcedureUD.Controls.Add(this.label7);
            this.tabProcedureUD.Location = new System.Drawing.Point(4, 22);
            this.tabProcedureUD.Name = "tabProcedureUD";
            this.tabProcedureUD.Size = new System.Drawing.Size(520, 224);
            this.tabProcedureUD.TabIndex = 6;
            this.tabProcedureUD.Text = "УД";
            // 
            // cbUDExceptionsFromKM
            // 
            this.cbUDExceptionsFromKM.AutoSize = true;
            this.cbUDExceptionsFromKM.Location = new System.Drawing.Point(30, 81);
            this.cbUDExceptionsFromKM.Name = "cbUDExceptionsFromKM";
            this.cbUDExceptionsFromKM.Size = new System.Drawing.Size(255, 17);
            this.cbUDExceptionsFromKM.TabIndex = 57;
            this.cbUDExceptionsFromKM.Text = "Основания исключения из конкурсной массы";
            this.cbUDExceptionsFromKM.UseVisualStyleBackColor = true;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pictureBox1.Location = new System.Drawing.Point(179, 101);
            this.pictureBox1.Margin = new System.Windows.Forms.Padding(0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(16, 16);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 58;
            this.pictureBox1.TabStop = false;
            this.toolTip.SetToolTip(this.pictureBox1, "При установленном чек-боксе в отчет АУ подтянутся \r\nсведения из вкладки \"Отчет меро" +
        "приятия\", \r\nрасположенной в свойствах мероприятия \r\nраздела \"Печать документов\"");
            // 
            // cbUDMails
            // 
            this.cbUDMails.AutoSize = true;
            this.cbUDMails.Location = new System.Drawing.Point(30, 147);
            this.cbUDMails.Name = "cbUDMails";
            this.cbUDMails.Size = new System.Drawing.Size(239, 17);
            this.cbUDMails.TabIndex = 56;
            this.cbUDMails.Text = "Исходящая / входящая корреспонденция";
            this.cbUDMails.UseVisualStyleBackColor = true;
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.Controls.Add(this.cbUDOther);
            this.flowLayoutPanel1.Controls.Add(this.pictureBox2);
            this.flowLayoutPanel1.Location = new System.Drawing.Point(27, 170);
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
            // pictureBox2
            // 
            this.pictureBox2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pictureBox2.Location = new System.Drawing.Point(101, 0);
            this.pictureBox2.Margin = new System.Windows.Forms.Padding(0);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(16, 16);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 51;
            this.pictureBox2.TabStop = false;
            this.toolTip.SetToolTip(this.pictureBox2, "При установленном чек-боксе в отчет АУ \r\nподтянутся сведения из вкладки \"Иные данны" +
        "е\",\r\nрасположенной в свойствах процедуры\r\n");
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.Controls.Add(this.cbUDReport);
            this.flowLayoutPanel2.Location = new System.Drawing.Point(27, 101);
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
            this.cbUDLivingWage.Location = new System.Drawing.Point(30, 58);
            this.cbUDLivingWage.Name = "cbUDLivingWage";
            this.cbUDLivingWage.Size = new System.Drawing.Size(199, 17);
            this.cbUDLivingWage.TabIndex = 53;
            this.cbUDLivingWage.Text = "Выплаты прожиточного минимума";
            this.cbUDLivingWage.UseVisualStyleBackColor = true;
            // 
            // cbUDMeetings
            // 
            this.cbUDMeetings.AutoSize = true;
            this.cbUDMeetings.Location = new System.Drawing.Point(30, 127);
            this.cbUDMeetings.Name = "cbUDMeetings";
            this.cbUDMeetings.Size = new System.Drawing.Size(146, 17);
            this.cbUDMeetings.TabIndex = 52;
            this.cbUDMeetings.Text = "Проведенные собрания";
            this.cbUDMeetings.UseVisualStyleBackColor = true;
            // 
            // cbUDCurrent
            // 
            this.cbUDCurrent.AutoSize = true;
            this.cbUDCurrent.Location = new System.Drawing.Point(30, 35);
            this.cbUDCurrent.Name = "cbUDCurrent";
            this.cbUDCurrent.Size = new System.Drawing.Size(134, 17);
            this.cbUDCurrent.TabIndex = 51;
            this.cbUDCurrent.Text = "Текущие требования";
            this.cbUDCurrent.UseVisualStyleBackColor = true;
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
            // FormManagerReportSettings
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.ClientSize = new System.Drawing.Size(528, 291);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel2);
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
            this.panel1.ResumeLayout(false);
            this.tabCntProcedures.ResumeLayout(false);
            this.tabProcedureN.ResumeLayout(false);
            this.tabProcedureN.PerformLayout();
            this.flpOtherDataN.ResumeLayout(false);
            this.flpOtherDataN.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataN)).EndInit();
            this.flpActionReportN.ResumeLayout(false);
            this.flpActionReportN.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportN)).EndInit();
            this.tabProcedureKP.ResumeLayout(false);
            this.tabProcedureKP.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportKP)).EndInit();
            this.fplOtherDataKP.ResumeLayout(false);
            this.fplOtherDataKP.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataKP)).EndInit();
            this.tabProcedureRD.ResumeLayout(false);
            this.tabProcedureRD.PerformLayout();
            this.flpOtherDataRD.ResumeLayout(false);
            this.flpOtherDataRD.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataRD)).EndInit();
            this.flpActionReportRD.ResumeLayout(false);
            this.flpActionReportRD.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportRD)).EndInit();
            this.tabProcedureRI.ResumeLayout(false);
            this.tabProcedureRI.PerformLayout();
            this.flpOtherDataRI.ResumeLayout(false);
            this.flpOtherDataRI.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataRI)).EndInit();
            this.flpActionReportRI.ResumeLayout(false);
            this.flpActionReportRI.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportRI)).EndInit();
            this.tabProcedureOD.ResumeLayout(false);
            this.tabProcedureOD.PerformLayout();
            this.flpOtherDataOD.ResumeLayout(false);
            this.flpOtherDataOD.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconOtherDataOD)).EndInit();
            this.flpActionReportOD.ResumeLayout(false);
            this.flpActionReportOD.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconActionReportOD)).EndInit();
            this.tabProcedureVU.ResumeLayout(false);
            this.tabProcedureVU.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.tabProcedureUD.ResumeLayout(false);
            this.tabProcedureUD.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.flowLayoutPanel2.ResumeLayout(false);
            this.flowLayoutPanel2.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TabControl tabCntProcedures;
        private System.Windows.Forms.TabPage tabProcedureN;
        private System.Windows.Forms.TabPage tabProcedureKP;
        private System.Windows.Forms.TabPage tabProcedureRD;
        private System.Windows.Forms.TabPage tabProcedureRI;
        private System.Windows.Forms.TabPage tabProcedureOD;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.CheckBox cbNMeetings;
        private System.Windows.Forms.CheckBox cbNSubsidiary;
        private System.Windows.Forms.CheckBox cbNExprense;
        private System.Windows.Forms.CheckBox cbNReport;
        private System.Windows.Forms.CheckBox cbNCurrent;
        private System.Windows.Forms.CheckBox cbNMails;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.FlowLayoutPanel flpOtherDataN;
        internal System.Windows.Forms.PictureBox iconOtherDataN;
        protected System.Windows.Forms.PictureBox iconActionReportN;
        private System.Windows.Forms.FlowLayoutPanel flpActionReportN;
        private System.Windows.Forms.FlowLayoutPanel flpActionReportKP;
        protected System.Windows.Forms.PictureBox iconActionReportKP;
        internal System.Windows.Forms.PictureBox iconOtherDataKP;
        private System.Windows.Forms.FlowLayoutPanel fplOtherDataKP;
        internal System.Windows.Forms.PictureBox iconOtherDataRD;
        private System.Windows.Forms.FlowLayoutPanel flpOtherDataRD;
        private System.Windows.Forms.FlowLayoutPanel flpActionReportRD;
        protected System.Windows.Forms.PictureBox iconActionReportRD;
        private System.Windows.Forms.FlowLayoutPanel flpActionReportRI;
        internal System.Windows.Forms.PictureBox iconOtherDataRI;
        private System.Windows.Forms.FlowLayoutPanel flpOtherDataRI;
        protected System.Windows.Forms.PictureBox iconActionReportRI;
        private System.Windows.Forms.FlowLayoutPanel flpOtherDataOD;
        internal System.Windows.Forms.PictureBox iconOtherDataOD;
        private System.Windows.Forms.FlowLayoutPanel flpActionReportOD;
        protected System.Windows.Forms.PictureBox iconActionReportOD;
        private System.Windows.Forms.CheckBox cbNOther;
        private System.Windows.Forms.CheckBox cbKPReport;
        private System.Windows.Forms.CheckBox cbKPExceptionsFromKM;
        private System.Windows.Forms.CheckBox cbKPMails;
        private System.Windows.Forms.CheckBox cbKPOther;
        private System.Windows.Forms.CheckBox cbKPMeetings;
        private System.Windows.Forms.CheckBox cbKPCurrent;
        private System.Windows.Forms.CheckBox cbRDMails;
        private System.Windows.Forms.CheckBox cbRDOther;
        private System.Windows.Forms.CheckBox cbRDReport;
        private System.Windows.Forms.CheckBox cbRDExpense;
        private System.Windows.Forms.CheckBox cbRDMeetins;
        private System.Windows.Forms.CheckBox cbRDCurrent;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox cbRIExceptionsFromKM;
        private System.Windows.Forms.CheckBox cbRIMails;
        private System.Windows.Forms.CheckBox cbRIOther;
        private System.Windows.Forms.CheckBox cbRIReport;
        private System.Windows.Forms.CheckBox cbRILivingWage;
        private System.Windows.Forms.CheckBox cbRIMeetings;
        private System.Windows.Forms.CheckBox cbRICurrent;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.CheckBox cbODExceptionsFromKM;
        private System.Windows.Forms.CheckBox cbODMails;
        private System.Windows.Forms.CheckBox cbODOther;
        private System.Windows.Forms.CheckBox cbODReport;
        private System.Windows.Forms.CheckBox cbODMeetings;
        private System.Windows.Forms.CheckBox cbODCurrent;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.TabPage tabProcedureUD;
        private System.Windows.Forms.CheckBox cbUDExceptionsFromKM;
        protected System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.CheckBox cbUDMails;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.CheckBox cbUDOther;
        internal System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private System.Windows.Forms.CheckBox cbUDReport;
        private System.Windows.Forms.CheckBox cbUDLivingWage;
        private System.Windows.Forms.CheckBox cbUDMeetings;
        private System.Windows.Forms.CheckBox cbUDCurrent;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TabPage tabProcedureVU;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.CheckBox cbVUExtended;
    }
}
