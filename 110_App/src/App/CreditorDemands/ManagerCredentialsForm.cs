/*
 * Dialog for editing one manager's stored login and encrypted password. On Load, OnFormLoad reads
 * the manager data set, splits the login into a mode choice and text through ApplyLogin, and
 * decrypts the password through ApplyPassword. OnOkClick reloads the data, prefixes the typed
 * login with the checked radio's Tag, encrypts the password and saves. OK stays enabled only while
 * both text boxes pass the required check, which runs again on every text change.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using log4net;
using AmaCore;
using Api;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace App.CreditorDemands
{
	public class ManagerCredentialsForm : Form
	{
		private readonly Guid managerId;

		private readonly ILog log = LogManager.GetLogger(typeof(ManagerCredentialsForm));

		private ManagerDataSet managerData = new ManagerDataSet();

		private IContainer components;

		private Label titleLabel;

		internal Label modeLabel;

		internal RadioButton primaryModeRadio;

		internal RadioButton secondaryModeRadio;

		internal LinkLabel primaryModeLink;

		internal LinkLabel secondaryModeLink;

		internal Label credentialsLabel;

		internal Label loginCaptionLabel;

		internal TextBox loginTextBox;

		internal Label passwordCaptionLabel;

		internal TextBox passwordTextBox;

		internal Label noteLabel;

		internal Panel buttonPanel;

		internal Button cancelButton;

		internal Button okButton;

		internal ToolTip toolTip;

		public ManagerCredentialsForm(Guid managerId)
		{
			this.managerId = managerId;
			InitializeComponent();
			// This runs after InitializeComponent, so 96 DPI scaling replaces the Font scaling
			// mode the designer code sets.
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			base.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			// This must follow InitializeComponent, because it uses the caption that method
			// assigns.
			ReportUploader.GetInstance().Reset(base.Text);
		}

		private void OnFormLoad(object sender, EventArgs e)
		{
			managerData = DebtorRepository2.LoadManagerData(managerId);
			// Only the first manager row is read. With no rows, the controls keep their designer
			// defaults.
			if (managerData.Managers.Count > 0)
			{
				ManagerDataSet.ManagerRow row = managerData.Managers[0];
				if (!row.IsColumn55Null())
				{
					ApplyLogin(row.Column55);
				}
				if (!row.IsColumn56Null())
				{
					ApplyPassword(row.Column56);
				}
			}
			// This is still needed when no row exists, because then no TextChanged fires to set
			// the OK state.
			okButton.Enabled = ValidateInputs();
		}

		/// <summary>
		/// The stored login keeps a prefix at indexes 0–3, skips the character at index 4 and takes
		/// the login from index 5. For example, a 9-character value yields a 4-character login. A
		/// null value, or one of 5 characters or fewer, leaves the text box untouched and selects
		/// primary mode.
		/// </summary>
		private void ApplyLogin(string value)
		{
			string prefix = StringTable.CachedString833();
			if (value != null && value.Length > 5)
			{
				prefix = value.Substring(0, 4);
				loginTextBox.Text = value.Substring(5);
			}
			if (prefix == StringTable.CachedString833())
			{
				primaryModeRadio.Checked = true;
				secondaryModeRadio.Checked = false;
			}
			else
			{
				primaryModeRadio.Checked = false;
				secondaryModeRadio.Checked = true;
			}
		}

		private void ApplyPassword(string value)
		{
			// A decryption failure is only logged. The box then stays empty, so validation keeps
			// OK disabled.
			if (value != null && value != "")
			{
				try
				{
					passwordTextBox.Text = CommonHelpers.DecryptText(value);
				}
				catch (Exception ex)
				{
					log.Error(StringTable.CachedString834(), ex);
				}
			}
		}

		private void OnOkClick(object sender, EventArgs e)
		{
			// This reloads the data instead of reusing managerData. If there is no row, nothing is
			// saved, but the dialog still closes with OK.
			ManagerDataSet data = DebtorRepository2.LoadManagerData(managerId);
			if (data.Managers.Count > 0)
			{
				// The checked radio's Tag goes directly in front of the typed login, with no
				// separator character.
				string login = (primaryModeRadio.Checked ? primaryModeRadio.Tag.ToString() : secondaryModeRadio.Tag.ToString()) + loginTextBox.Text;
				string password = CommonHelpers.EncryptText(passwordTextBox.Text);
				ManagerDataSet.ManagerRow row = data.Managers[0];
				row.Column55 = login;
				row.Column56 = password;
				DebtorRepository2.SaveManagerData(data);
			}
			base.DialogResult = System.Windows.Forms.DialogResult.OK;
		}

		private void OnCancelClick(object sender, EventArgs e)
		{
			base.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		}

		private bool ValidateInputs()
		{
			FormValidation.ControlValidator validator = new FormValidation.ControlValidator(toolTip);
			validator.ValidateRequired(loginTextBox, -1, false);
			validator.ValidateRequired(passwordTextBox, -1, false);
			return validator.IsEmpty();
		}

		private void OnPrimaryLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			string text = StringTable.CachedString835();
			try
			{
				ShellHelper.OpenWithShell(text);
			}
			catch (Exception ex)
			{
				// If the shell call throws, the failure is logged and the same text is passed as
				// an argument to a separately started process.
				log.Error(string.Format(StringTable.CachedString836(), text), ex);
				System.Diagnostics.Process.Start(StringTable.CachedString190(), text);
			}
		}

		private void OnSecondaryLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			string text = string.Format(StringTable.CachedString837(), AppConfig.Instance().SupportPhone);
			try
			{
				ShellHelper.OpenWithShell(text);
			}
			catch (Exception ex)
			{
				log.Error(string.Format(StringTable.CachedString836(), text), ex);
				System.Diagnostics.Process.Start(StringTable.CachedString190(), text);
			}
		}

		private void OnPrimaryModeChanged(object sender, EventArgs e)
		{
			UpdateLoginCaption();
		}

		private void OnSecondaryModeChanged(object sender, EventArgs e)
		{
			UpdateLoginCaption();
		}

		/// <summary>
		/// Both radios' CheckedChanged handlers call this, so the caption always follows the
		/// checked mode.
		/// </summary>
		private void UpdateLoginCaption()
		{
			if (primaryModeRadio.Checked)
			{
				loginCaptionLabel.Text = StringTable.CachedString838();
			}
			else
			{
				loginCaptionLabel.Text = StringTable.CachedString839();
			}
		}

		private void OnInputChanged(object sender, EventArgs e)
		{
			okButton.Enabled = ValidateInputs();
		}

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
			components = new System.ComponentModel.Container();
			titleLabel = new System.Windows.Forms.Label();
			modeLabel = new System.Windows.Forms.Label();
			primaryModeRadio = new System.Windows.Forms.RadioButton();
			secondaryModeRadio = new System.Windows.Forms.RadioButton();
			primaryModeLink = new System.Windows.Forms.LinkLabel();
			secondaryModeLink = new System.Windows.Forms.LinkLabel();
			credentialsLabel = new System.Windows.Forms.Label();
			loginCaptionLabel = new System.Windows.Forms.Label();
			loginTextBox = new System.Windows.Forms.TextBox();
			passwordCaptionLabel = new System.Windows.Forms.Label();
			passwordTextBox = new System.Windows.Forms.TextBox();
			noteLabel = new System.Windows.Forms.Label();
			buttonPanel = new System.Windows.Forms.Panel();
			cancelButton = new System.Windows.Forms.Button();
			okButton = new System.Windows.Forms.Button();
			toolTip = new System.Windows.Forms.ToolTip(components);
			buttonPanel.SuspendLayout();
			SuspendLayout();
			titleLabel.AutoSize = true;
			titleLabel.Location = new System.Drawing.Point(6, 7);
			titleLabel.Name = StringTable.CachedString840();
			titleLabel.Size = new System.Drawing.Size(341, 13);
			titleLabel.TabIndex = 0;
			titleLabel.Text = StringTable.CachedString841();
			modeLabel.AutoSize = true;
			modeLabel.Location = new System.Drawing.Point(6, 24);
			modeLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			modeLabel.Name = StringTable.CachedString842();
			modeLabel.Size = new System.Drawing.Size(84, 13);
			modeLabel.TabIndex = 21;
			modeLabel.Text = StringTable.CachedString843();
			primaryModeRadio.AutoSize = true;
			primaryModeRadio.Checked = true;
			primaryModeRadio.Location = new System.Drawing.Point(38, 48);
			primaryModeRadio.Margin = new System.Windows.Forms.Padding(2);
			primaryModeRadio.Name = StringTable.CachedString844();
			primaryModeRadio.Size = new System.Drawing.Size(234, 17);
			primaryModeRadio.TabIndex = 22;
			primaryModeRadio.TabStop = true;
			primaryModeRadio.Tag = StringTable.CachedString845();
			primaryModeRadio.Text = StringTable.CachedString846();
			primaryModeRadio.UseVisualStyleBackColor = true;
			primaryModeRadio.CheckedChanged += new System.EventHandler(OnPrimaryModeChanged);
			secondaryModeRadio.AutoSize = true;
			secondaryModeRadio.Location = new System.Drawing.Point(38, 68);
			secondaryModeRadio.Margin = new System.Windows.Forms.Padding(2);
			secondaryModeRadio.Name = StringTable.CachedString847();
			secondaryModeRadio.Size = new System.Drawing.Size(224, 17);
			secondaryModeRadio.TabIndex = 23;
			secondaryModeRadio.Tag = StringTable.CachedString848();
			secondaryModeRadio.Text = StringTable.CachedString849();
			secondaryModeRadio.UseVisualStyleBackColor = true;
			secondaryModeRadio.CheckedChanged += new System.EventHandler(OnSecondaryModeChanged);
			primaryModeLink.AutoSize = true;
			primaryModeLink.Location = new System.Drawing.Point(269, 50);
			primaryModeLink.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			primaryModeLink.Name = StringTable.CachedString850();
			primaryModeLink.Size = new System.Drawing.Size(102, 13);
			primaryModeLink.TabIndex = 24;
			primaryModeLink.TabStop = true;
			primaryModeLink.Text = StringTable.CachedString851();
			primaryModeLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(OnPrimaryLinkClicked);
			secondaryModeLink.AutoSize = true;
			secondaryModeLink.Location = new System.Drawing.Point(262, 70);
			secondaryModeLink.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			secondaryModeLink.Name = StringTable.CachedString852();
			secondaryModeLink.Size = new System.Drawing.Size(115, 13);
			secondaryModeLink.TabIndex = 25;
			secondaryModeLink.TabStop = true;
			secondaryModeLink.Text = StringTable.CachedString853();
			secondaryModeLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(OnSecondaryLinkClicked);
			credentialsLabel.AutoSize = true;
			credentialsLabel.Location = new System.Drawing.Point(36, 97);
			credentialsLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			credentialsLabel.Name = StringTable.CachedString854();
			credentialsLabel.Size = new System.Drawing.Size(229, 13);
			credentialsLabel.TabIndex = 26;
			credentialsLabel.Text = StringTable.CachedString855();
			loginCaptionLabel.AutoSize = true;
			loginCaptionLabel.Location = new System.Drawing.Point(48, 122);
			loginCaptionLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			loginCaptionLabel.Name = StringTable.CachedString856();
			loginCaptionLabel.Size = new System.Drawing.Size(41, 13);
			loginCaptionLabel.TabIndex = 27;
			loginCaptionLabel.Text = StringTable.CachedString838();
			loginTextBox.Location = new System.Drawing.Point(98, 120);
			loginTextBox.Margin = new System.Windows.Forms.Padding(2);
			loginTextBox.MaxLength = 45;
			loginTextBox.Name = StringTable.CachedString857();
			loginTextBox.Size = new System.Drawing.Size(215, 21);
			loginTextBox.TabIndex = 28;
			loginTextBox.TextChanged += new System.EventHandler(OnInputChanged);
			passwordCaptionLabel.AutoSize = true;
			passwordCaptionLabel.Location = new System.Drawing.Point(48, 148);
			passwordCaptionLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			passwordCaptionLabel.Name = StringTable.CachedString858();
			passwordCaptionLabel.Size = new System.Drawing.Size(48, 13);
			passwordCaptionLabel.TabIndex = 29;
			passwordCaptionLabel.Text = StringTable.CachedString859();
			passwordTextBox.Location = new System.Drawing.Point(98, 146);
			passwordTextBox.Margin = new System.Windows.Forms.Padding(2);
			passwordTextBox.MaxLength = 50;
			passwordTextBox.Name = StringTable.CachedString860();
			passwordTextBox.PasswordChar = '*';
			passwordTextBox.Size = new System.Drawing.Size(215, 21);
			passwordTextBox.TabIndex = 30;
			passwordTextBox.TextChanged += new System.EventHandler(OnInputChanged);
			noteLabel.AutoSize = true;
			noteLabel.Font = new System.Drawing.Font(StringTable.CachedString193(), 8.25f, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, 204);
			noteLabel.Location = new System.Drawing.Point(36, 178);
			noteLabel.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
			noteLabel.Name = StringTable.CachedString861();
			noteLabel.Size = new System.Drawing.Size(287, 13);
			noteLabel.TabIndex = 31;
			noteLabel.Text = StringTable.CachedString862();
			buttonPanel.Anchor = System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Bottom;
			buttonPanel.Controls.Add(cancelButton);
			buttonPanel.Controls.Add(okButton);
			buttonPanel.Location = new System.Drawing.Point(0, 209);
			buttonPanel.Margin = new System.Windows.Forms.Padding(2);
			buttonPanel.Name = StringTable.CachedString863();
			buttonPanel.Size = new System.Drawing.Size(401, 32);
			buttonPanel.TabIndex = 32;
			cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Top;
			cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			cancelButton.Location = new System.Drawing.Point(325, 6);
			cancelButton.Margin = new System.Windows.Forms.Padding(2);
			cancelButton.Name = StringTable.CachedString198();
			cancelButton.Size = new System.Drawing.Size(67, 22);
			cancelButton.TabIndex = 1;
			cancelButton.Text = StringTable.CachedString792();
			cancelButton.UseVisualStyleBackColor = true;
			cancelButton.Click += new System.EventHandler(OnCancelClick);
			okButton.Anchor = System.Windows.Forms.AnchorStyles.Right | System.Windows.Forms.AnchorStyles.Top;
			okButton.Location = new System.Drawing.Point(253, 6);
			okButton.Margin = new System.Windows.Forms.Padding(2);
			okButton.Name = StringTable.CachedString864();
			okButton.Size = new System.Drawing.Size(67, 22);
			okButton.TabIndex = 0;
			okButton.Text = StringTable.CachedString865();
			okButton.UseVisualStyleBackColor = true;
			okButton.Click += new System.EventHandler(OnOkClick);
			toolTip.AutoPopDelay = 5000;
			toolTip.InitialDelay = 500;
			toolTip.ReshowDelay = 500;
			base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			base.ClientSize = new System.Drawing.Size(401, 242);
			base.Controls.Add(buttonPanel);
			base.Controls.Add(noteLabel);
			base.Controls.Add(passwordTextBox);
			base.Controls.Add(passwordCaptionLabel);
			base.Controls.Add(loginTextBox);
			base.Controls.Add(loginCaptionLabel);
			base.Controls.Add(credentialsLabel);
			base.Controls.Add(secondaryModeLink);
			base.Controls.Add(primaryModeLink);
			base.Controls.Add(secondaryModeRadio);
			base.Controls.Add(primaryModeRadio);
			base.Controls.Add(modeLabel);
			base.Controls.Add(titleLabel);
			base.Font = new System.Drawing.Font(StringTable.CachedString193(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = StringTable.CachedString866();
			base.ShowIcon = false;
			base.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			base.Text = StringTable.CachedString867();
			base.Load += new System.EventHandler(OnFormLoad);
			buttonPanel.ResumeLayout(false);
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
