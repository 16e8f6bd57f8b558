/*
 * Shows 1C connection parameters as a link label and lets the user edit them in a dialog. One
 * ConnectionParams instance holds all the state. DataLoad parses a string into it for a version.
 * The getters format it either for saving, with a password flag, or for connecting, with the
 * password. Clicking the link opens frmConnectionString1C, and edits are written back only when
 * the dialog returns OK.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
	public class ucConnectionString1C : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.LinkLabel lnk1Cconnection;
		private System.Windows.Forms.Label l1Cconnect;
		private System.ComponentModel.Container components = null;

		private Version m_Version = Version.none;
		/// <summary>
		/// The single parameter set that the dialog, the label and every getter share. The
		/// constructor's Clear resets it from an empty string.
		/// </summary>
		private ConnectionParams m_ConnectionParams = new ConnectionParams();

		public ucConnectionString1C()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			
			Clear(Version.none);
		}

		public void Clear(Version version)
		{
			DataLoad(version, "");
		}

		public bool DataLoad(Version version, string ConnectionString)
		{
			m_Version = version;
			// The parse result is returned to the caller, but the label is refreshed whether
			// parsing succeeded or not.
			bool retValue = m_ConnectionParams.SetConnectionSettings(version, ConnectionString);
			UpdateControls();
			return retValue;
		}

		public string GetConnectionStringToSave(ref bool havePwd)
		{
			// havePwd goes by reference to ConnectionParams.ToString, so the caller sees whatever
			// value that call leaves in it.
			return m_ConnectionParams.ToString(m_Version, false, ref havePwd);
		}

		public string GetConnectionStringToConnect()
		{
			return m_ConnectionParams.ToStringWithPassword(m_Version);
		}

		public bool IsEnoughData()
		{
			return m_ConnectionParams.IsEnoughDataToConnect(m_Version);
		}

		private void UpdateControls()
		{
			lnk1Cconnection.Text = m_ConnectionParams.GetLabelString();
		}

		#region CLEAR_METHODS

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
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
			this.lnk1Cconnection.Text = "пользователь 1С: \"user1\"; имя сервера 1С: \"s2\"; имя ИБ 1С: \"1Cv8\\OurMegaDB\"; Имя SQL-сервера: \"s4\"; имя SQL-базы данных: \"sqldb\"; имя пользователя SQL-сервера: \"admin\";";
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
		#endregion

		private void lnk1Cconnection_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			PerformSafeLinkClick();
		}

		public void PerformSafeLinkClick()
		{
			frmConnectionString1C frmConnString = new frmConnectionString1C();
			frmConnString.DataLoad(m_ConnectionParams, m_Version);

			// On Cancel or any other result, nothing is written back and the label keeps its old
			// text.
			if (SafeDialog.Show(this.ParentForm, frmConnString) == DialogResult.OK)
			{
				frmConnString.DataSave(m_ConnectionParams);
				UpdateControls();
			}
		}
	}
}
