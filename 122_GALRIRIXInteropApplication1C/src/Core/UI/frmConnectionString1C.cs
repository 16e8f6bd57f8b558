/*
 * A dialog for editing 1C connection parameters, where the user chooses either a local base
 * directory or a base on a 1C server. DataLoad copies a ConnectionParams object into the controls
 * and adapts them to the version; DataSave and GetCurrentParams copy the controls back. The check
 * button builds a connection string, including the password, from the current values and opens a
 * test server object. The outcome is recorded in m_ConnectionState, which any text edit resets to
 * none. Which controls are enabled follows the radio buttons through Type1CChanged, and for 7.7
 * the server option is disabled.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
    /// <summary>
    /// Summary description for frmConnectionString1C.
    /// </summary>
    public class frmConnectionString1C : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label l1cName;
		private System.Windows.Forms.Label l1cSrvName;
		private System.Windows.Forms.Label l1CPath;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TextBox txt1CName;
		private System.Windows.Forms.TextBox txt1CSrvName;
		private System.Windows.Forms.TextBox txt1CPath;
		private System.Windows.Forms.RadioButton rbFileType1C;
		private System.Windows.Forms.RadioButton rbSrvType1C;
		private System.Windows.Forms.Label lLocalPath;
		private System.Windows.Forms.TextBox txtLocalPath;
		private System.Windows.Forms.Button btnSelectPath;
		private System.Windows.Forms.Panel pnlSrvType;
		private System.Windows.Forms.Panel pnlFileType;
        private Label l1CPassword;
        private TextBox txt1CPassword;
        private Button btnCheckConnection;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private Container components = null;

		/// <summary>
		/// Статус подключения к 1С
		/// </summary>
        public enum ConnectionState
        {
            /// <summary>
            /// none means no connection check has been made since the last edit of a text field.
            /// </summary>
            none = -1,
            Success = 0,
            Failed = 1
        };

        /// <summary>
        /// Version used for building test connections. DataLoad replaces it; until then 8.0 is
        /// assumed.
        /// </summary>
        private Version m_Type1C = Version.r1С80;
        /// <summary>
        /// Result of the last connection check. The field is public, so callers can read it after
        /// the dialog closes.
        /// </summary>
        public ConnectionState m_ConnectionState = ConnectionState.none;

		public frmConnectionString1C()
		{
			InitializeComponent();
			// Checking the file option after UpdateControls raises CheckedChanged, which
			// recomputes which panel fields are enabled for the initial state.
			this.UpdateControls(Version.r1С80);
            this.rbFileType1C.Checked = true;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.l1cName = new System.Windows.Forms.Label();
            this.l1cSrvName = new System.Windows.Forms.Label();
            this.l1CPath = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnCheckConnection = new System.Windows.Forms.Button();
            this.txt1CName = new System.Windows.Forms.TextBox();
            this.txt1CSrvName = new System.Windows.Forms.TextBox();
            this.txt1CPath = new System.Windows.Forms.TextBox();
            this.rbFileType1C = new System.Windows.Forms.RadioButton();
            this.rbSrvType1C = new System.Windows.Forms.RadioButton();
            this.lLocalPath = new System.Windows.Forms.Label();
            this.txtLocalPath = new System.Windows.Forms.TextBox();
            this.btnSelectPath = new System.Windows.Forms.Button();
            this.pnlSrvType = new System.Windows.Forms.Panel();
            this.pnlFileType = new System.Windows.Forms.Panel();
            this.l1CPassword = new System.Windows.Forms.Label();
            this.txt1CPassword = new System.Windows.Forms.TextBox();
            this.panel1.SuspendLayout();
            this.pnlSrvType.SuspendLayout();
            this.pnlFileType.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(399, 3);
            this.btnOk.Name = "btnOk";
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "Принять";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(489, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отменить";
            // 
            // l1cName
            // 
            this.l1cName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.l1cName.Location = new System.Drawing.Point(13, 15);
            this.l1cName.Name = "l1cName";
            this.l1cName.Size = new System.Drawing.Size(217, 17);
            this.l1cName.TabIndex = 5;
            this.l1cName.Text = "Имя пользователя 1С:";
            // 
            // l1cSrvName
            // 
            this.l1cSrvName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.l1cSrvName.Location = new System.Drawing.Point(31, 6);
            this.l1cSrvName.Name = "l1cSrvName";
            this.l1cSrvName.Size = new System.Drawing.Size(217, 17);
            this.l1cSrvName.TabIndex = 3;
            this.l1cSrvName.Text = "Имя сервера 1С:Предприятия:";
            // 
            // l1CPath
            // 
            this.l1CPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.l1CPath.Location = new System.Drawing.Point(31, 32);
            this.l1CPath.Name = "l1CPath";
            this.l1CPath.Size = new System.Drawing.Size(217, 17);
            this.l1CPath.TabIndex = 4;
            this.l1CPath.Text = "Имя информационной базы на сервере:";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnCheckConnection);
            this.panel1.Controls.Add(this.btnOk);
            this.panel1.Controls.Add(this.btnCancel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.ForeColor = System.Drawing.SystemColors.ControlText;
            this.panel1.Location = new System.Drawing.Point(0, 194);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(572, 36);
            this.panel1.TabIndex = 6;
            // 
            // btnCheckConnection
            // 
            this.btnCheckConnection.Location = new System.Drawing.Point(16, 3);
            this.btnCheckConnection.Name = "btnCheckConnection";
            this.btnCheckConnection.Size = new System.Drawing.Size(138, 23);
            this.btnCheckConnection.TabIndex = 2;
            this.btnCheckConnection.Text = "Проверить соединение";
            this.btnCheckConnection.Click += new System.EventHandler(this.btnCheckConnection_Click);
            // 
            // txt1CName
            // 
            this.txt1CName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txt1CName.Location = new System.Drawing.Point(254, 15);
            this.txt1CName.Name = "txt1CName";
            this.txt1CName.Size = new System.Drawing.Size(310, 20);
            this.txt1CName.TabIndex = 0;
            this.txt1CName.Text = "user1";
            this.txt1CName.TextChanged += new System.EventHandler(this.txt1CName_TextChanged);
            // 
            // txt1CSrvName
            // 
            this.txt1CSrvName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txt1CSrvName.Location = new System.Drawing.Point(254, 4);
            this.txt1CSrvName.Name = "txt1CSrvName";
            this.txt1CSrvName.Size = new System.Drawing.Size(310, 20);
            this.txt1CSrvName.TabIndex = 0;
            this.txt1CSrvName.Text = "srv1c.example";
            this.txt1CSrvName.TextChanged += new System.EventHandler(this.txt1CSrvName_TextChanged);
            // 
            // txt1CPath
            // 
            this.txt1CPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txt1CPath.Location = new System.Drawing.Point(254, 30);
            this.txt1CPath.Name = "txt1CPath";
            this.txt1CPath.Size = new System.Drawing.Size(310, 20);
            this.txt1CPath.TabIndex = 1;
            this.txt1CPath.Text = "1Сtest";
            this.txt1CPath.TextChanged += new System.EventHandler(this.txt1CPath_TextChanged);
            // 
            // rbFileType1C
            // 
            this.rbFileType1C.Location = new System.Drawing.Point(16, 64);
            this.rbFileType1C.Name = "rbFileType1C";
            this.rbFileType1C.Size = new System.Drawing.Size(298, 17);
            this.rbFileType1C.TabIndex = 2;
            this.rbFileType1C.Text = "Локальная информационная база";
            this.rbFileType1C.CheckedChanged += new System.EventHandler(this.rbFileType1C_CheckedChanged);
            // 
            // rbSrvType1C
            // 
            this.rbSrvType1C.Location = new System.Drawing.Point(16, 116);
            this.rbSrvType1C.Name = "rbSrvType1C";
            this.rbSrvType1C.Size = new System.Drawing.Size(298, 17);
            this.rbSrvType1C.TabIndex = 4;
            this.rbSrvType1C.Text = "Информационная база на сервере 1С:Предприятия";
            this.rbSrvType1C.CheckedChanged += new System.EventHandler(this.rbSrvType1C_CheckedChanged);
            // 
            // lLocalPath
            // 
            this.lLocalPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lLocalPath.Location = new System.Drawing.Point(31, 11);
            this.lLocalPath.Name = "lLocalPath";
            this.lLocalPath.Size = new System.Drawing.Size(217, 17);
            this.lLocalPath.TabIndex = 2;
            this.lLocalPath.Text = "Каталог информационной базы:";
            // 
            // txtLocalPath
            // 
            this.txtLocalPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtLocalPath.Location = new System.Drawing.Point(254, 9);
            this.txtLocalPath.Name = "txtLocalPath";
            this.txtLocalPath.Size = new System.Drawing.Size(227, 20);
            this.txtLocalPath.TabIndex = 0;
            this.txtLocalPath.Text = "e:\\1cdb";
            this.txtLocalPath.TextChanged += new System.EventHandler(this.txtLocalPath_TextChanged);
            // 
            // btnSelectPath
            // 
            this.btnSelectPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectPath.Location = new System.Drawing.Point(490, 8);
            this.btnSelectPath.Name = "btnSelectPath";
            this.btnSelectPath.TabIndex = 1;
            this.btnSelectPath.Text = "Выбрать";
            this.btnSelectPath.Click += new System.EventHandler(this.btnSelectPath_Click);
            // 
            // pnlSrvType
            // 
            this.pnlSrvType.Controls.Add(this.txt1CSrvName);
            this.pnlSrvType.Controls.Add(this.txt1CPath);
            this.pnlSrvType.Controls.Add(this.l1cSrvName);
            this.pnlSrvType.Controls.Add(this.l1CPath);
            this.pnlSrvType.Location = new System.Drawing.Point(0, 138);
            this.pnlSrvType.Name = "pnlSrvType";
            this.pnlSrvType.Size = new System.Drawing.Size(570, 55);
            this.pnlSrvType.TabIndex = 5;
            // 
            // pnlFileType
            // 
            this.pnlFileType.Controls.Add(this.txtLocalPath);
            this.pnlFileType.Controls.Add(this.lLocalPath);
            this.pnlFileType.Controls.Add(this.btnSelectPath);
            this.pnlFileType.Location = new System.Drawing.Point(0, 81);
            this.pnlFileType.Name = "pnlFileType";
            this.pnlFileType.Size = new System.Drawing.Size(571, 32);
            this.pnlFileType.TabIndex = 3;
            // 
            // l1CPassword
            // 
            this.l1CPassword.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.l1CPassword.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.l1CPassword.Location = new System.Drawing.Point(15, 41);
            this.l1CPassword.Name = "l1CPassword";
            this.l1CPassword.Size = new System.Drawing.Size(217, 17);
            this.l1CPassword.TabIndex = 29;
            this.l1CPassword.Text = "Пароль пользователя 1С:";
            // 
            // txt1CPassword
            // 
            this.txt1CPassword.Location = new System.Drawing.Point(254, 41);
            this.txt1CPassword.Name = "txt1CPassword";
            this.txt1CPassword.PasswordChar = '*';
            this.txt1CPassword.Size = new System.Drawing.Size(310, 20);
            this.txt1CPassword.TabIndex = 1;
            this.txt1CPassword.Text = "";
            this.txt1CPassword.TextChanged += new System.EventHandler(this.txt1CPassword_TextChanged);
            // 
            // frmConnectionString1C
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(572, 230);
            this.Controls.Add(this.l1CPassword);
            this.Controls.Add(this.txt1CPassword);
            this.Controls.Add(this.pnlFileType);
            this.Controls.Add(this.pnlSrvType);
            this.Controls.Add(this.txt1CName);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.rbSrvType1C);
            this.Controls.Add(this.rbFileType1C);
            this.Controls.Add(this.l1cName);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmConnectionString1C";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Параметры подключения к 1С";
            this.panel1.ResumeLayout(false);
            this.pnlSrvType.ResumeLayout(false);
            this.pnlFileType.ResumeLayout(false);
            this.ResumeLayout(false);
		}
		#endregion
		#region user's handler

		private void rbFileType1C_CheckedChanged(object sender, System.EventArgs e)
		{
			this.Type1CChanged();
		}

        /// <summary>
        /// Событие, вызываемое при смене типа подключения 1С
        /// </summary>
		private void Type1CChanged()
		{
			// Each panel's child controls are enabled only when its option is selected. The file
			// panel counts as selected whenever the server option is not.
			this.EnablePanel(pnlFileType, !rbSrvType1C.Checked);
			this.EnablePanel(pnlSrvType, rbSrvType1C.Checked);
		}

        /// <summary>
        /// Устанавливает доступность элементов в панели
        /// </summary>
        /// <param name="pnl">Панель</param>
        /// <param name="enabled">доступна?</param>
		private void EnablePanel(Panel pnl, bool enabled)
		{
			// Only the direct children change; the panel's own Enabled property is left as it is.
			foreach (Control ctrl in pnl.Controls)
				ctrl.Enabled = enabled;
		}
		
        /// <summary>
        /// обновление элементов управления на форме в соответствии с типом подключения к 1С
        /// </summary>
        /// <param name="t1c"></param>
		private void UpdateControls(Version t1c)
		{
			switch (t1c)
			{
				case Version.r1C77:
					// 7.7 has no server mode, so the server option is disabled and the file option
					// forced on. The Type1CChanged call below then disables the server panel's
					// fields.
					rbSrvType1C.Enabled = false;
					rbFileType1C.Checked = true;
					pnlSrvType.Enabled = false;
					break;
				default:
					rbSrvType1C.Enabled = true;
					pnlSrvType.Enabled = true;
					break;
			}
			this.Type1CChanged();
		}

		private void rbSrvType1C_CheckedChanged(object sender, System.EventArgs e)
		{
			this.Type1CChanged();
		}
		#endregion

        /// <summary>
        /// Отображение параметров подключения к базе данных
        /// </summary>
        /// <param name="cparams"></param>
        /// <param name="version"></param>
		public void DataLoad(ConnectionParams cparams, Version version)
		{
			this.m_Type1C = version;
			// Setting the radio buttons raises CheckedChanged, so Type1CChanged runs again. Any
			// text the following assignments change also resets m_ConnectionState to none.
			rbSrvType1C.Checked = cparams.IsSrvType;
			rbFileType1C.Checked = !cparams.IsSrvType;
			txt1CName.Text = cparams.UserName1C;
			txt1CPassword.Text = cparams.Password1C;
			txt1CPath.Text = cparams.FileName1C;
			txt1CSrvName.Text = cparams.SrvName1C ;
			txtLocalPath.Text = cparams.LocalFile1C;
			// UpdateControls runs last, so a 7.7 version overrides a stored server mode by forcing
			// the file option.
			this.UpdateControls(m_Type1C);
		}

		/// <summary>
		/// Сохранение значений в объекте переданном по ссылке 
		/// </summary>
		/// <param name="cparams"></param>
		public void DataSave(ConnectionParams cparams)
		{
			cparams.IsSrvType = rbSrvType1C.Checked;
			cparams.UserName1C = txt1CName.Text;
            cparams.Password1C = txt1CPassword.Text;
			// Only the selected mode's location fields are written. The other mode's fields in
			// cparams keep whatever values they already had.
			if (rbFileType1C.Checked)
			{
				cparams.LocalFile1C = txtLocalPath.Text;
			}
			else
			{
				cparams.FileName1C = txt1CPath.Text;
				cparams.SrvName1C = txt1CSrvName.Text;
			}
		}
		/// <summary>
		/// Возвращает объект с текущими параметрами подключения к 1С
		/// </summary>
		/// <returns></returns>
        public ConnectionParams GetCurrentParams()
		{
			// Because the object is fresh, the fields of the unselected mode are empty in the
			// result.
			ConnectionParams cparams = new ConnectionParams();
			this.DataSave(cparams);
			return cparams;

        }

        /// <summary>
        /// Выбор каталога базы 1С
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSelectPath_Click(object sender, System.EventArgs e)
        {
            using (FolderBrowserDialog dlg = new FolderBrowserDialog())
            {
                dlg.Description = "Укажите путь к информационной базе:";
                dlg.ShowNewFolderButton = false;
                // SafeDialog shows the folder browser from the message loop of a hidden host form
                // and returns its result. The text box changes only when the user confirms with
                // OK.
                if (SafeDialog.Show(this, dlg) == DialogResult.OK)
                    txtLocalPath.Text = dlg.SelectedPath;
            }
        }

        private IServer1C CreateTestServer1C(ref string comm_line)
        {
            ConnectionParams parms = this.GetCurrentParams();
            // The string includes the password because the test server must log on with it. It is
            // formatted for m_Type1C.
            comm_line = parms.ToStringWithPassword(this.m_Type1C);
            switch (this.m_Type1C)
            {
                case Version.r1C77:
                    return new Server1C();
                case Version.r1С80:
                    return new Server1C_8();
            }

            // Versions other than 7.7 and 8.0 get no server object.
            return null;
        }

        /// <summary>
        /// Проверка соединения
        /// </summary>
        private void CheckConnection()
        {
            IServer1C test_server = null;

            try
            {
                string com_line = string.Empty;
                test_server = this.CreateTestServer1C(ref com_line);

                // Initialize returning false means the server refused the connection without
                // throwing.
                if (!test_server.Initialize(com_line))
                {
                    this.m_ConnectionState = ConnectionState.Failed;
                    MessageBox.Show("Сервер 1С сообщает, что соединение установить нельзя.\r\nПожалуйста, проверьте параметры подключения", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
                else
                {
                    // The server is released at once and the variable cleared, so the finally
                    // block does not dispose it a second time.
                    test_server.Dispose();
                    test_server = null;
                    this.m_ConnectionState = ConnectionState.Success;
                    MessageBox.Show("Cоединение можно успешно установить!", "Успех!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            catch (System.Reflection.TargetInvocationException ex)
            {
                // Only TargetInvocationException is caught here, and its inner exception carries
                // the server's message when there is one. Other exceptions propagate after the
                // finally block has disposed the server.
                this.m_ConnectionState = ConnectionState.Failed;
                if (ex.InnerException != null)
                    MessageBox.Show(String.Format("Cоединение установить нельзя. Сервер 1С сообщает: \r\n \"{0}\"", ex.InnerException.Message), "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                else
                    MessageBox.Show("Сервер 1С сообщает, что соединение установить нельзя.\r\nПожалуйста, проверьте параметры подключения", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            finally
            {
                if (test_server != null)
                {
                    test_server.Dispose();
                    test_server = null;
                }
            }
        }

        /// <summary>
        /// кнопка "проверить соединение" (проверки типа подключения - ФАЙЛОВЫЙ!!!)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCheckConnection_Click(object sender, System.EventArgs e)
        {
            // Only local-base mode is checked. With the server option selected, the button does
            // nothing.
            if (rbFileType1C.Checked)
            {
                // A missing directory is reported before any server object is created.
                if (System.IO.Directory.Exists(txtLocalPath.Text))
                {
                    this.CheckConnection();
                }
                else
                {
                    MessageBox.Show(String.Format("Указанный каталог информационной базы не существует\r\n{0}", txtLocalPath.Text), "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
        }

        /// <summary>
        /// The button's DialogResult of OK closes the dialog on its own; this handler adds nothing.
        /// </summary>
        private void btnOk_Click(object sender, System.EventArgs e)
        {
        }

        private void txtLocalPath_TextChanged(object sender, System.EventArgs e)
        {
            // Any edit invalidates the result of a previous connection check.
            this.m_ConnectionState = ConnectionState.none;
        }

        private void txt1CSrvName_TextChanged(object sender, System.EventArgs e)
        {
            this.m_ConnectionState = ConnectionState.none;
        }

        private void txt1CPath_TextChanged(object sender, System.EventArgs e)
        {
            this.m_ConnectionState = ConnectionState.none;
        }

        private void txt1CName_TextChanged(object sender, System.EventArgs e)
        {
            this.m_ConnectionState = ConnectionState.none;
        }
        
        /// <summary>
        /// Изменение пароля пользователя
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void txt1CPassword_TextChanged(object sender, EventArgs e)
        {
            this.m_ConnectionState = ConnectionState.none;
        }
	}
}
