namespace GALRIRIX.Interop.Application1C.Core.UI {
	public class ucConnectionString1C : System.Windows.Forms.UserControl {
		private System.Windows.Forms.LinkLabel lnk1Cconnection;
		private System.Windows.Forms.Label l1Cconnect;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		private Version m_Version = Version.none;
		private ConnectionParams m_ConnectionParams = new ConnectionParams();

		public ucConnectionString1C() 
		{
			InitializeComponent();
			Clear(Version.none);
		}

		public void Clear(Version version) {
			DataLoad(version, "");
		}

		public bool DataLoad(Version version, string ConnectionString) {
			m_Version = version;
			bool havePwd = m_ConnectionParams.SetConnectionSettings(version, ConnectionString);
			UpdateControls();
			return havePwd;
		}

		public string GetConnectionStringToSave(ref bool havePwd) {
			return m_ConnectionParams.ToString(m_Version, false, ref havePwd);
		}

		public string GetConnectionStringToConnect() {
			return m_ConnectionParams.ToStringWithPassword(m_Version);
		}

		public bool IsEnoughData() {
			return m_ConnectionParams.IsEnoughDataToConnect(m_Version);
		}

		private void UpdateControls() {
			lnk1Cconnection.Text = m_ConnectionParams.GetLabelString();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.lnk1Cconnection = new System.Windows.Forms.LinkLabel();
			this.l1Cconnect = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lnk1Cconnection
			// 
			this.lnk1Cconnection.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.lnk1Cconnection.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lnk1Cconnection.Location = new System.Drawing.Point(32, 22);
			this.lnk1Cconnection.Name = "lnk1Cconnection";
			this.lnk1Cconnection.Size = new System.Drawing.Size(550, 27);
			this.lnk1Cconnection.TabIndex = 7;
			this.lnk1Cconnection.TabStop = true;
			this.lnk1Cconnection.Text = "пользователь 1С: \"demo_user\"; имя сервера 1С: \"s2\"; имя ИБ 1С: \"1Cv8\\OurMegaDB\"; Имя SQL-сервера: \"s4\"; имя SQL-базы данных: \"sqldb\"; имя пользователя SQL-сервера: \"admin\";";
			this.lnk1Cconnection.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnk1Cconnection_LinkClicked);
			// 
			// l1Cconnect
			// 
			this.l1Cconnect.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.l1Cconnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
			this.l1Cconnect.Location = new System.Drawing.Point(16, 4);
			this.l1Cconnect.Name = "l1Cconnect";
			this.l1Cconnect.Size = new System.Drawing.Size(192, 23);
			this.l1Cconnect.TabIndex = 6;
			this.l1Cconnect.Text = "Параметры подключения к 1С:";
			// 
			// ucConnectionString1C
			// 
			this.Controls.Add(this.lnk1Cconnection);
			this.Controls.Add(this.l1Cconnect);
			this.Name = "ucConnectionString1C";
			this.Size = new System.Drawing.Size(600, 77);
			this.ResumeLayout(false);

		}
		#endregion

		private void lnk1Cconnection_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e) {
			PerformSafeLinkClick();
		}

		public void PerformSafeLinkClick() {
			frmConnectionString1C frmConnectionString = new frmConnectionString1C();
			frmConnectionString.DataLoad(m_ConnectionParams, m_Version);
			System.Windows.Forms.DialogResult result = SafeDialog.Show(this.ParentForm, frmConnectionString);

			if (result == System.Windows.Forms.DialogResult.OK) {
				frmConnectionString.DataSave(m_ConnectionParams);
				UpdateControls();
			}

		}
	}
}
