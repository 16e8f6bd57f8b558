/*
 * Edits the sender, receiver and notification-return data of one envelope and writes it back into
 * a shared Data object. The constructor snapshots that object into a private working copy; the
 * address swap, the clear links and the extra-fields dialog change the working copy, while text
 * boxes hold pending edits until OK or Apply. On save, the control values and working copy go back
 * into the original, the default addresses are persisted to Settings, and ChangeEvent fires.
 * Picking an address type from a popup changes a link label's text, whose TextChanged handler
 * reloads that block's address and index from the matching contact list.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Сводная информация о письмах
	/// </summary>
	public class FormEnvelopeData : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.Button btnOK;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Button btnApply;
		internal System.Windows.Forms.TextBox txtFromName;
		internal System.Windows.Forms.TextBox txtFromAddr;
		internal System.Windows.Forms.TextBox txtFromIndex;
		internal System.Windows.Forms.Label lOtKogo;
		internal System.Windows.Forms.Label lOtkuda;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.Label Label9;
		internal System.Windows.Forms.TextBox txtToName;
		internal System.Windows.Forms.TextBox txtToIndex;
		internal System.Windows.Forms.TextBox txtToAddr;
		internal System.Windows.Forms.Label lIndexMestaNaznachenia;
		internal System.Windows.Forms.Label lKuda;
		internal System.Windows.Forms.Label Label5;
		internal System.Windows.Forms.Label lKomu;
		private System.Windows.Forms.TextBox txtNote;
		internal System.Windows.Forms.Label lUseFrom;
		internal System.Windows.Forms.Label lUseFromPostfix;
		internal System.Windows.Forms.Label label15;
		internal System.Windows.Forms.Label label20;
		internal System.Windows.Forms.Label label21;
		internal System.Windows.Forms.Label lUseToPostfix;
		internal System.Windows.Forms.Label lUseTo;
		internal System.Windows.Forms.Label lUseNotifyPotfix;
		internal System.Windows.Forms.Label lUseNotify;
		private System.Windows.Forms.GroupBox gbFrom;
		private System.Windows.Forms.CheckBox cbOtherAddrNotify;
		private System.Windows.Forms.LinkLabel lnkImageArrowFrom;
		private System.Windows.Forms.LinkLabel lnkAddrTypeFrom;
		private System.Windows.Forms.LinkLabel lnkClearFrom;
		private System.Windows.Forms.GroupBox gbTo;
		private System.Windows.Forms.LinkLabel lnkImageArrowTo;
		private System.Windows.Forms.LinkLabel lnkAddrTypeTo;
		private System.Windows.Forms.LinkLabel lnkClearTo;
		private System.Windows.Forms.GroupBox gbNotify;
		private System.Windows.Forms.LinkLabel lnkImageArrowNotify;
		private System.Windows.Forms.LinkLabel lnkAddrTypeNotify;
		internal System.Windows.Forms.TextBox txtAddrNotify;
		private System.Windows.Forms.LinkLabel lnkClearNotify;
		private System.Windows.Forms.Label lbAddrFrom;
		private System.Windows.Forms.Label lbAddrTo;
		private System.Windows.Forms.Label lbAddrNotify;
		private System.Windows.Forms.LinkLabel lnkSwapToFrom;
		internal System.Windows.Forms.TextBox txtIndexNotify;
		/// <summary>
		/// Caller-owned data: it is written only by SaveData, apart from the contact lists it hands
		/// out at startup.
		/// </summary>
		private Data m_Data;
		/// <summary>
		/// Working copy made by CopyData; it also carries values the form has no controls for
		/// (notify "To" fields, additional postal fields).
		/// </summary>
		private Data copyData;
		internal System.Windows.Forms.Label lNote;
		private System.Windows.Forms.Label lNumber;
		private System.Windows.Forms.TextBox txtNumber;
		
		/// <summary>
		/// Флаг определяет, что необходимо показывать уведомление
		/// </summary>
		public static bool isNotify = false;

        private System.Windows.Forms.Label lblToPhone;
        private System.Windows.Forms.TextBox txtToPhone;
        private System.Windows.Forms.TextBox txtFromPhone;
        private System.Windows.Forms.Label lblFromPhone;
		
		/// <summary>
		/// Флаг определяет, что бланк конверта произвольный
		/// </summary>
		public bool isCustomBlankEnvelope = false;

		private System.Windows.Forms.TextBox txtPostOfficeName;
		private System.Windows.Forms.Label lPostOfficeName;


		/// <summary>
		/// Флаг определяет, что бланк уведомления произвольный
		/// </summary>
		public bool isCustomBlankNotification = false;

        private System.Windows.Forms.LinkLabel lnkAdditionalFields;

        private System.Windows.Forms.LinkLabel InfoSender;
        private System.Windows.Forms.LinkLabel InfoReceiver;
        /// <summary>
		/// Позиционировать ли окно
		/// </summary>
		public bool correctLocationOfFormOnLoad = true;

		/// <summary>
		/// Конструктор
		/// </summary>
		public FormEnvelopeData(Data d)
		{
			// CopyData runs before InitializeComponent because it touches only data; the
			// visibility lines must follow InitializeComponent, which creates the info links.
			m_Data = d;
			CopyData();
			InitializeComponent();
            // Each info link is shown only when the matching subject form exists, so its click
            // handler never sees a null form.
            InfoSender.Visible = m_Data.FromSubjectForm != null;
            InfoReceiver.Visible = m_Data.ToSubjectForm != null;
        }

		/// <summary>
		/// Disposes the designer component container along with the form.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
                    components.Dispose();
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEnvelopeData));
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.gbFrom = new System.Windows.Forms.GroupBox();
            this.txtFromPhone = new System.Windows.Forms.TextBox();
            this.lblFromPhone = new System.Windows.Forms.Label();
            this.cbOtherAddrNotify = new System.Windows.Forms.CheckBox();
            this.lnkImageArrowFrom = new System.Windows.Forms.LinkLabel();
            this.lUseFromPostfix = new System.Windows.Forms.Label();
            this.lnkAddrTypeFrom = new System.Windows.Forms.LinkLabel();
            this.lUseFrom = new System.Windows.Forms.Label();
            this.lnkClearFrom = new System.Windows.Forms.LinkLabel();
            this.lbAddrFrom = new System.Windows.Forms.Label();
            this.txtFromName = new System.Windows.Forms.TextBox();
            this.txtFromAddr = new System.Windows.Forms.TextBox();
            this.txtFromIndex = new System.Windows.Forms.TextBox();
            this.lOtKogo = new System.Windows.Forms.Label();
            this.lOtkuda = new System.Windows.Forms.Label();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label9 = new System.Windows.Forms.Label();
            this.gbTo = new System.Windows.Forms.GroupBox();
            this.txtToPhone = new System.Windows.Forms.TextBox();
            this.lblToPhone = new System.Windows.Forms.Label();
            this.lnkImageArrowTo = new System.Windows.Forms.LinkLabel();
            this.lUseToPostfix = new System.Windows.Forms.Label();
            this.lnkAddrTypeTo = new System.Windows.Forms.LinkLabel();
            this.lUseTo = new System.Windows.Forms.Label();
            this.txtToName = new System.Windows.Forms.TextBox();
            this.txtToIndex = new System.Windows.Forms.TextBox();
            this.txtToAddr = new System.Windows.Forms.TextBox();
            this.lIndexMestaNaznachenia = new System.Windows.Forms.Label();
            this.lKuda = new System.Windows.Forms.Label();
            this.Label5 = new System.Windows.Forms.Label();
            this.lKomu = new System.Windows.Forms.Label();
            this.lbAddrTo = new System.Windows.Forms.Label();
            this.lnkClearTo = new System.Windows.Forms.LinkLabel();
            this.gbNotify = new System.Windows.Forms.GroupBox();
            this.lnkImageArrowNotify = new System.Windows.Forms.LinkLabel();
            this.lUseNotifyPotfix = new System.Windows.Forms.Label();
            this.lnkAddrTypeNotify = new System.Windows.Forms.LinkLabel();
            this.lUseNotify = new System.Windows.Forms.Label();
            this.txtIndexNotify = new System.Windows.Forms.TextBox();
            this.txtAddrNotify = new System.Windows.Forms.TextBox();
            this.label15 = new System.Windows.Forms.Label();
            this.label20 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.lnkClearNotify = new System.Windows.Forms.LinkLabel();
            this.lbAddrNotify = new System.Windows.Forms.Label();
            this.txtNote = new System.Windows.Forms.TextBox();
            this.lNote = new System.Windows.Forms.Label();
            this.lnkSwapToFrom = new System.Windows.Forms.LinkLabel();
            this.lNumber = new System.Windows.Forms.Label();
            this.txtNumber = new System.Windows.Forms.TextBox();
            this.txtPostOfficeName = new System.Windows.Forms.TextBox();
            this.lPostOfficeName = new System.Windows.Forms.Label();
            this.lnkAdditionalFields = new System.Windows.Forms.LinkLabel();
            this.InfoSender = new System.Windows.Forms.LinkLabel();
            this.InfoReceiver = new System.Windows.Forms.LinkLabel();
            this.gbFrom.SuspendLayout();
            this.gbTo.SuspendLayout();
            this.gbNotify.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(485, 542);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 38;
            this.btnCancel.Text = "Отмена";
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(405, 542);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "ОК";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnApply
            // 
            this.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnApply.Location = new System.Drawing.Point(565, 542);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 39;
            this.btnApply.Text = "Применить";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // gbFrom
            // 
            this.gbFrom.Controls.Add(this.InfoSender);
            this.gbFrom.Controls.Add(this.txtFromPhone);
            this.gbFrom.Controls.Add(this.lblFromPhone);
            this.gbFrom.Controls.Add(this.cbOtherAddrNotify);
            this.gbFrom.Controls.Add(this.lnkImageArrowFrom);
            this.gbFrom.Controls.Add(this.lUseFromPostfix);
            this.gbFrom.Controls.Add(this.lnkAddrTypeFrom);
            this.gbFrom.Controls.Add(this.lUseFrom);
            this.gbFrom.Controls.Add(this.lnkClearFrom);
            this.gbFrom.Controls.Add(this.lbAddrFrom);
            this.gbFrom.Controls.Add(this.txtFromName);
            this.gbFrom.Controls.Add(this.txtFromAddr);
            this.gbFrom.Controls.Add(this.txtFromIndex);
            this.gbFrom.Controls.Add(this.lOtKogo);
            this.gbFrom.Controls.Add(this.lOtkuda);
            this.gbFrom.Controls.Add(this.Label3);
            this.gbFrom.Controls.Add(this.Label9);
            this.gbFrom.Location = new System.Drawing.Point(12, 4);
            this.gbFrom.Name = "gbFrom";
            this.gbFrom.Size = new System.Drawing.Size(632, 160);
            this.gbFrom.TabIndex = 49;
            this.gbFrom.TabStop = false;
            // 
            // txtFromPhone
            // 
            this.txtFromPhone.Location = new System.Drawing.Point(360, 108);
            this.txtFromPhone.Name = "txtFromPhone";
            this.txtFromPhone.Size = new System.Drawing.Size(108, 21);
            this.txtFromPhone.TabIndex = 61;
            this.txtFromPhone.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // lblFromPhone
            // 
            this.lblFromPhone.Location = new System.Drawing.Point(300, 108);
            this.lblFromPhone.Name = "lblFromPhone";
            this.lblFromPhone.Size = new System.Drawing.Size(56, 21);
            this.lblFromPhone.TabIndex = 60;
            this.lblFromPhone.Text = "Телефон:";
            this.lblFromPhone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbOtherAddrNotify
            // 
            this.cbOtherAddrNotify.Location = new System.Drawing.Point(92, 136);
            this.cbOtherAddrNotify.Name = "cbOtherAddrNotify";
            this.cbOtherAddrNotify.Size = new System.Drawing.Size(276, 20);
            this.cbOtherAddrNotify.TabIndex = 59;
            this.cbOtherAddrNotify.Text = "Использовать другой адрес для уведомления";
            this.cbOtherAddrNotify.CheckedChanged += new System.EventHandler(this.cbOtherAddrNotify_CheckedChanged);
            // 
            // lnkImageArrowFrom
            // 
            this.lnkImageArrowFrom.Image = ((System.Drawing.Image)(resources.GetObject("lnkImageArrowFrom.Image")));
            this.lnkImageArrowFrom.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkImageArrowFrom.Location = new System.Drawing.Point(236, 49);
            this.lnkImageArrowFrom.Name = "lnkImageArrowFrom";
            this.lnkImageArrowFrom.Size = new System.Drawing.Size(8, 17);
            this.lnkImageArrowFrom.TabIndex = 58;
            this.lnkImageArrowFrom.Click += new System.EventHandler(this.lnkImageArrowFrom_Click);
            // 
            // lUseFromPostfix
            // 
            this.lUseFromPostfix.AutoSize = true;
            this.lUseFromPostfix.Location = new System.Drawing.Point(247, 48);
            this.lUseFromPostfix.Name = "lUseFromPostfix";
            this.lUseFromPostfix.Size = new System.Drawing.Size(108, 13);
            this.lUseFromPostfix.TabIndex = 57;
            this.lUseFromPostfix.Text = " адрес контрагента";
            this.lUseFromPostfix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkAddrTypeFrom
            // 
            this.lnkAddrTypeFrom.AutoSize = true;
            this.lnkAddrTypeFrom.Location = new System.Drawing.Point(164, 49);
            this.lnkAddrTypeFrom.Name = "lnkAddrTypeFrom";
            this.lnkAddrTypeFrom.Size = new System.Drawing.Size(76, 13);
            this.lnkAddrTypeFrom.TabIndex = 56;
            this.lnkAddrTypeFrom.TabStop = true;
            this.lnkAddrTypeFrom.Text = "юридический";
            this.lnkAddrTypeFrom.TextChanged += new System.EventHandler(this.AddressLoad);
            this.lnkAddrTypeFrom.Paint += new System.Windows.Forms.PaintEventHandler(this.lnkAddrTypeFrom_Paint);
            this.lnkAddrTypeFrom.Click += new System.EventHandler(this.lnkImageArrowFrom_Click);
            // 
            // lUseFrom
            // 
            this.lUseFrom.AutoSize = true;
            this.lUseFrom.Location = new System.Drawing.Point(90, 48);
            this.lUseFrom.Name = "lUseFrom";
            this.lUseFrom.Size = new System.Drawing.Size(81, 13);
            this.lUseFrom.TabIndex = 55;
            this.lUseFrom.Text = "Использовать ";
            this.lUseFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkClearFrom
            // 
            this.lnkClearFrom.AutoSize = true;
            this.lnkClearFrom.Location = new System.Drawing.Point(563, 108);
            this.lnkClearFrom.Name = "lnkClearFrom";
            this.lnkClearFrom.Size = new System.Drawing.Size(56, 13);
            this.lnkClearFrom.TabIndex = 54;
            this.lnkClearFrom.TabStop = true;
            this.lnkClearFrom.Text = "Очистить";
            this.lnkClearFrom.Click += new System.EventHandler(this.lnkClearFrom_Click);
            // 
            // lbAddrFrom
            // 
            this.lbAddrFrom.AutoSize = true;
            this.lbAddrFrom.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lbAddrFrom.Location = new System.Drawing.Point(8, -1);
            this.lbAddrFrom.Name = "lbAddrFrom";
            this.lbAddrFrom.Size = new System.Drawing.Size(137, 13);
            this.lbAddrFrom.TabIndex = 53;
            this.lbAddrFrom.Text = "Данные отправителя ";
            // 
            // txtFromName
            // 
            this.txtFromName.Location = new System.Drawing.Point(92, 22);
            this.txtFromName.Name = "txtFromName";
            this.txtFromName.Size = new System.Drawing.Size(524, 21);
            this.txtFromName.TabIndex = 47;
            this.txtFromName.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // txtFromAddr
            // 
            this.txtFromAddr.AcceptsReturn = true;
            this.txtFromAddr.Location = new System.Drawing.Point(92, 68);
            this.txtFromAddr.Multiline = true;
            this.txtFromAddr.Name = "txtFromAddr";
            this.txtFromAddr.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtFromAddr.Size = new System.Drawing.Size(524, 35);
            this.txtFromAddr.TabIndex = 49;
            this.txtFromAddr.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // txtFromIndex
            // 
            this.txtFromIndex.Location = new System.Drawing.Point(92, 108);
            this.txtFromIndex.MaxLength = 6;
            this.txtFromIndex.Name = "txtFromIndex";
            this.txtFromIndex.Size = new System.Drawing.Size(52, 21);
            this.txtFromIndex.TabIndex = 51;
            this.txtFromIndex.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // lOtKogo
            // 
            this.lOtKogo.Location = new System.Drawing.Point(15, 22);
            this.lOtKogo.Name = "lOtKogo";
            this.lOtKogo.Size = new System.Drawing.Size(48, 21);
            this.lOtKogo.TabIndex = 46;
            this.lOtKogo.Text = "От кого:";
            this.lOtKogo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lOtkuda
            // 
            this.lOtkuda.Location = new System.Drawing.Point(15, 68);
            this.lOtkuda.Name = "lOtkuda";
            this.lOtkuda.Size = new System.Drawing.Size(45, 17);
            this.lOtkuda.TabIndex = 48;
            this.lOtkuda.Text = "Откуда:";
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(15, 108);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(45, 21);
            this.Label3.TabIndex = 50;
            this.Label3.Text = "Индекс:";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label9
            // 
            this.Label9.ForeColor = System.Drawing.SystemColors.GrayText;
            this.Label9.Location = new System.Drawing.Point(148, 108);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(145, 21);
            this.Label9.TabIndex = 45;
            this.Label9.Text = "Индекс места отправления";
            this.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // gbTo
            // 
            this.gbTo.Controls.Add(this.InfoReceiver);
            this.gbTo.Controls.Add(this.txtToPhone);
            this.gbTo.Controls.Add(this.lblToPhone);
            this.gbTo.Controls.Add(this.lnkImageArrowTo);
            this.gbTo.Controls.Add(this.lUseToPostfix);
            this.gbTo.Controls.Add(this.lnkAddrTypeTo);
            this.gbTo.Controls.Add(this.lUseTo);
            this.gbTo.Controls.Add(this.txtToName);
            this.gbTo.Controls.Add(this.txtToIndex);
            this.gbTo.Controls.Add(this.txtToAddr);
            this.gbTo.Controls.Add(this.lIndexMestaNaznachenia);
            this.gbTo.Controls.Add(this.lKuda);
            this.gbTo.Controls.Add(this.Label5);
            this.gbTo.Controls.Add(this.lKomu);
            this.gbTo.Controls.Add(this.lbAddrTo);
            this.gbTo.Controls.Add(this.lnkClearTo);
            this.gbTo.Location = new System.Drawing.Point(12, 172);
            this.gbTo.Name = "gbTo";
            this.gbTo.Size = new System.Drawing.Size(632, 151);
            this.gbTo.TabIndex = 50;
            this.gbTo.TabStop = false;
            // 
            // txtToPhone
            // 
            this.txtToPhone.Location = new System.Drawing.Point(360, 108);
            this.txtToPhone.Name = "txtToPhone";
            this.txtToPhone.Size = new System.Drawing.Size(108, 21);
            this.txtToPhone.TabIndex = 64;
            this.txtToPhone.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // lblToPhone
            // 
            this.lblToPhone.Location = new System.Drawing.Point(300, 108);
            this.lblToPhone.Name = "lblToPhone";
            this.lblToPhone.Size = new System.Drawing.Size(57, 21);
            this.lblToPhone.TabIndex = 63;
            this.lblToPhone.Text = "Телефон:";
            this.lblToPhone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkImageArrowTo
            // 
            this.lnkImageArrowTo.Image = ((System.Drawing.Image)(resources.GetObject("lnkImageArrowTo.Image")));
            this.lnkImageArrowTo.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkImageArrowTo.Location = new System.Drawing.Point(236, 49);
            this.lnkImageArrowTo.Name = "lnkImageArrowTo";
            this.lnkImageArrowTo.Size = new System.Drawing.Size(8, 17);
            this.lnkImageArrowTo.TabIndex = 62;
            this.lnkImageArrowTo.Click += new System.EventHandler(this.lnkImageArrowTo_Click);
            // 
            // lUseToPostfix
            // 
            this.lUseToPostfix.AutoSize = true;
            this.lUseToPostfix.Location = new System.Drawing.Point(247, 48);
            this.lUseToPostfix.Name = "lUseToPostfix";
            this.lUseToPostfix.Size = new System.Drawing.Size(108, 13);
            this.lUseToPostfix.TabIndex = 61;
            this.lUseToPostfix.Text = " адрес контрагента";
            this.lUseToPostfix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkAddrTypeTo
            // 
            this.lnkAddrTypeTo.AutoSize = true;
            this.lnkAddrTypeTo.Location = new System.Drawing.Point(164, 49);
            this.lnkAddrTypeTo.Name = "lnkAddrTypeTo";
            this.lnkAddrTypeTo.Size = new System.Drawing.Size(76, 13);
            this.lnkAddrTypeTo.TabIndex = 60;
            this.lnkAddrTypeTo.TabStop = true;
            this.lnkAddrTypeTo.Text = "юридический";
            this.lnkAddrTypeTo.TextChanged += new System.EventHandler(this.AddressLoad);
            this.lnkAddrTypeTo.Paint += new System.Windows.Forms.PaintEventHandler(this.lnkAddrTypeTo_Paint);
            this.lnkAddrTypeTo.Click += new System.EventHandler(this.lnkImageArrowTo_Click);
            // 
            // lUseTo
            // 
            this.lUseTo.AutoSize = true;
            this.lUseTo.Location = new System.Drawing.Point(90, 48);
            this.lUseTo.Name = "lUseTo";
            this.lUseTo.Size = new System.Drawing.Size(81, 13);
            this.lUseTo.TabIndex = 59;
            this.lUseTo.Text = "Использовать ";
            this.lUseTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtToName
            // 
            this.txtToName.AcceptsReturn = true;
            this.txtToName.Location = new System.Drawing.Point(92, 22);
            this.txtToName.Name = "txtToName";
            this.txtToName.Size = new System.Drawing.Size(524, 21);
            this.txtToName.TabIndex = 49;
            this.txtToName.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // txtToIndex
            // 
            this.txtToIndex.Location = new System.Drawing.Point(92, 108);
            this.txtToIndex.MaxLength = 6;
            this.txtToIndex.Name = "txtToIndex";
            this.txtToIndex.Size = new System.Drawing.Size(52, 21);
            this.txtToIndex.TabIndex = 53;
            this.txtToIndex.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // txtToAddr
            // 
            this.txtToAddr.AcceptsReturn = true;
            this.txtToAddr.Location = new System.Drawing.Point(92, 68);
            this.txtToAddr.Multiline = true;
            this.txtToAddr.Name = "txtToAddr";
            this.txtToAddr.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtToAddr.Size = new System.Drawing.Size(524, 35);
            this.txtToAddr.TabIndex = 51;
            this.txtToAddr.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // lIndexMestaNaznachenia
            // 
            this.lIndexMestaNaznachenia.AutoSize = true;
            this.lIndexMestaNaznachenia.ForeColor = System.Drawing.SystemColors.GrayText;
            this.lIndexMestaNaznachenia.Location = new System.Drawing.Point(148, 110);
            this.lIndexMestaNaznachenia.Name = "lIndexMestaNaznachenia";
            this.lIndexMestaNaznachenia.Size = new System.Drawing.Size(138, 13);
            this.lIndexMestaNaznachenia.TabIndex = 54;
            this.lIndexMestaNaznachenia.Text = "Индекс места назначения";
            // 
            // lKuda
            // 
            this.lKuda.Location = new System.Drawing.Point(15, 68);
            this.lKuda.Name = "lKuda";
            this.lKuda.Size = new System.Drawing.Size(33, 17);
            this.lKuda.TabIndex = 50;
            this.lKuda.Text = "Куда:";
            // 
            // Label5
            // 
            this.Label5.Location = new System.Drawing.Point(15, 108);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(45, 21);
            this.Label5.TabIndex = 52;
            this.Label5.Text = "Индекс:";
            this.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lKomu
            // 
            this.lKomu.Location = new System.Drawing.Point(15, 22);
            this.lKomu.Name = "lKomu";
            this.lKomu.Size = new System.Drawing.Size(34, 17);
            this.lKomu.TabIndex = 48;
            this.lKomu.Text = "Кому:";
            // 
            // lbAddrTo
            // 
            this.lbAddrTo.AutoSize = true;
            this.lbAddrTo.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lbAddrTo.Location = new System.Drawing.Point(8, -1);
            this.lbAddrTo.Name = "lbAddrTo";
            this.lbAddrTo.Size = new System.Drawing.Size(131, 13);
            this.lbAddrTo.TabIndex = 51;
            this.lbAddrTo.Text = "Данные получателя ";
            // 
            // lnkClearTo
            // 
            this.lnkClearTo.AutoSize = true;
            this.lnkClearTo.Location = new System.Drawing.Point(563, 112);
            this.lnkClearTo.Name = "lnkClearTo";
            this.lnkClearTo.Size = new System.Drawing.Size(56, 13);
            this.lnkClearTo.TabIndex = 55;
            this.lnkClearTo.TabStop = true;
            this.lnkClearTo.Text = "Очистить";
            this.lnkClearTo.Click += new System.EventHandler(this.lnkClearTo_Click);
            // 
            // gbNotify
            // 
            this.gbNotify.Controls.Add(this.lnkImageArrowNotify);
            this.gbNotify.Controls.Add(this.lUseNotifyPotfix);
            this.gbNotify.Controls.Add(this.lnkAddrTypeNotify);
            this.gbNotify.Controls.Add(this.lUseNotify);
            this.gbNotify.Controls.Add(this.txtIndexNotify);
            this.gbNotify.Controls.Add(this.txtAddrNotify);
            this.gbNotify.Controls.Add(this.label15);
            this.gbNotify.Controls.Add(this.label20);
            this.gbNotify.Controls.Add(this.label21);
            this.gbNotify.Controls.Add(this.lnkClearNotify);
            this.gbNotify.Controls.Add(this.lbAddrNotify);
            this.gbNotify.Location = new System.Drawing.Point(12, 339);
            this.gbNotify.Name = "gbNotify";
            this.gbNotify.Size = new System.Drawing.Size(632, 104);
            this.gbNotify.TabIndex = 51;
            this.gbNotify.TabStop = false;
            // 
            // lnkImageArrowNotify
            // 
            this.lnkImageArrowNotify.Image = ((System.Drawing.Image)(resources.GetObject("lnkImageArrowNotify.Image")));
            this.lnkImageArrowNotify.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkImageArrowNotify.Location = new System.Drawing.Point(236, 17);
            this.lnkImageArrowNotify.Name = "lnkImageArrowNotify";
            this.lnkImageArrowNotify.Size = new System.Drawing.Size(8, 17);
            this.lnkImageArrowNotify.TabIndex = 72;
            this.lnkImageArrowNotify.Click += new System.EventHandler(this.lnkImageArrowNotify_Click);
            // 
            // lUseNotifyPotfix
            // 
            this.lUseNotifyPotfix.AutoSize = true;
            this.lUseNotifyPotfix.Location = new System.Drawing.Point(247, 17);
            this.lUseNotifyPotfix.Name = "lUseNotifyPotfix";
            this.lUseNotifyPotfix.Size = new System.Drawing.Size(108, 13);
            this.lUseNotifyPotfix.TabIndex = 71;
            this.lUseNotifyPotfix.Text = " адрес контрагента";
            this.lUseNotifyPotfix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkAddrTypeNotify
            // 
            this.lnkAddrTypeNotify.AutoSize = true;
            this.lnkAddrTypeNotify.Location = new System.Drawing.Point(164, 17);
            this.lnkAddrTypeNotify.Name = "lnkAddrTypeNotify";
            this.lnkAddrTypeNotify.Size = new System.Drawing.Size(76, 13);
            this.lnkAddrTypeNotify.TabIndex = 70;
            this.lnkAddrTypeNotify.TabStop = true;
            this.lnkAddrTypeNotify.Text = "юридический";
            this.lnkAddrTypeNotify.TextChanged += new System.EventHandler(this.AddressLoad);
            this.lnkAddrTypeNotify.Paint += new System.Windows.Forms.PaintEventHandler(this.lnkAddrTypeNotify_Paint);
            this.lnkAddrTypeNotify.Click += new System.EventHandler(this.lnkImageArrowNotify_Click);
            // 
            // lUseNotify
            // 
            this.lUseNotify.AutoSize = true;
            this.lUseNotify.Location = new System.Drawing.Point(90, 16);
            this.lUseNotify.Name = "lUseNotify";
            this.lUseNotify.Size = new System.Drawing.Size(81, 13);
            this.lUseNotify.TabIndex = 69;
            this.lUseNotify.Text = "Использовать ";
            this.lUseNotify.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtIndexNotify
            // 
            this.txtIndexNotify.Location = new System.Drawing.Point(92, 76);
            this.txtIndexNotify.MaxLength = 6;
            this.txtIndexNotify.Name = "txtIndexNotify";
            this.txtIndexNotify.Size = new System.Drawing.Size(52, 21);
            this.txtIndexNotify.TabIndex = 66;
            this.txtIndexNotify.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // txtAddrNotify
            // 
            this.txtAddrNotify.AcceptsReturn = true;
            this.txtAddrNotify.Location = new System.Drawing.Point(92, 36);
            this.txtAddrNotify.Multiline = true;
            this.txtAddrNotify.Name = "txtAddrNotify";
            this.txtAddrNotify.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtAddrNotify.Size = new System.Drawing.Size(524, 35);
            this.txtAddrNotify.TabIndex = 64;
            this.txtAddrNotify.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.ForeColor = System.Drawing.SystemColors.GrayText;
            this.label15.Location = new System.Drawing.Point(148, 80);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(138, 13);
            this.label15.TabIndex = 67;
            this.label15.Text = "Индекс места назначения";
            // 
            // label20
            // 
            this.label20.Location = new System.Drawing.Point(15, 36);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(33, 17);
            this.label20.TabIndex = 63;
            this.label20.Text = "Куда:";
            // 
            // label21
            // 
            this.label21.Location = new System.Drawing.Point(15, 76);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(45, 21);
            this.label21.TabIndex = 65;
            this.label21.Text = "Индекс:";
            this.label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkClearNotify
            // 
            this.lnkClearNotify.AutoSize = true;
            this.lnkClearNotify.Location = new System.Drawing.Point(563, 80);
            this.lnkClearNotify.Name = "lnkClearNotify";
            this.lnkClearNotify.Size = new System.Drawing.Size(56, 13);
            this.lnkClearNotify.TabIndex = 68;
            this.lnkClearNotify.TabStop = true;
            this.lnkClearNotify.Text = "Очистить";
            this.lnkClearNotify.Click += new System.EventHandler(this.lnkClearNotify_Click);
            // 
            // lbAddrNotify
            // 
            this.lbAddrNotify.AutoSize = true;
            this.lbAddrNotify.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lbAddrNotify.Location = new System.Drawing.Point(8, -1);
            this.lbAddrNotify.Name = "lbAddrNotify";
            this.lbAddrNotify.Size = new System.Drawing.Size(216, 13);
            this.lbAddrNotify.TabIndex = 56;
            this.lbAddrNotify.Text = "Обратный адрес для уведомления ";
            // 
            // txtNote
            // 
            this.txtNote.Location = new System.Drawing.Point(104, 479);
            this.txtNote.Name = "txtNote";
            this.txtNote.Size = new System.Drawing.Size(402, 21);
            this.txtNote.TabIndex = 37;
            this.txtNote.TextChanged += new System.EventHandler(this.OnCtrlChanged);
            // 
            // lNote
            // 
            this.lNote.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lNote.Location = new System.Drawing.Point(15, 479);
            this.lNote.Name = "lNote";
            this.lNote.Size = new System.Drawing.Size(77, 21);
            this.lNote.TabIndex = 56;
            this.lNote.Text = "Доп. отметки:";
            this.lNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkSwapToFrom
            // 
            this.lnkSwapToFrom.AutoSize = true;
            this.lnkSwapToFrom.Location = new System.Drawing.Point(13, 546);
            this.lnkSwapToFrom.Name = "lnkSwapToFrom";
            this.lnkSwapToFrom.Size = new System.Drawing.Size(241, 13);
            this.lnkSwapToFrom.TabIndex = 55;
            this.lnkSwapToFrom.TabStop = true;
            this.lnkSwapToFrom.Text = "Поменять местами отправителя и получателя";
            this.lnkSwapToFrom.Click += new System.EventHandler(this.btnSwapToFrom_Click);
            // 
            // lNumber
            // 
            this.lNumber.Location = new System.Drawing.Point(15, 451);
            this.lNumber.Name = "lNumber";
            this.lNumber.Size = new System.Drawing.Size(85, 21);
            this.lNumber.TabIndex = 57;
            this.lNumber.Text = "Исходящий №:";
            this.lNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtNumber
            // 
            this.txtNumber.Location = new System.Drawing.Point(104, 451);
            this.txtNumber.Name = "txtNumber";
            this.txtNumber.Size = new System.Drawing.Size(100, 21);
            this.txtNumber.TabIndex = 58;
            this.txtNumber.TextChanged += new System.EventHandler(this.txtNumber_TextChanged);
            // 
            // txtPostOfficeName
            // 
            this.txtPostOfficeName.Location = new System.Drawing.Point(104, 507);
            this.txtPostOfficeName.Name = "txtPostOfficeName";
            this.txtPostOfficeName.Size = new System.Drawing.Size(536, 21);
            this.txtPostOfficeName.TabIndex = 59;
            this.txtPostOfficeName.TextChanged += new System.EventHandler(this.txtPostOfficeName_TextChanged);
            // 
            // lPostOfficeName
            // 
            this.lPostOfficeName.Location = new System.Drawing.Point(15, 507);
            this.lPostOfficeName.Name = "lPostOfficeName";
            this.lPostOfficeName.Size = new System.Drawing.Size(73, 23);
            this.lPostOfficeName.TabIndex = 60;
            this.lPostOfficeName.Text = "Почтамт:";
            this.lPostOfficeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lnkAdditionalFields
            // 
            this.lnkAdditionalFields.AutoSize = true;
            this.lnkAdditionalFields.Location = new System.Drawing.Point(512, 483);
            this.lnkAdditionalFields.Name = "lnkAdditionalFields";
            this.lnkAdditionalFields.Size = new System.Drawing.Size(131, 13);
            this.lnkAdditionalFields.TabIndex = 61;
            this.lnkAdditionalFields.TabStop = true;
            this.lnkAdditionalFields.Text = "Дополнительные поля…";
            this.lnkAdditionalFields.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkAdditionalFields_LinkClicked);
            // 
            // InfoSender
            // 
            this.InfoSender.AutoSize = true;
            this.InfoSender.Location = new System.Drawing.Point(470, 139);
            this.InfoSender.Name = "InfoSender";
            this.InfoSender.Size = new System.Drawing.Size(154, 13);
            this.InfoSender.TabIndex = 62;
            this.InfoSender.TabStop = true;
            this.InfoSender.Text = "Информация об отправителе";
            this.InfoSender.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.InfoSender_LinkClicked);
            // 
            // InfoReceiver
            // 
            this.InfoReceiver.AutoSize = true;
            this.InfoReceiver.Location = new System.Drawing.Point(470, 132);
            this.InfoReceiver.Name = "InfoReceiver";
            this.InfoReceiver.Size = new System.Drawing.Size(142, 13);
            this.InfoReceiver.TabIndex = 65;
            this.InfoReceiver.TabStop = true;
            this.InfoReceiver.Text = "Информация о получателе";
            this.InfoReceiver.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.InfoReceiver_LinkClicked);
            // 
            // FormEnvelopeData
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(654, 577);
            this.Controls.Add(this.lnkAdditionalFields);
            this.Controls.Add(this.lPostOfficeName);
            this.Controls.Add(this.txtPostOfficeName);
            this.Controls.Add(this.txtNumber);
            this.Controls.Add(this.lnkSwapToFrom);
            this.Controls.Add(this.txtNote);
            this.Controls.Add(this.lNumber);
            this.Controls.Add(this.lNote);
            this.Controls.Add(this.gbNotify);
            this.Controls.Add(this.gbTo);
            this.Controls.Add(this.gbFrom);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormEnvelopeData";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Данные для впечатывания в конверт";
            this.Load += new System.EventHandler(this.FormEnvelopeData_Load);
            this.gbFrom.ResumeLayout(false);
            this.gbFrom.PerformLayout();
            this.gbTo.ResumeLayout(false);
            this.gbTo.PerformLayout();
            this.gbNotify.ResumeLayout(false);
            this.gbNotify.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Needs an Owner when positioning is on: the form is placed 20 px below the owner's top
		/// and 40 px inside its right edge.
		/// </summary>
		private void FormEnvelopeData_Load(object sender, System.EventArgs e)
		{
			if (correctLocationOfFormOnLoad)
			{
				Top = Owner.Top + 20;
				Left = Owner.Left + Owner.Width - 40 - Width;
			}
			// Only after the controls are loaded does UpdateControls fill them from the data.
			UpdateControls();
		}
			
		/// <summary>
		/// Fills the controls from the caller's data and hides the address-type pickers when there
		/// are no contacts to choose from.
		/// </summary>
		private void UpdateControls()
		{
			if (m_Data.AddressFrom.Count == 0)
			    HideChooseFromAddressControls();
            else
            {
                // Setting a type link's text fires AddressLoad, which fills the address and index
                // from the contact list; the plain assignments further down then overwrite them
                // with the stored values, so stored text wins.
                lnkAddrTypeFrom.Text = m_Data.FromTypeAddr;
                lnkAddrTypeNotify.Text = m_Data.NotifyTypeFrom;
            }
			// The notify type link is set only when sender contacts exist, since the notify picker
			// uses the sender list.
			if (m_Data.AddressTo.Count > 0)
                lnkAddrTypeTo.Text = m_Data.ToTypeAddr;
			else
                HideChooseToAddressControls();
			// Checking the box fires CheckedChanged, which calls RebuildForm; the else branch
			// calls it directly, so the layout is rebuilt exactly once either way.
			if (m_Data.OtherAddrNotify)
                cbOtherAddrNotify.Checked = true;
			else
                RebuildForm();
			txtFromName.Text = m_Data.FromName;
			txtFromAddr.Text = m_Data.FromAddr;
			txtFromIndex.Text = m_Data.FromIndex;
			txtToName.Text = m_Data.ToName;
			txtToAddr.Text = m_Data.ToAddr;
			txtToIndex.Text = m_Data.ToIndex;
			txtNote.Text = m_Data.Note;
			txtNumber.Text = m_Data.Number;
            txtPostOfficeName.Text = m_Data.PostOfficeName;
            txtAddrNotify.Text = m_Data.NotifyAddrFrom;
			txtIndexNotify.Text = m_Data.NotifyIndexFrom;
			txtFromPhone.Text = m_Data.FromPhone;
			txtToPhone.Text = m_Data.ToPhone;
			// Every text assignment above fired OnCtrlChanged and enabled Apply, so it is reset
			// here to show no pending changes.
			btnApply.Enabled = false;
		}

		/// <summary>
		/// Removes the receiver's "use … address" row and stretches the address box up into its
		/// space. With the designer values the box moves from Y 68 to Y 48 and grows from 35 to 55
		/// px high.
		/// </summary>
		private void HideChooseToAddressControls()
		{
			lKuda.Location = new System.Drawing.Point(lKuda.Location.X,lUseTo.Location.Y);
			txtToAddr.Size = new Size(txtToAddr.Size.Width,txtToAddr.Size.Height + txtToAddr.Location.Y - lUseTo.Location.Y);
			txtToAddr.Location = new System.Drawing.Point(txtToAddr.Location.X,lUseTo.Location.Y);
			lUseToPostfix.Visible = lUseTo.Visible = false;
			lnkAddrTypeTo.Visible = lnkImageArrowTo.Visible = false;
		}

		/// <summary>
		/// Does the same for the sender row and also for the notification block, whose address box
		/// gets fixed coordinates (Y 16, height 55). It hides the "other notify address" checkbox,
		/// so that flag can no longer be changed here.
		/// </summary>
		private void HideChooseFromAddressControls()
		{
			lOtkuda.Location = new System.Drawing.Point(lOtkuda.Location.X, lUseFrom.Location.Y);
			txtFromAddr.Size = new Size(txtFromAddr.Size.Width,txtFromAddr.Size.Height + txtFromAddr.Location.Y - lUseFrom.Location.Y);
			txtFromAddr.Location = new System.Drawing.Point(txtFromAddr.Location.X,lUseFrom.Location.Y);
			
			label20.Location = new System.Drawing.Point(15,16);
			txtAddrNotify.Location = new System.Drawing.Point(92,16);
			txtAddrNotify.Size = new System.Drawing.Size(txtAddrNotify.Size.Width,55);

			cbOtherAddrNotify.Visible = false;
			lUseNotifyPotfix.Visible = lUseNotify.Visible = lUseFrom.Visible = lUseFromPostfix.Visible = false;
			lnkAddrTypeFrom.Visible = lnkImageArrowFrom.Visible = lnkAddrTypeNotify.Visible = lnkImageArrowNotify.Visible = false;

			// Shrinks the sender group by the checkbox height and lifts the receiver group by the
			// same amount: 20 px with the designer sizes, so 160 becomes 140 and Y 172 becomes
			// 152.
			gbFrom.Size = new System.Drawing.Size(gbFrom.Size.Width, gbFrom.Size.Height - cbOtherAddrNotify.Height);
			gbTo.Location = new System.Drawing.Point(gbTo.Location.X, gbTo.Location.Y - cbOtherAddrNotify.Height);
		}

		/// <summary>
		/// Изменяет позицию элементов в зависимости от случая
		/// </summary>
		private System.Drawing.Point MoveY(System.Drawing.Point p, int diff)
		{
			// A positive diff moves the point up, and a negative diff moves it down.
			return new System.Drawing.Point(p.X,p.Y - diff);
		}

		/// <summary>
		/// Shows or hides the notification group and moves everything below it so it sits 8 px
		/// under the last visible group. The shift comes from current positions, so a second call
		/// with an unchanged checkbox gives zero.
		/// </summary>
		private void RebuildForm()
		{
			// !!ВНИМАНИЕ!!
			// В этой функции величины задаются магическими числами
			// ОЧЕНЬ НЕ РЕКОМЕНДУЕТСЯ подобный подход - из-за него сложно модифицировать
			// интерфейс, если вдруг того пожелает заказчик
			// НЕ РЕКОМЕНДУЕТСЯ - но не возбраняется, если так уж нужно
			bool isOtherAddr = cbOtherAddrNotify.Checked;
			gbNotify.Visible = lbAddrNotify.Visible = isOtherAddr;
			// The notify group is always kept 4 px under the receiver group, even while hidden,
			// because the shift below measures from its bottom.
			gbNotify.Location = new System.Drawing.Point(gbNotify.Location.X,gbTo.Location.Y + gbTo.Size.Height + 4);
			
			// это число которое надо вычитать или добавлять к позиции
			int iDiff = 0;
			if (isOtherAddr)
			{
				// Designer example: receiver bottom 172+151=323, so the notify group is at 327 and
				// ends at 431; the target is 439 and lNumber at 451 gives a shift of 12.
				iDiff = lNumber.Location.Y - (gbNotify.Location.Y + gbNotify.Size.Height + 8);
			}
			else
			{
				// With the notify group hidden the target is 323+8=331, so lNumber at 451 gives
				// 120. Turning the box back on gives a negative shift, and the form grows again.
				iDiff = lNumber.Location.Y - (gbTo.Location.Y + gbTo.Size.Height + 8);
			}

			// изменяем вертикальную позицию
			lNumber.Location = MoveY(lNumber.Location,iDiff);
			txtNumber.Location = MoveY(txtNumber.Location,iDiff);
			lNote.Location = MoveY(lNote.Location,iDiff);
			txtNote.Location = MoveY(txtNote.Location,iDiff);
            txtPostOfficeName.Location = MoveY(txtPostOfficeName.Location, iDiff);
            lPostOfficeName.Location = MoveY(lPostOfficeName.Location, iDiff);

            lnkAdditionalFields.Location = MoveY(lnkAdditionalFields.Location, iDiff);

			// The window shrinks by the same amount, so the bottom margin stays constant.
			Size = new Size(Width,Height - iDiff);

			lnkSwapToFrom.Location = MoveY(lnkSwapToFrom.Location,iDiff);
			btnOK.Location = MoveY(btnOK.Location,iDiff);
			btnCancel.Location = MoveY(btnCancel.Location,iDiff);
			btnApply.Location = MoveY(btnApply.Location,iDiff);
		}
		
		/// <summary>
		/// Saves before the dialog closes; the OK button's DialogResult closes the form after this
		/// handler.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) 
		{
			SaveData();
		}

		/// <summary>
		/// Зберігає слова адреси для відповідних блоків
		/// </summary>
		private void SaveDefaultEnvelopeData()
		{
			// The singleton's sender and receiver name, address and index are overwritten and
			// persisted on every OK or Apply.
			Settings st = Settings.GetInstance();
			st.AFromAddr = txtFromAddr.Text;
			st.AFromIndex = txtFromIndex.Text;
			st.AFromName = txtFromName.Text;
			st.AToAddr = txtToAddr.Text;
			st.AToIndex = txtToIndex.Text;
			st.AToName = txtToName.Text;
			st.SaveSettings();
		}

		/// <summary>
		/// Сохраняем данные
		/// </summary>
		private void SaveData()
		{
            // Saves the defaults first, then writes each edited value into both the caller's data
            // and the working copy so the two stay equal.
            SaveDefaultEnvelopeData();

			m_Data.FromName = copyData.FromName = txtFromName.Text;
			m_Data.FromAddr = copyData.FromAddr = txtFromAddr.Text;
			m_Data.FromIndex = copyData.FromIndex = txtFromIndex.Text;
			m_Data.FromTypeAddr = copyData.FromTypeAddr = lnkAddrTypeFrom.Text;
			m_Data.FromPhone = copyData.FromPhone = txtFromPhone.Text;

			m_Data.ToName = copyData.ToName = txtToName.Text;
			m_Data.ToAddr = copyData.ToAddr = txtToAddr.Text;
            m_Data.ToIndex = copyData.ToIndex = txtToIndex.Text;
			m_Data.ToTypeAddr = copyData.ToTypeAddr = lnkAddrTypeTo.Text;
			m_Data.ToPhone = copyData.ToPhone = txtToPhone.Text;

			// Without a separate notify address, the sender's address, index and type are copied
			// into the notify fields and also shown in the notify controls.
			if (cbOtherAddrNotify.Checked)
			{
				m_Data.NotifyAddrFrom = copyData.NotifyAddrFrom = txtAddrNotify.Text;
				m_Data.NotifyIndexFrom = copyData.NotifyIndexFrom = txtIndexNotify.Text;
				m_Data.NotifyTypeFrom = copyData.NotifyTypeFrom = lnkAddrTypeNotify.Text;
			}
			else
			{
				m_Data.NotifyAddrFrom = copyData.NotifyAddrFrom = txtAddrNotify.Text = txtFromAddr.Text;
				m_Data.NotifyIndexFrom = copyData.NotifyIndexFrom = txtIndexNotify.Text = txtFromIndex.Text;
				m_Data.NotifyTypeFrom = copyData.NotifyTypeFrom = lnkAddrTypeNotify.Text = lnkAddrTypeFrom.Text;
			}
			m_Data.OtherAddrNotify = copyData.OtherAddrNotify = cbOtherAddrNotify.Checked;
			m_Data.Note = copyData.Note = txtNote.Text;
            m_Data.Number = copyData.Number = txtNumber.Text;
            m_Data.PostOfficeName = copyData.PostOfficeName = txtPostOfficeName.Text;

			// These fields have no controls; only the swap changes them, in the working copy.
			m_Data.NotifyTypeTo = copyData.NotifyTypeTo;
			m_Data.NotifyAddrTo  = copyData.NotifyAddrTo;
			m_Data.NotifyIndexTo = copyData.NotifyIndexTo;

			// The caller's contact lists are emptied and refilled from the working copy, because a
			// swap may have exchanged the sender and receiver lists.
			m_Data.AddressFrom.Clear();
			m_Data.AddressTo.Clear();
			
			m_Data.AmountOfCOD = copyData.AmountOfCOD;
			m_Data.FeeForShipping = copyData.FeeForShipping;
			m_Data.PostalNumber = copyData.PostalNumber;
			m_Data.Price = copyData.Price;
			m_Data.SpecialNote = copyData.SpecialNote;
			m_Data.Weight = copyData.Weight;

            CopyAddress(copyData.AddressFrom,m_Data.AddressFrom);
			CopyAddress(copyData.AddressTo,m_Data.AddressTo);
			// вызываем наше событие ^^
			OnChange();
		}
		
		#region Обработчик события
		/// <summary>
		/// Обработчик события
		/// </summary>
		public delegate void ChangeHandler();
		/// <summary>
		/// Событие, происходящее когда данные успешно оприходованы
		/// </summary>
		public event ChangeHandler ChangeEvent;

		/// <summary>
		/// Runs after a save: it disables Apply, which the notify-field assignments in SaveData may
		/// have just enabled, then notifies subscribers.
		/// </summary>
		private void OnChange()
		{
			btnApply.Enabled = false;
			if (ChangeEvent != null)
                ChangeEvent();
		}
		#endregion

		/// <summary>
		/// Any edit enables Apply; only OnChange and UpdateControls disable it.
		/// </summary>
		private void OnCtrlChanged(object sender, System.EventArgs e)
		{
			btnApply.Enabled = true;
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			SaveData();
		}
		
		#region Обмен данных

		/// <summary>
		/// Exchanging text fires each box's TextChanged, which enables Apply.
		/// </summary>
		private void SwapTextFields(TextBox txt1, TextBox txt2)
		{
			string tmp = txt1.Text;
			txt1.Text = txt2.Text;
			txt2.Text = tmp;
		}

		/// <summary>
		/// Exchanging link text fires AddressLoad unless isSwapToFrom is set.
		/// </summary>
		private void SwapLinkFields(LinkLabel lnk1, LinkLabel lnk2)
		{
			string tmp = lnk1.Text;
			lnk1.Text = lnk2.Text;
			lnk2.Text = tmp;
		}

        /// <summary>
        /// Copy envelope data from external data source
        /// </summary>
		private void CopyData()
		{
            //create temporary envelope data holder
			copyData = new Data();

            //Set address from envelope to new envelope data holder
			copyData.FromAddr = m_Data.FromAddr;
			copyData.FromIndex = m_Data.FromIndex;
			copyData.FromName = m_Data.FromName;
			copyData.FromTypeAddr = m_Data.FromTypeAddr;
			copyData.FromPhone = m_Data.FromPhone;


			copyData.ToAddr = m_Data.ToAddr;
			copyData.ToIndex = m_Data.ToIndex;
			copyData.ToName = m_Data.ToName;
			copyData.ToTypeAddr = m_Data.ToTypeAddr;
			copyData.ToPhone = m_Data.ToPhone;
			
			copyData.NotifyAddrFrom = m_Data.NotifyAddrFrom;
			copyData.NotifyIndexFrom = m_Data.NotifyIndexFrom;
			copyData.NotifyTypeFrom = m_Data.NotifyTypeFrom;

			copyData.NotifyAddrTo = m_Data.NotifyAddrTo;
			copyData.NotifyIndexTo = m_Data.NotifyIndexTo;
			copyData.NotifyTypeTo = m_Data.NotifyTypeTo;


			copyData.OtherAddrNotify = m_Data.OtherAddrNotify;
			copyData.Note = m_Data.Note;

			copyData.AmountOfCOD = m_Data.AmountOfCOD;
			copyData.FeeForShipping = m_Data.FeeForShipping;
			copyData.PostalNumber = m_Data.PostalNumber;
			copyData.Price = m_Data.Price;
			copyData.SpecialNote = m_Data.SpecialNote;
			copyData.Weight = m_Data.Weight;
			
			// The working copy's contact lists are filled by appending the caller's entries.
			CopyAddress(m_Data.AddressFrom,copyData.AddressFrom);
			CopyAddress(m_Data.AddressTo,copyData.AddressTo);
		}

        /// <summary>
        /// Swaps sender and receiver data on the form and in copyData
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
		private void btnSwapToFrom_Click(object sender, System.EventArgs e)
		{
			// While this flag is set, AddressLoad ignores the link-text changes below, so the
			// swapped address boxes keep their values instead of being reloaded from the lists.
			isSwapToFrom = true;
			// Exchanges the two contact lists through a temporary list, because CopyAddress only
			// appends.
			IList addr = new ArrayList();
			CopyAddress(copyData.AddressFrom,addr);
			copyData.AddressFrom.Clear();
			CopyAddress(copyData.AddressTo,copyData.AddressFrom);
			copyData.AddressTo.Clear();
			CopyAddress(addr,copyData.AddressTo);

			SwapTextFields(txtFromAddr,txtToAddr);
			SwapTextFields(txtFromIndex,txtToIndex);
			SwapLinkFields(lnkAddrTypeFrom,lnkAddrTypeTo);
			SwapTextFields(txtFromName,txtToName);
			SwapTextFields(txtFromPhone,txtToPhone);
			// The notify block is switched to the other party's stored notify data.
			AddressNotifyLoad();

			// Sets the checkbox only when both type labels are non-empty and differ. For example,
			// a notify type "почтовый" with a sender type "юридический" turns it on.
			cbOtherAddrNotify.Checked = copyData.OtherAddrNotify = lnkAddrTypeNotify.Text != lnkAddrTypeFrom.Text && (lnkAddrTypeNotify.Text != string.Empty && lnkAddrTypeFrom.Text != string.Empty);
			// Checked changes fire RebuildForm themselves; this call covers the case where the
			// value did not change, and it shifts nothing when the layout is already right.
			RebuildForm();
			isSwapToFrom = false;

            // The info links swap position, parent group and text, while their click handlers stay
            // the same, so the link that opens the receiver's form now sits in the sender block,
            // which now holds the receiver's data.
            SwapInfoFields(InfoReceiver, InfoSender);
		}


        /// <summary>
        /// Visibility is not exchanged, so a link shown alone moves to the other group with it.
        /// </summary>
        private void SwapInfoFields(LinkLabel lnk1, LinkLabel lnk2)
        {
            System.Drawing.Point p = lnk1.Location;
            lnk1.Location = lnk2.Location;
            lnk2.Location = p;


            Control c = lnk1.Parent;
            lnk1.Parent = lnk2.Parent;
            lnk2.Parent = c;

            string t = lnk1.Text;
            lnk1.Text = lnk2.Text;
            lnk2.Text = t;   
        }


		/// <summary>
		/// Exchanges the notify "From" and "To" type, address and index in the working copy, using
		/// the type link as the temporary for the type. Then it shows the new "From" values.
		/// </summary>
		private void AddressNotifyLoad()
		{
			lnkAddrTypeNotify.Text = copyData.NotifyTypeTo;
			copyData.NotifyTypeTo = copyData.NotifyTypeFrom;
			copyData.NotifyTypeFrom = lnkAddrTypeNotify.Text;
			string tmp = copyData.NotifyAddrFrom;
			copyData.NotifyAddrFrom = copyData.NotifyAddrTo;
			copyData.NotifyAddrTo = tmp;
			tmp = copyData.NotifyIndexFrom;
			copyData.NotifyIndexFrom = copyData.NotifyIndexTo;
			copyData.NotifyIndexTo = tmp;
			txtAddrNotify.Text = copyData.NotifyAddrFrom;
			txtIndexNotify.Text = copyData.NotifyIndexFrom;
		}
		
		/// <param name="addressFrom">from collection</param>
		/// <param name="addressTo">to collection</param>
		private void CopyAddress(IList addressFrom, IList addressTo)
		{
			// Appends in list order without clearing the target, so callers clear first; each
			// element must be an AddressContact, or the cast in foreach throws.
			foreach (AddressContact item in addressFrom)
				addressTo.Add(item);
		}
		#endregion

        /// <summary>
        /// Clears both the boxes and the working-copy fields; the contact list and the type link
        /// stay as they are.
        /// </summary>
        private void lnkClearFrom_Click(object sender, System.EventArgs e)
        {
            txtFromName.Text = copyData.FromName = string.Empty;
            txtFromAddr.Text = copyData.FromAddr = string.Empty;
            txtFromIndex.Text = copyData.FromIndex = string.Empty;
			txtFromPhone.Text = copyData.FromPhone = string.Empty;
        }

        private void lnkClearTo_Click(object sender, System.EventArgs e)
        {
            txtToName.Text = copyData.ToName = string.Empty;
            txtToAddr.Text = copyData.ToAddr = string.Empty;
            txtToIndex.Text = copyData.ToIndex = string.Empty;
			txtToPhone.Text = copyData.ToPhone = string.Empty;
		}

        private void lnkClearNotify_Click(object sender, System.EventArgs e)
        {
            txtAddrNotify.Text = copyData.NotifyAddrFrom = string.Empty;
            txtIndexNotify.Text = copyData.NotifyIndexFrom = string.Empty;
        }

        /// <summary>
        /// The checkbox both relayouts the form and counts as an edit.
        /// </summary>
        private void cbOtherAddrNotify_CheckedChanged(object sender, System.EventArgs e)
        {
            RebuildForm();
            OnCtrlChanged(sender, e);
        }

        private void lnkImageArrowFrom_Click(object sender, System.EventArgs e)
        {
            // The menu receives the contact list and the type link. The menu point is 10 px right
            // of the link's left edge and just below it, converted from client to screen
            // coordinates.
            menuHelper = new PopupMenuHelper(copyData.AddressFrom, lnkAddrTypeFrom);
            menuHelper.ShowPopupMenu(PointToScreen(new Point(DisplayRectangle.X + lnkAddrTypeFrom.Location.X + 10,
                DisplayRectangle.Y + lnkAddrTypeFrom.Location.Y + lnkAddrTypeFrom.Height)));
        }

        private void lnkImageArrowTo_Click(object sender, System.EventArgs e)
        {
            menuHelper = new PopupMenuHelper(copyData.AddressTo, lnkAddrTypeTo);
            // For the receiver and notify menus, the vertical position also adds their group box's
            // top.
            menuHelper.ShowPopupMenu(PointToScreen(new Point(DisplayRectangle.X + lnkAddrTypeTo.Location.X + 10,
                DisplayRectangle.Y + gbTo.Location.Y + lnkAddrTypeTo.Location.Y + lnkAddrTypeTo.Height)));
        }

        private void lnkImageArrowNotify_Click(object sender, System.EventArgs e)
        {
            // The notify menu uses the sender contact list.
            menuHelper = new PopupMenuHelper(copyData.AddressFrom, lnkAddrTypeNotify);
            menuHelper.ShowPopupMenu(PointToScreen(new Point(DisplayRectangle.X + lnkAddrTypeNotify.Location.X + 10,
                DisplayRectangle.Y + gbNotify.Location.Y + lnkAddrTypeNotify.Location.Y + lnkAddrTypeNotify.Height)));
        }

		PopupMenuHelper menuHelper;

		private bool isSwapToFrom;

		/// <summary>
		/// Runs when a type link's text changes and fills that block's address and index from the
		/// contact with that type.
		/// </summary>
		private void AddressLoad(object sender, System.EventArgs e)
		{
			if (!isSwapToFrom)
			{
				AddressContact ac = null;
				if (sender == lnkAddrTypeFrom)
				{
					ac = GetAddress(copyData.AddressFrom,lnkAddrTypeFrom.Text);
					txtFromAddr.Text = ac.Address;
					txtFromIndex.Text = ac.Index;
				}
				else if (sender == lnkAddrTypeTo)
				{
					ac = GetAddress(copyData.AddressTo,lnkAddrTypeTo.Text);
					txtToAddr.Text = ac.Address;
					txtToIndex.Text = ac.Index;
				}
				else if (sender == lnkAddrTypeNotify)
				{
					// Notify addresses are looked up in the sender contacts.
					ac = GetAddress(copyData.AddressFrom,lnkAddrTypeNotify.Text);
					txtAddrNotify.Text = ac.Address;
					txtIndexNotify.Text = ac.Index;
				}
			}
		}

		/// <summary>
		/// Получить контакт по типу адреса
		/// </summary>
		public static AddressContact GetAddress(IList address, string type)
		{
			// Uses exact, case-sensitive equality and returns the first match. If none matches, a
			// new AddressContact is returned, so callers never get null.
			foreach (AddressContact ac in address)
				if (type == ac.Type)
					return ac;
			return new AddressContact();
		}

		/// <summary>
		/// Each repaint re-anchors the arrow and postfix after the autosized link, so longer type
		/// text pushes them right. For example, link X 164 and width 76 put the arrow at 240 and
		/// the postfix at 248.
		/// </summary>
		private void lnkAddrTypeFrom_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			int X = lnkAddrTypeFrom.Location.X + lnkAddrTypeFrom.Size.Width;
			lnkImageArrowFrom.Location = 
				new System.Drawing.Point(X, lUseFrom.Location.Y);
			lUseFromPostfix.Location = 
				new System.Drawing.Point(
				lnkImageArrowFrom.Location.X + lnkImageArrowFrom.Size.Width, 
				lUseFrom.Location.Y);
		}

		private void lnkAddrTypeTo_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			int X = lnkAddrTypeTo.Location.X + lnkAddrTypeTo.Size.Width;
			lnkImageArrowTo.Location = 
				new System.Drawing.Point(X, lUseTo.Location.Y);
			lUseToPostfix.Location = 
				new System.Drawing.Point(
				lnkImageArrowTo.Location.X + lnkImageArrowTo.Size.Width, 
				lUseTo.Location.Y);
		}

		private void lnkAddrTypeNotify_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			int X = lnkAddrTypeNotify.Location.X + lnkAddrTypeNotify.Size.Width;
			lnkImageArrowNotify.Location = 
				new System.Drawing.Point(X, lUseNotify.Location.Y);
			lUseNotifyPotfix.Location = 
				new System.Drawing.Point(
				lnkImageArrowNotify.Location.X + lnkImageArrowNotify.Size.Width, 
				lUseNotify.Location.Y);
		}

		/// <summary>
		/// These two fields have their own handlers but follow the same rule as OnCtrlChanged.
		/// </summary>
		private void txtNumber_TextChanged(object sender, System.EventArgs e)
		{
			btnApply.Enabled=true;
		}

		private void txtPostOfficeName_TextChanged(object sender, System.EventArgs e)
		{
			btnApply.Enabled=true;
		}

        private void lnkAdditionalFields_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            PostLetterFields fields = new PostLetterFields();
            // The dialog is pre-filled from copyData, which holds any pending edits.
            fields.AmountOfCOD =copyData.AmountOfCOD;
            fields.FeeForShipping = copyData.FeeForShipping;
            fields.PostalNumber = copyData.PostalNumber;
            fields.Price = copyData.Price;
            fields.SpecialNote = copyData.SpecialNote;
            fields.Weight = copyData.Weight;
            FormPostLetterFields f = new FormPostLetterFields();
            f.DataLoad(fields);
            // Cancel leaves the working copy untouched. OK copies the dialog values into the
            // working copy, which SaveData later carries to the caller.
            if(f.ShowDialog(this)==DialogResult.OK)
            {
                f.DataSave(fields);
                copyData.AmountOfCOD = fields.AmountOfCOD;
                copyData.FeeForShipping = fields.FeeForShipping;
                copyData.PostalNumber = fields.PostalNumber;
                copyData.Price = fields.Price;
                copyData.SpecialNote = fields.SpecialNote;
                copyData.Weight = fields.Weight;
                btnApply.Enabled = true;
            }
        }

        private void InfoSender_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            // Opens the sender's subject form modally; this link is visible only when that form
            // exists.
            m_Data.FromSubjectForm.ShowDialog();
        }

        private void InfoReceiver_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            m_Data.ToSubjectForm.ShowDialog();
        }
	}
}
