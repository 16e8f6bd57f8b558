/*
 * Dialog that edits a manager's stored credentials for a data exchange. On load it reads the
 * manager record, splits the stored login into a role prefix and the login itself, and decrypts
 * the password. On OK it joins the selected radio button's Tag with the login, encrypts the
 * password and updates the record. The OK button is enabled only while both text boxes pass the
 * required-field check, which runs on load and on every text change.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using log4net;
using OBVEVO.Analytics;
using OBVEVO.Common;
using OBVEVO.Common.Validation;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.CaseBook.DataMartAuthForm
{
    // <summary>
    // Форма для выдачи логина и пароля для обмена Витриной данных ФПАУ
    // </summary>
    public class DatamartAuthForm : Form
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(DatamartAuthForm));
        private readonly Guid _managerId;
        /// <summary>
        /// Replaced with fresh data on load; OKBtn_Click reads the record again rather than reusing
        /// it.
        /// </summary>
        ManagerDS _ds = new ManagerDS();
        #region painters
        private Label lblInfo;
        internal Label Label3;
        internal RadioButton rbCustomer;
        internal RadioButton rbManager;
        internal LinkLabel linkRsitRu;
        internal LinkLabel linkDatamart;
        internal Label Label2;
        internal Label lblRsitLogin;
        internal TextBox txtRsitLogin;
        internal Label lblRsitPassword;
        internal TextBox txtRsitPassword;
        internal Label Label1;
        internal Panel Panel1;
        internal Button btnCancel;
        internal Button btnOk;
        internal ToolTip tltpHint;

        private System.ComponentModel.IContainer components = null;
        // Cleans up any resources being used.
        //
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// rbCustomer starts checked, each radio button's Tag holds the login prefix written on
        /// save, and the login and password are limited to 45 and 50 characters.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            lblInfo = new Label();
            Label3 = new Label();
            rbCustomer = new RadioButton();
            rbManager = new RadioButton();
            linkRsitRu = new LinkLabel();
            linkDatamart = new LinkLabel();
            Label2 = new Label();
            lblRsitLogin = new Label();
            txtRsitLogin = new TextBox();
            lblRsitPassword = new Label();
            txtRsitPassword = new TextBox();
            Label1 = new Label();
            Panel1 = new Panel();
            btnCancel = new Button();
            btnOk = new Button();
            tltpHint = new ToolTip(components);
            Panel1.SuspendLayout();
            SuspendLayout();
            // 
            // lblInfo
            // 
            lblInfo.AutoSize = true;
            lblInfo.Location = new System.Drawing.Point(6, 7);
            lblInfo.Name = "lblInfo";
            lblInfo.Size = new System.Drawing.Size(341, 13);
            lblInfo.TabIndex = 0;
            lblInfo.Text = "Для обмена данными с Витриной данных LORDATEC необходимо ввести";
            // 
            // Label3
            // 
            Label3.AutoSize = true;
            Label3.Location = new System.Drawing.Point(6, 24);
            Label3.Margin = new Padding(2, 0, 2, 0);
            Label3.Name = "Label3";
            Label3.Size = new System.Drawing.Size(84, 13);
            Label3.TabIndex = 21;
            Label3.Text = "логин и пароль";
            // 
            // rbCustomer
            // 
            rbCustomer.AutoSize = true;
            rbCustomer.Checked = true;
            rbCustomer.Location = new System.Drawing.Point(38, 48);
            rbCustomer.Margin = new Padding(2);
            rbCustomer.Name = "rbCustomer";
            rbCustomer.Size = new System.Drawing.Size(234, 17);
            rbCustomer.TabIndex = 22;
            rbCustomer.TabStop = true;
            rbCustomer.Tag = "cst:_";
            rbCustomer.Text = "Войти как покупатель LORDATEC с паролем от ";
            rbCustomer.UseVisualStyleBackColor = true;
            rbCustomer.CheckedChanged += new EventHandler(rbCustomer_CheckedChanged);
            // 
            // rbManager
            // 
            rbManager.AutoSize = true;
            rbManager.Location = new System.Drawing.Point(38, 68);
            rbManager.Margin = new Padding(2);
            rbManager.Name = "rbManager";
            rbManager.Size = new System.Drawing.Size(224, 17);
            rbManager.TabIndex = 23;
            rbManager.Tag = "mng:_";
            rbManager.Text = "Войти как АУ с паролем, выданным на ";
            rbManager.UseVisualStyleBackColor = true;
            rbManager.CheckedChanged += new EventHandler(rbManager_CheckedChanged);
            // 
            // linkRsitRu
            // 
            linkRsitRu.AutoSize = true;
            linkRsitRu.Location = new System.Drawing.Point(269, 50);
            linkRsitRu.Margin = new Padding(2, 0, 2, 0);
            linkRsitRu.Name = "linkRsitRu";
            linkRsitRu.Size = new System.Drawing.Size(102, 13);
            linkRsitRu.TabIndex = 24;
            linkRsitRu.TabStop = true;
            linkRsitRu.Text = "кабинета на portal.example";
            linkRsitRu.LinkClicked += new LinkLabelLinkClickedEventHandler(linkRsitRu_LinkClicked);
            // 
            // linkDatamart
            // 
            linkDatamart.AutoSize = true;
            linkDatamart.Location = new System.Drawing.Point(262, 70);
            linkDatamart.Margin = new Padding(2, 0, 2, 0);
            linkDatamart.Name = "linkDatamart";
            linkDatamart.Size = new System.Drawing.Size(115, 13);
            linkDatamart.TabIndex = 25;
            linkDatamart.TabStop = true;
            linkDatamart.Text = "Витрине данных LORDATEC";
            linkDatamart.LinkClicked += new LinkLabelLinkClickedEventHandler(linkDatamart_LinkClicked);
            // 
            // Label2
            // 
            Label2.AutoSize = true;
            Label2.Location = new System.Drawing.Point(36, 97);
            Label2.Margin = new Padding(2, 0, 2, 0);
            Label2.Name = "Label2";
            Label2.Size = new System.Drawing.Size(229, 13);
            Label2.TabIndex = 26;
            Label2.Text = "Данные для входа на Витрину данных LORDATEC";
            // 
            // lblRsitLogin
            // 
            lblRsitLogin.AutoSize = true;
            lblRsitLogin.Location = new System.Drawing.Point(48, 122);
            lblRsitLogin.Margin = new Padding(2, 0, 2, 0);
            lblRsitLogin.Name = "lblRsitLogin";
            lblRsitLogin.Size = new System.Drawing.Size(41, 13);
            lblRsitLogin.TabIndex = 27;
            lblRsitLogin.Text = "Логин:";
            // 
            // txtRsitLogin
            // 
            txtRsitLogin.Location = new System.Drawing.Point(98, 120);
            txtRsitLogin.Margin = new Padding(2);
            txtRsitLogin.MaxLength = 45;
            txtRsitLogin.Name = "txtRsitLogin";
            txtRsitLogin.Size = new System.Drawing.Size(215, 21);
            txtRsitLogin.TabIndex = 28;
            txtRsitLogin.TextChanged += new EventHandler(OnValueChanged);
            // 
            // lblRsitPassword
            // 
            lblRsitPassword.AutoSize = true;
            lblRsitPassword.Location = new System.Drawing.Point(48, 148);
            lblRsitPassword.Margin = new Padding(2, 0, 2, 0);
            lblRsitPassword.Name = "lblRsitPassword";
            lblRsitPassword.Size = new System.Drawing.Size(48, 13);
            lblRsitPassword.TabIndex = 29;
            lblRsitPassword.Text = "Пароль:";
            // 
            // txtRsitPassword
            // 
            txtRsitPassword.Location = new System.Drawing.Point(98, 146);
            txtRsitPassword.Margin = new Padding(2);
            txtRsitPassword.MaxLength = 50;
            txtRsitPassword.Name = "txtRsitPassword";
            txtRsitPassword.PasswordChar = '*';
            txtRsitPassword.Size = new System.Drawing.Size(215, 21);
            txtRsitPassword.TabIndex = 30;
            txtRsitPassword.TextChanged += new EventHandler(OnValueChanged);
            // 
            // Label1
            // 
            Label1.AutoSize = true;
            Label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            Label1.Location = new System.Drawing.Point(36, 178);
            Label1.Margin = new Padding(2, 0, 2, 0);
            Label1.Name = "Label1";
            Label1.Size = new System.Drawing.Size(287, 13);
            Label1.TabIndex = 31;
            Label1.Text = "Логин и пароль будут сохранены на форме свойств АУ";
            // 
            // Panel1
            // 
            Panel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            Panel1.Controls.Add(btnCancel);
            Panel1.Controls.Add(btnOk);
            Panel1.Location = new System.Drawing.Point(0, 209);
            Panel1.Margin = new Padding(2);
            Panel1.Name = "Panel1";
            Panel1.Size = new System.Drawing.Size(401, 32);
            Panel1.TabIndex = 32;
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new System.Drawing.Point(325, 6);
            btnCancel.Margin = new Padding(2);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(67, 22);
            btnCancel.TabIndex = 1;
            btnCancel.Text = "Отмена";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += new EventHandler(CancelBtn_Click);
            // 
            // btnOk
            // 
            btnOk.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnOk.Location = new System.Drawing.Point(253, 6);
            btnOk.Margin = new Padding(2);
            btnOk.Name = "btnOk";
            btnOk.Size = new System.Drawing.Size(67, 22);
            btnOk.TabIndex = 0;
            btnOk.Text = "ОК";
            btnOk.UseVisualStyleBackColor = true;
            btnOk.Click += new EventHandler(OKBtn_Click);
            // 
            // tltpHint
            // 
            tltpHint.AutoPopDelay = 5000;
            tltpHint.InitialDelay = 500;
            tltpHint.ReshowDelay = 500;
            // 
            // DatamartAuthForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(401, 242);
            Controls.Add(Panel1);
            Controls.Add(Label1);
            Controls.Add(txtRsitPassword);
            Controls.Add(lblRsitPassword);
            Controls.Add(txtRsitLogin);
            Controls.Add(lblRsitLogin);
            Controls.Add(Label2);
            Controls.Add(linkDatamart);
            Controls.Add(linkRsitRu);
            Controls.Add(rbManager);
            Controls.Add(rbCustomer);
            Controls.Add(Label3);
            Controls.Add(lblInfo);
            Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "DatamartAuthForm";
            ShowIcon = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Авторизация на витрине данных LORDATEC";
            Load += new EventHandler(DatamartAuthForm_Load);
            Panel1.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        public DatamartAuthForm(Guid managerId)
        {
            _managerId = managerId;
            InitializeComponent();
            // Set after InitializeComponent so DPI scaling replaces the font-based mode set there.
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            AutoScaleDimensions = new System.Drawing.SizeF(96, 96);
            // Reports the window title as a screen view to the analytics singleton.
            GoogleAnalytics.Instance().SendScreen(Text);
        }

        #region button events

        private void DatamartAuthForm_Load(object sender, EventArgs e)
        {
            _ds = ManagerBO.GetById(_managerId);
            if (_ds.Manager.Count > 0)
            {
                var manager = _ds.Manager[0];
                // Null columns are skipped, which leaves the default customer choice and empty
                // fields.
                if (!manager.Isrsit_loginNull())
                {
                    LoadLoginPrefix(manager.rsit_login);
                }
                if (!manager.Isrsit_passwordNull())
                {
                    LoadPasswordAndDecode(manager.rsit_password);
                }
            }
            
            btnOk.Enabled = CheckFields();
        }
         
        private void LoadLoginPrefix(string sa)
        {
	        // Значение поля в таблице : cst:_ или mng:_ + <Реальный логин>
	        // Если cst, то суф. "покупатель" по-умолчанию, иначе "АУ"
	        
            string prefix = "cst_";
            // Example: "mng:_ivan" gives prefix "mng:" and login "ivan"; a value of five
            // characters or fewer keeps "cst_", so the customer option is selected and the login
            // box stays empty.
            if (sa != null && sa.Length > 5)
            {
		        prefix = sa.Substring(0, 4);
		        // Substring(5) skips the four-character prefix and the underscore that follows it.
		        txtRsitLogin.Text = sa.Substring(5);
	        }
            if (prefix == "cst_" || prefix == "cst:")
		    {
			    rbCustomer.Checked = true;
			    rbManager.Checked = false;
		    }
		    else
		    {
			    rbCustomer.Checked = false;
			    rbManager.Checked = true;
		    }
        }

        private void LoadPasswordAndDecode(string strEncriptedPassword)
        {
            if (!string.IsNullOrEmpty(strEncriptedPassword))
            {
                try
                {
                    // If decryption fails, the error is logged and the password box stays empty.
                    txtRsitPassword.Text = Util.DecriptString(strEncriptedPassword);
                }
                catch (Exception exc)
                {
                    _log.Error("Ошибка при загрузке пароля rsit" , exc);
                }
            }

            
        }

        private void OKBtn_Click(object sender, EventArgs e)
        {
            var manager = ManagerBO.GetById(_managerId);
            if (manager.Manager.Count > 0)
            {
                // The Tag values end with the underscore, so the saved login has the layout
                // LoadLoginPrefix expects.
                var selectedPrefix = rbCustomer.Checked ? rbCustomer.Tag.ToString() : rbManager.Tag.ToString();

                var loginWithPrefix = selectedPrefix + txtRsitLogin.Text;

                var strEncriptedPassword = Util.EncriptString(txtRsitPassword.Text);

                var managerRow = manager.Manager[0];
                managerRow.rsit_login = loginWithPrefix;
                managerRow.rsit_password = strEncriptedPassword;

                ManagerBO.Update(manager);
            }

            // DialogResult becomes OK even when no manager row was found and nothing was saved.
            DialogResult = DialogResult.OK;

        }
        /// <summary>
        ///  Проверяет корректность заполнения формы
        /// </summary>
        /// <returns></returns>
        private bool CheckFields()
        {
            // Problems are shown through the tooltip, and the result is true only when both boxes
            // pass the required check.
            var ctx = new ValidationContext(tltpHint);
            ctx.ValidateRequired(txtRsitLogin, -1);
            ctx.ValidateRequired(txtRsitPassword, -1);


            return ctx.Validated;
        }
        private void CancelBtn_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }
        
        #endregion

        private void linkRsitRu_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            const string url = "https://portal.example/auth/";
            try
            {
                // If the shell call throws, the error is logged and the address is opened in
                // Internet Explorer instead.
                WinAPIWrapper.ShellExecute(url);
            }
            catch (Exception exc)
            {
                _log.Error(string.Format("Error 2 goto url from LetterEdit for url {0}", url), exc);
                Process.Start("iexplore.exe", url);
            }
        }

        private void linkDatamart_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The page address is the configured link with "/ui.php" appended, with the same
            // fallback as above.
            string url = string.Format("{0}/ui.php", Settings.Instance.DataMartLink);
            try
            {
                WinAPIWrapper.ShellExecute(url);
            }
            catch (Exception exc)
            {
                _log.Error(string.Format("Error 2 goto url from LetterEdit for url {0}", url), exc);
                Process.Start("iexplore.exe", url);
            }
        }

        private void rbCustomer_CheckedChanged(object sender, EventArgs e)
        {
            UpdatePrefixTitle();
        }

        private void rbManager_CheckedChanged(object sender, EventArgs e)
        {
            UpdatePrefixTitle();
        }

        private void UpdatePrefixTitle()
        {
            // Both radio handlers call this: the customer option labels the field as a login, the
            // manager option as an email.
            if (rbCustomer.Checked)
            {
                lblRsitLogin.Text = "Логин:";
            }
            else
            {
                lblRsitLogin.Text = "Email:";
            }
        }

        private void OnValueChanged(object sender, EventArgs e)
        {
            btnOk.Enabled = CheckFields();
        }
    }
}
