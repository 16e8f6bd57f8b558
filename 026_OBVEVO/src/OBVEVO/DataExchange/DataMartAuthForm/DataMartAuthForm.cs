/*
 * Dialog that edits the login and password that one manager record keeps for data mart exchange.
 * On load it reads the manager row, splits the stored login into a role prefix and the remaining
 * text, and decrypts the stored password into its box. Edits to either box re-run validation. On
 * OK it joins the selected radio's Tag prefix to the typed login, encrypts the password, saves
 * both to the row and closes with DialogResult.OK.
 */
namespace OBVEVO.DataExchange.DataMartAuthForm
{
    using System;
    using System.Diagnostics;
    using System.Windows.Forms;

    using log4net;

    using OBVEVO.Analytics;
    using OBVEVO.Common;
    using OBVEVO.Common.Validation;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;

    public class DatamartAuthForm : Form
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DatamartAuthForm));
        private readonly Guid managerId;
        private ManagerDS ds = new ManagerDS();
        private System.ComponentModel.IContainer components = null;
        private Label lblInfo;
        internal Label CredentialsLabel;
        internal RadioButton CustomerRadio;
        internal RadioButton ManagerRadio;
        internal LinkLabel RsitLink;
        internal LinkLabel DatamartLink;
        internal Label DatamartInfoLabel;
        internal Label LoginLabel;
        internal TextBox LoginTextBox;
        internal Label PasswordLabel;
        internal TextBox PasswordTextBox;
        internal Label NoticeLabel;
        internal Panel ButtonPanel;
        internal Button DismissButton;
        internal Button ConfirmButton;
        internal ToolTip HelpTip;

        /// <summary>
        /// Scaling is set after InitializeComponent so the DPI mode and 96x96 dimensions replace
        /// the designer's font-based values. The analytics call comes last because Text is only
        /// assigned inside InitializeComponent.
        /// </summary>
        public DatamartAuthForm(Guid managerId)
        {
            this.managerId = managerId;
            InitializeComponent();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            GoogleAnalytics.Instance().SendScreen(Text);
        }
		
        private void DatamartAuthForm_Load(object sender, EventArgs e)
        {
            // Only the first Manager row is read. With no rows, the boxes keep their designer
            // defaults.
            ds = ManagerBO.GetById(managerId);
            if (ds.Manager.Count > 0)
            {
                ManagerDS.ManagerRow row = ds.Manager[0];
                if (!row.Isrsit_loginNull())
                {
                    LoadRsitLogin(row.rsit_login);
                }
                if (!row.Isrsit_passwordNull())
                {
                    LoadRsitPassword(row.rsit_password);
                }
            }
            // Runs after the saved values are filled in, so OK starts enabled only if the required
            // checks pass for both boxes.
            ConfirmButton.Enabled = Validate();
        }
        /// <summary>
        /// The first four characters are the role head and everything after the fifth is the login,
        /// matching the five-character Tag prefixes written on OK. For example, "cst:_john" gives
        /// head "cst:" and box text "john". A null login, or one of five characters or fewer, keeps
        /// the default head and leaves the box untouched, which selects the customer radio.
        /// </summary>
        private void LoadRsitLogin(string login)
        {
            string head = "cst_";
            if (login != null && login.Length > 5)
            {
                head = login.Substring(0, 4);
                LoginTextBox.Text = login.Substring(5);
            }
            if (head.StartsWith("cst"))
            {
                CustomerRadio.Checked = true;
                ManagerRadio.Checked = false;
            }
            else
            {
                CustomerRadio.Checked = false;
                ManagerRadio.Checked = true;
            }
        }
        private void LoadRsitPassword(string password)
        {
            // A decryption failure is logged and the box keeps its current text, so the form still
            // opens.
            if (!string.IsNullOrEmpty(password))
            {
                try
                {
                    PasswordTextBox.Text = Util.DecriptString(password);
                }
                catch (Exception ex)
                {
                    log.Error("Ошибка при загрузке пароля rsit", ex);
                }
            }
        }
        /// <summary>
        /// Кнопка ОК
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Re-reads the row instead of reusing the field loaded on open. If the manager is
            // missing, nothing is saved, yet the dialog still returns OK.
            ManagerDS ds = ManagerBO.GetById(managerId);
            if (ds.Manager.Count > 0)
            {
                string loginHead = CustomerRadio.Checked ? CustomerRadio.Tag.ToString() : ManagerRadio.Tag.ToString();
                string rsitLogin = loginHead + LoginTextBox.Text;
                string rsitPassword = Util.EncriptString(PasswordTextBox.Text);

                ManagerDS.ManagerRow mRow = ds.Manager[0];
                mRow.rsit_login = rsitLogin;
                mRow.rsit_password = rsitPassword;
                ManagerBO.Update(ds);
            }

            this.DialogResult = DialogResult.OK;
        }
        /// <summary>
        /// Кнопка Отмена
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e) => DialogResult=DialogResult.Cancel;
        /// <summary>
        /// Runs the required check on both boxes through a context bound to HelpTip and returns its
        /// combined Validated flag.
        /// </summary>
        private bool Validate()
        {
            ValidationContext vs = new ValidationContext(HelpTip);
            vs.ValidateRequired(LoginTextBox, -1, false);
            vs.ValidateRequired(PasswordTextBox, -1, false);

            return vs.Validated;
        }
        private void linkRsitRu_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            string url = "https://rsit.ru/auth/";
            // If the shell launch throws, the error is logged and the page is opened in Internet
            // Explorer instead.
            try
            {
                WinAPIWrapper.ShellExecute(url);
            }
            catch (Exception ex)
            {
                log.Error(string.Format("Error 2 goto url from LetterEdit for url {0}", url), ex);
                Process.Start("iexplore.exe", url);
            }
        }
        private void linkDatamart_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Appends a fixed page path to the configured DataMart link and uses the same fallback
            // as the other link.
            string url = String.Format("{0}/ui.php", Settings.Instance.DataMartLink);
            try
            {
                WinAPIWrapper.ShellExecute(url);
            }
            catch (Exception ex)
            {
                log.Error(string.Format("Error 2 goto url from LetterEdit for url {0}", url), ex);
                Process.Start("iexplore.exe", url);
            }
        }
        private void rbCustomer_CheckedChanged(object sender, EventArgs e) => SetLoginLabel();
        private void rbManager_CheckedChanged(object sender, EventArgs e) => SetLoginLabel();
        /// <summary>
        /// Customer logins are captioned as a login and manager logins as an email. Both radios
        /// call this on CheckedChanged.
        /// </summary>
        private void SetLoginLabel()
        {
            if (CustomerRadio.Checked)
            {
                LoginLabel.Text = "Логин:";
            }
            else
            {
                LoginLabel.Text = "Email:";
            }
        }
        private void txtRsitLogin_TextChanged(object sender, EventArgs e) => ConfirmButton.Enabled = Validate();

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblInfo = new System.Windows.Forms.Label();
			this.CredentialsLabel = new System.Windows.Forms.Label();
			this.CustomerRadio = new System.Windows.Forms.RadioButton();
			this.ManagerRadio = new System.Windows.Forms.RadioButton();
			this.RsitLink = new System.Windows.Forms.LinkLabel();
			this.DatamartLink = new System.Windows.Forms.LinkLabel();
			this.DatamartInfoLabel = new System.Windows.Forms.Label();
			this.LoginLabel = new System.Windows.Forms.Label();
			this.LoginTextBox = new System.Windows.Forms.TextBox();
			this.PasswordLabel = new System.Windows.Forms.Label();
			this.PasswordTextBox = new System.Windows.Forms.TextBox();
			this.NoticeLabel = new System.Windows.Forms.Label();
			this.ButtonPanel = new System.Windows.Forms.Panel();
			this.DismissButton = new System.Windows.Forms.Button();
			this.ConfirmButton = new System.Windows.Forms.Button();
			this.HelpTip = new System.Windows.Forms.ToolTip(this.components);
			this.ButtonPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblInfo
			// 
			this.lblInfo.AutoSize = true;
			this.lblInfo.Location = new System.Drawing.Point(6, 7);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(341, 13);
			this.lblInfo.TabIndex = 0;
			this.lblInfo.Text = "Для обмена данными с Витриной данных LORDATEC необходимо ввести";
			// 
			// Label3
			// 
			this.CredentialsLabel.AutoSize = true;
			this.CredentialsLabel.Location = new System.Drawing.Point(6, 24);
			this.CredentialsLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.CredentialsLabel.Name = "Label3";
			this.CredentialsLabel.Size = new System.Drawing.Size(84, 13);
			this.CredentialsLabel.TabIndex = 21;
			this.CredentialsLabel.Text = "логин и пароль";
			// 
			// rbCustomer
			// 
			this.CustomerRadio.AutoSize = true;
			this.CustomerRadio.Checked = true;
			this.CustomerRadio.Location = new System.Drawing.Point(38, 48);
			this.CustomerRadio.Margin = new System.Windows.Forms.Padding(2);
			this.CustomerRadio.Name = "rbCustomer";
			this.CustomerRadio.Size = new System.Drawing.Size(234, 17);
			this.CustomerRadio.TabIndex = 22;
			this.CustomerRadio.TabStop = true;
			this.CustomerRadio.Tag = "cst:_";
			this.CustomerRadio.Text = "Войти как покупатель LORDATEC с паролем от ";
			this.CustomerRadio.UseVisualStyleBackColor = true;
			this.CustomerRadio.CheckedChanged += new System.EventHandler(this.rbCustomer_CheckedChanged);
			// 
			// rbManager
			// 
			this.ManagerRadio.AutoSize = true;
			this.ManagerRadio.Location = new System.Drawing.Point(38, 68);
			this.ManagerRadio.Margin = new System.Windows.Forms.Padding(2);
			this.ManagerRadio.Name = "rbManager";
			this.ManagerRadio.Size = new System.Drawing.Size(224, 17);
			this.ManagerRadio.TabIndex = 23;
			this.ManagerRadio.Tag = "mng:_";
			this.ManagerRadio.Text = "Войти как АУ с паролем, выданным на ";
			this.ManagerRadio.UseVisualStyleBackColor = true;
			this.ManagerRadio.CheckedChanged += new System.EventHandler(this.rbManager_CheckedChanged);
			// 
			// linkRsitRu
			// 
			this.RsitLink.AutoSize = true;
			this.RsitLink.Location = new System.Drawing.Point(269, 50);
			this.RsitLink.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.RsitLink.Name = "linkRsitRu";
			this.RsitLink.Size = new System.Drawing.Size(102, 13);
			this.RsitLink.TabIndex = 24;
			this.RsitLink.TabStop = true;
			this.RsitLink.Text = "кабинета на rsit.ru";
			this.RsitLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkRsitRu_LinkClicked);
			// 
			// linkDatamart
			// 
			this.DatamartLink.AutoSize = true;
			this.DatamartLink.Location = new System.Drawing.Point(262, 70);
			this.DatamartLink.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.DatamartLink.Name = "linkDatamart";
			this.DatamartLink.Size = new System.Drawing.Size(115, 13);
			this.DatamartLink.TabIndex = 25;
			this.DatamartLink.TabStop = true;
			this.DatamartLink.Text = "Витрине данных LORDATEC";
			this.DatamartLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkDatamart_LinkClicked);
			// 
			// Label2
			// 
			this.DatamartInfoLabel.AutoSize = true;
			this.DatamartInfoLabel.Location = new System.Drawing.Point(36, 97);
			this.DatamartInfoLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.DatamartInfoLabel.Name = "Label2";
			this.DatamartInfoLabel.Size = new System.Drawing.Size(229, 13);
			this.DatamartInfoLabel.TabIndex = 26;
			this.DatamartInfoLabel.Text = "Данные для входа на Витрину данных LORDATEC";
			// 
			// lblRsitLogin
			// 
			this.LoginLabel.AutoSize = true;
			this.LoginLabel.Location = new System.Drawing.Point(48, 122);
			this.LoginLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.LoginLabel.Name = "lblRsitLogin";
			this.LoginLabel.Size = new System.Drawing.Size(41, 13);
			this.LoginLabel.TabIndex = 27;
			this.LoginLabel.Text = "Логин:";
			// 
			// txtRsitLogin
			// 
			this.LoginTextBox.Location = new System.Drawing.Point(98, 120);
			this.LoginTextBox.Margin = new System.Windows.Forms.Padding(2);
			this.LoginTextBox.MaxLength = 45;
			this.LoginTextBox.Name = "txtRsitLogin";
			this.LoginTextBox.Size = new System.Drawing.Size(215, 21);
			this.LoginTextBox.TabIndex = 28;
			this.LoginTextBox.TextChanged += new System.EventHandler(this.txtRsitLogin_TextChanged);
			// 
			// lblRsitPassword
			// 
			this.PasswordLabel.AutoSize = true;
			this.PasswordLabel.Location = new System.Drawing.Point(48, 148);
			this.PasswordLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.PasswordLabel.Name = "lblRsitPassword";
			this.PasswordLabel.Size = new System.Drawing.Size(48, 13);
			this.PasswordLabel.TabIndex = 29;
			this.PasswordLabel.Text = "Пароль:";
			// 
			// txtRsitPassword
			// 
			this.PasswordTextBox.Location = new System.Drawing.Point(98, 146);
			this.PasswordTextBox.Margin = new System.Windows.Forms.Padding(2);
			this.PasswordTextBox.MaxLength = 50;
			this.PasswordTextBox.Name = "txtRsitPassword";
			this.PasswordTextBox.PasswordChar = '*';
			this.PasswordTextBox.Size = new System.Drawing.Size(215, 21);
			this.PasswordTextBox.TabIndex = 30;
			this.PasswordTextBox.TextChanged += new System.EventHandler(this.txtRsitLogin_TextChanged);
			// 
			// Label1
			// 
			this.NoticeLabel.AutoSize = true;
			this.NoticeLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.NoticeLabel.Location = new System.Drawing.Point(36, 178);
			this.NoticeLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			this.NoticeLabel.Name = "Label1";
			this.NoticeLabel.Size = new System.Drawing.Size(287, 13);
			this.NoticeLabel.TabIndex = 31;
			this.NoticeLabel.Text = "Логин и пароль будут сохранены на форме свойств АУ";
			// 
			// Panel1
			// 
			this.ButtonPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.ButtonPanel.Controls.Add(this.DismissButton);
			this.ButtonPanel.Controls.Add(this.ConfirmButton);
			this.ButtonPanel.Location = new System.Drawing.Point(0, 209);
			this.ButtonPanel.Margin = new System.Windows.Forms.Padding(2);
			this.ButtonPanel.Name = "Panel1";
			this.ButtonPanel.Size = new System.Drawing.Size(401, 32);
			this.ButtonPanel.TabIndex = 32;
			// 
			// btnCancel
			// 
			this.DismissButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.DismissButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.DismissButton.Location = new System.Drawing.Point(325, 6);
			this.DismissButton.Margin = new System.Windows.Forms.Padding(2);
			this.DismissButton.Name = "btnCancel";
			this.DismissButton.Size = new System.Drawing.Size(67, 22);
			this.DismissButton.TabIndex = 1;
			this.DismissButton.Text = "Отмена";
			this.DismissButton.UseVisualStyleBackColor = true;
			this.DismissButton.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnOk
			// 
			this.ConfirmButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.ConfirmButton.Location = new System.Drawing.Point(253, 6);
			this.ConfirmButton.Margin = new System.Windows.Forms.Padding(2);
			this.ConfirmButton.Name = "btnOk";
			this.ConfirmButton.Size = new System.Drawing.Size(67, 22);
			this.ConfirmButton.TabIndex = 0;
			this.ConfirmButton.Text = "ОК";
			this.ConfirmButton.UseVisualStyleBackColor = true;
			this.ConfirmButton.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// toolTip1
			// 
			this.HelpTip.AutoPopDelay = 5000;
			this.HelpTip.InitialDelay = 500;
			this.HelpTip.ReshowDelay = 500;
			// 
			// DatamartAuthForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(401, 242);
			this.Controls.Add(this.ButtonPanel);
			this.Controls.Add(this.NoticeLabel);
			this.Controls.Add(this.PasswordTextBox);
			this.Controls.Add(this.PasswordLabel);
			this.Controls.Add(this.LoginTextBox);
			this.Controls.Add(this.LoginLabel);
			this.Controls.Add(this.DatamartInfoLabel);
			this.Controls.Add(this.DatamartLink);
			this.Controls.Add(this.RsitLink);
			this.Controls.Add(this.ManagerRadio);
			this.Controls.Add(this.CustomerRadio);
			this.Controls.Add(this.CredentialsLabel);
			this.Controls.Add(this.lblInfo);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DatamartAuthForm";
			this.ShowIcon = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Авторизация на витрине данных LORDATEC";
			this.Load += new System.EventHandler(this.DatamartAuthForm_Load);
			this.ButtonPanel.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
    }
}
