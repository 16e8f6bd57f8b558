/*
 * Lets the user pick a 1C infobase for a given version from a drop-down list, then reports the
 * name and connection string of the selected entry. DataLoad rebuilds the list from a new
 * BasesListProvider and then reselects the entry whose BaseName matches. NeedLogIn decides whether
 * credentials are needed. With no cached name, it finds out by opening a throwaway server
 * connection to the selected base.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
	public class ucBasesListProvider : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label l1Cconnect;
		private System.Windows.Forms.ComboBox cboxBases;
		private BasesListProvider m_BasesListProvider;

		private Version m_Version = Version.none;


		private System.ComponentModel.Container components = null;

		public ucBasesListProvider()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			
			// Calling Clear here sets m_BasesListProvider before any other member can read it.
			Clear(Version.none);
		}

		public void Clear(Version version)
		{
			DataLoad(version, "");
		}

		public void DataLoad(Version version, string BaseName)
		{
			m_Version = version;
			FillBasesList(version);
			UpdateControls(BaseName);
		}

		private void UpdateControls(string baseName)
		{
			foreach (App1CBaseSettings base1C in m_BasesListProvider.BasesList)
			{
				// Each matching base is selected in turn, so with duplicate names the last one
				// wins. An empty or unknown name leaves nothing selected.
				if (base1C.BaseName == baseName &&
					cboxBases.Items.Contains(base1C))
				{
					cboxBases.SelectedItem = base1C;
				}
			}
		}

		private void FillBasesList(Version app1CVersion)
		{
			// Text and selection are reset before the items, so a choice from the previous version
			// cannot survive into the new list.
			cboxBases.Text = "";
			cboxBases.SelectedItem = null;
			cboxBases.Items.Clear();

			m_BasesListProvider = new BasesListProvider(app1CVersion);

			foreach (App1CBaseSettings base1C in m_BasesListProvider.BasesList)
			{
				cboxBases.Items.Add(base1C);
			}
		}

		public string GetBaseName()
		{
			if (cboxBases.SelectedItem != null)
			{
				return ((App1CBaseSettings)cboxBases.SelectedItem).BaseName;
			}
			else
			{
				return string.Empty;
			}
		}

		public string GetConnectionString()
		{
			if (cboxBases.SelectedItem != null)
			{
				return ((App1CBaseSettings)cboxBases.SelectedItem).BaseString;
			}
			else
			{
				return string.Empty;
			}
		}

		public bool IsEnoughData()
		{
			return (cboxBases.SelectedItem != null);
		}

		public bool NeedLogIn(string CachedName)
		{
			bool retValue = false;

			// CachedName must be non-null. Any non-empty name returns true at once, without
			// contacting the server.
			if (CachedName.Length > 0)
			{
				retValue = true;
			}
			else
			{
				retValue = Check1CServerIfLogInNeed();
			}

			return retValue;
		}

		private bool Check1CServerIfLogInNeed()
		{
			bool retValue = false;
			IServer1C server1C = null;

			try
			{
				server1C = CreateTestServer1C();
				// If nothing is selected, GetConnectionString passes an empty string here.
				server1C.Initialize(GetConnectionString());
			}
			catch (System.Exception exc)
			{
				// Only an inner exception whose message starts with one of these two fixed
				// prefixes means a login is needed. Any other failure, like a clean success,
				// returns false.
				if (exc.InnerException != null
					&& (exc.InnerException.Message.StartsWith("Идентификация пользователя не выполнена")
						|| exc.InnerException.Message.StartsWith("Внешнее соединение не разрешено для указанного пользователя")))
				{
					retValue = true;
				}
			}
			finally
			{
				// The probe server is disposed on every path, whether Initialize succeeded or
				// threw.
				if (server1C != null)
				{
					server1C.Dispose();
					server1C = null;
				}
			}

			return retValue;
		}

		private IServer1C CreateTestServer1C()
		{
			switch(m_Version)
			{
				case Version.r1C77:
					return new Server1C();

				case Version.r1С80:
					return new Server1C_8();

                case Version.r1С81:
                    return new Server1C_81();
            }

			// For an unmatched version such as Version.none, the factory returns null. Initialize
			// then throws a NullReferenceException, which has no inner exception, so the probe
			// returns false.
			return null;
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
		#endregion
	}
}
