namespace GALRIRIX.Interop.Application1C.Core.UI {
	public class ucBasesListProvider : System.Windows.Forms.UserControl {
		private System.Windows.Forms.Label l1Cconnect;
		private System.Windows.Forms.ComboBox cboxBases;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		private Version m_Version = Version.none;
		private BasesListProvider m_BasesListProvider;

		public ucBasesListProvider() 
		{
			InitializeComponent();
			Clear(Version.none);
		}

		public void Clear(Version version) {
			DataLoad(version, "");
		}

		public void DataLoad(Version version, string BaseName) {
			m_Version = version;
			FillBasesList(version);
			UpdateControls(BaseName);

		}

		private void UpdateControls(string baseName) {
			foreach (App1CBaseSettings settings in m_BasesListProvider.BasesList) {
				if (settings.BaseName == baseName && cboxBases.Items.Contains(settings)) {
					cboxBases.SelectedItem = settings;
				}
			}
		}

		private void FillBasesList(Version app1CVersion) {
			cboxBases.Text = "";
			cboxBases.SelectedItem = null;
			cboxBases.Items.Clear();

			m_BasesListProvider = new BasesListProvider(app1CVersion);
			foreach (App1CBaseSettings settings in m_BasesListProvider.BasesList) {
				cboxBases.Items.Add(settings);
			}
		}

		public string GetBaseName() {
			if (cboxBases.SelectedItem != null) {
				return ((App1CBaseSettings)cboxBases.SelectedItem).BaseName;
			}
			else {
				return string.Empty;
			}
		}

		public string GetConnectionString() {
			if (cboxBases.SelectedItem != null) {
				return ((App1CBaseSettings)cboxBases.SelectedItem).BaseString;
			}
			else {
				return string.Empty;
			}
		}

		public bool IsEnoughData() {
			return (cboxBases.SelectedItem != null);
		}

		public bool NeedLogIn(string CachedName) {
			bool result = false;

			if (CachedName.Length > 0) {
				result = true;
			}
			else {
				result = Check1CServerIfLogInNeed();
			}

			return result;
		}

		private bool Check1CServerIfLogInNeed() {
			bool result = false;
			GALRIRIX.Interop.Application1C.Interfaces.IServer1C test1CServer = null;

			try {
				test1CServer = CreateTestServer1C();
				test1CServer.Initialize(GetConnectionString());
			}
			catch (System.Exception ex) {
				if (ex.InnerException != null) {
					if (ex.InnerException.Message.StartsWith("Идентификация пользователя не выполнена") ||
						ex.InnerException.Message.StartsWith("Внешнее соединение не разрешено для указанного пользователя")) {
						//process exception after 1C check
						result = true;
					}
				}
			}
			finally {
				if (test1CServer != null) {
					test1CServer.Dispose();
					test1CServer = null;
				}
			}
			return result;
		}

		private Interop.Application1C.Interfaces.IServer1C CreateTestServer1C() {
			switch (m_Version) {
				case Version.r1C77:
					return new Objects.Server1C();
				case Version.r1С80:
					return new Objects.Server1C_8();
				case Version.r1С81:
					return new Objects.Server1C_81();
				default:
					return null;
			}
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
			this.l1Cconnect = new System.Windows.Forms.Label();
			this.cboxBases = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// l1Cconnect
			// 
			this.l1Cconnect.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.l1Cconnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
			this.l1Cconnect.Location = new System.Drawing.Point(16, 4);
			this.l1Cconnect.Name = "l1Cconnect";
			this.l1Cconnect.Size = new System.Drawing.Size(192, 23);
			this.l1Cconnect.TabIndex = 7;
			this.l1Cconnect.Text = "Информационная база 1С:";
			// 
			// cboxBases
			// 
			this.cboxBases.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.cboxBases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxBases.Location = new System.Drawing.Point(32, 24);
			this.cboxBases.Name = "cboxBases";
			this.cboxBases.Size = new System.Drawing.Size(466, 21);
			this.cboxBases.TabIndex = 8;
			// 
			// ucBasesListProvider
			// 
			this.Controls.Add(this.cboxBases);
			this.Controls.Add(this.l1Cconnect);
			this.Name = "ucBasesListProvider";
			this.Size = new System.Drawing.Size(600, 72);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
