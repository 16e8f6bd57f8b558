/*
 * Implements a modal settings form in which the user picks either a computer folder or a database
 * as the data location, edits the matching fields and can test the connection. LoadSettings copies
 * a ConnectionSettings object and a StatusCode mode into the controls, and SaveSettings or
 * CreateSettings copy the controls back out. The two radio buttons drive UpdatePanels, which
 * enables only the chosen panel's controls, while ApplyMode can lock the choice to the folder.
 * LastTestResult records the last test outcome and goes back to Untested when any of the five text
 * boxes changes.
 */
#pragma warning disable 1018
using System;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Contracts;

namespace App.Import2 {
[System.Runtime.InteropServices.ComVisible(true)]
public class ConnectionDialog 
    : System.Windows.Forms.Form {
	private System.Windows.Forms.Button okButton;
	private System.Windows.Forms.Button cancelButton;

	private System.Windows.Forms.Label connectionLabel;
	// Строка подключения к БД
	private System.Windows.Forms.Label dbConnectionLabel;
	// Имя пользователя БД
	private System.Windows.Forms.Label userNameLabel;

	private System.Windows.Forms.Panel buttonPanel;
	// Строка подключения к БД
	private System.Windows.Forms.TextBox connectionTextBox;
	private System.Windows.Forms.TextBox ftpNameTextBox;
	private System.Windows.Forms.TextBox ftpRootTextBox;
	private System.Windows.Forms.RadioButton folderRadioButton;
	private System.Windows.Forms.RadioButton databaseRadioButton;
	private System.Windows.Forms.Label folderLabel;
	private System.Windows.Forms.TextBox rootPathTextBox;
	private System.Windows.Forms.Button browseButton;
	// БД
	private System.Windows.Forms.Panel databasePanel;
	// Папка ПК
	private System.Windows.Forms.Panel folderPanel;
	// Пароль БД
	private System.Windows.Forms.Label passwordLabel;
	private System.Windows.Forms.TextBox passwordTextBox;
	private System.Windows.Forms.Button checkConnectionButton;
	private System.ComponentModel.Container components = null;

	/// <summary>
	/// Chooses both the source class that CreateSource builds and the format FormatFull uses.
	/// LoadSettings replaces this value.
	/// </summary>
	private StatusCode mode = StatusCode.Code5;

	/// <summary>
	/// Public so the caller can read the test outcome after the dialog closes.
	/// </summary>
	public TestStatus LastTestResult = TestStatus.Untested;

	public enum TestStatus
        : System.Int32 {
		Untested = -1, Passed = 0, Failed = 1
	}

	/// <summary>
	/// ApplyMode runs before the folder option is checked. That check fires OnFolderCheckedChanged,
	/// which enables the folder panel's controls.
	/// </summary>
	public ConnectionDialog() {
		InitializeComponent();
		ApplyMode(StatusCode.Code5);
		folderRadioButton.Checked = true;
	}

	protected override void Dispose(bool aa) {
		if (aa && this.components != null) {
			this.components.Dispose();
		}
		base.Dispose(aa);
	}

	private void  InitializeComponent()
	{
			this.okButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.connectionLabel = new System.Windows.Forms.Label();
			this.dbConnectionLabel = new System.Windows.Forms.Label();
			this.userNameLabel = new System.Windows.Forms.Label();
			this.buttonPanel = new System.Windows.Forms.Panel();
			this.checkConnectionButton = new System.Windows.Forms.Button();
			this.connectionTextBox = new System.Windows.Forms.TextBox();
			this.ftpNameTextBox = new System.Windows.Forms.TextBox();
			this.ftpRootTextBox = new System.Windows.Forms.TextBox();
			this.folderRadioButton = new System.Windows.Forms.RadioButton();
			this.databaseRadioButton = new System.Windows.Forms.RadioButton();
			this.folderLabel = new System.Windows.Forms.Label();
			this.rootPathTextBox = new System.Windows.Forms.TextBox();
			this.browseButton = new System.Windows.Forms.Button();
			this.databasePanel = new System.Windows.Forms.Panel();
			this.folderPanel = new System.Windows.Forms.Panel();
			this.passwordLabel = new System.Windows.Forms.Label();
			this.passwordTextBox = new System.Windows.Forms.TextBox();
			this.buttonPanel.SuspendLayout();
			this.databasePanel.SuspendLayout();
			this.folderPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// okButton
			// 
			this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(399, 3);
			this.okButton.Name = "btOK";
			this.okButton.TabIndex = 0;
			this.okButton.Text = "OK";
			this.okButton.Click += new System.EventHandler(this.OnOkClick);
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.Location = new System.Drawing.Point(489, 3);
			this.cancelButton.Name = "btCancel";
			this.cancelButton.TabIndex = 1;
			this.cancelButton.Text = "Отмена";
			// 
			// connectionLabel
			// 
			this.connectionLabel.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.connectionLabel.Location = new System.Drawing.Point(13, 15);
			this.connectionLabel.Name = "label1";
			this.connectionLabel.Size = new System.Drawing.Size(217, 17);
			this.connectionLabel.TabIndex = 5;
			this.connectionLabel.Text = "Строка подключения к БД";
			// 
			// dbConnectionLabel
			// 
			this.dbConnectionLabel.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.dbConnectionLabel.Location = new System.Drawing.Point(31, 6);
			this.dbConnectionLabel.Name = "label2";
			this.dbConnectionLabel.Size = new System.Drawing.Size(217, 17);
			this.dbConnectionLabel.TabIndex = 3;
			this.dbConnectionLabel.Text = "Строка подключения к БД";
			// 
			// userNameLabel
			// 
			this.userNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.userNameLabel.Location = new System.Drawing.Point(31, 32);
			this.userNameLabel.Name = "label3";
			this.userNameLabel.Size = new System.Drawing.Size(217, 17);
			this.userNameLabel.TabIndex = 4;
			this.userNameLabel.Text = "Имя пользователя";
			// 
			// buttonPanel
			// 
			this.buttonPanel.Controls.Add(this.checkConnectionButton);
			this.buttonPanel.Controls.Add(this.okButton);
			this.buttonPanel.Controls.Add(this.cancelButton);
			this.buttonPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.buttonPanel.ForeColor = System.Drawing.SystemColors.ControlText;
			this.buttonPanel.Location = new System.Drawing.Point(0, 194);
			this.buttonPanel.Name = "panel1";
			this.buttonPanel.Size = new System.Drawing.Size(572, 36);
			this.buttonPanel.TabIndex = 6;
			// 
			// btCheckConnection
			// 
			this.checkConnectionButton.Location = new System.Drawing.Point(16, 3);
			this.checkConnectionButton.Name = "btCheckConnection";
			this.checkConnectionButton.Size = new System.Drawing.Size(138, 23);
			this.checkConnectionButton.TabIndex = 2;
			this.checkConnectionButton.Text = "Проверить соединение";
			this.checkConnectionButton.Click += new System.EventHandler(this.OnCheckConnectionClick);
			// 
			// tbDbConnection
			// 
			this.connectionTextBox.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.connectionTextBox.Location = new System.Drawing.Point(254, 15);
			this.connectionTextBox.Name = "tbDbConnection";
			this.connectionTextBox.Size = new System.Drawing.Size(310, 20);
			this.connectionTextBox.TabIndex = 0;
			this.connectionTextBox.Text = "";
			this.connectionTextBox.TextChanged += new System.EventHandler(this.OnConnectionTextChanged);
			// 
			// tbFtpName
			// 
			this.ftpNameTextBox.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.ftpNameTextBox.Location = new System.Drawing.Point(254, 4);
			this.ftpNameTextBox.Name = "tbFtpName";
			this.ftpNameTextBox.Size = new System.Drawing.Size(310, 20);
			this.ftpNameTextBox.TabIndex = 0;
			this.ftpNameTextBox.Text = "";
			this.ftpNameTextBox.TextChanged += new System.EventHandler(this.OnFtpNameTextChanged);
			// 
			// tbFtpRoot
			// 
			this.ftpRootTextBox.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.ftpRootTextBox.Location = new System.Drawing.Point(254, 30);
			this.ftpRootTextBox.Name = "tbFtpRoot";
			this.ftpRootTextBox.Size = new System.Drawing.Size(310, 20);
			this.ftpRootTextBox.TabIndex = 1;
			this.ftpRootTextBox.Text = "";
			this.ftpRootTextBox.TextChanged += new System.EventHandler(this.OnFtpRootTextChanged);
			// 
			// rbFolder
			// 
			this.folderRadioButton.Location = new System.Drawing.Point(16, 64);
			this.folderRadioButton.Name = "rbFolder";
			this.folderRadioButton.Size = new System.Drawing.Size(298, 17);
			this.folderRadioButton.TabIndex = 2;
			this.folderRadioButton.Text = "Папка компьютера";
			this.folderRadioButton.CheckedChanged += new System.EventHandler(this.OnFolderCheckedChanged);
			// 
			// rbDb
			// 
			this.databaseRadioButton.Location = new System.Drawing.Point(16, 116);
			this.databaseRadioButton.Name = "rbDb";
			this.databaseRadioButton.Size = new System.Drawing.Size(298, 17);
			this.databaseRadioButton.TabIndex = 4;
			this.databaseRadioButton.Text = "БД";
			this.databaseRadioButton.CheckedChanged += new System.EventHandler(this.OnDatabaseCheckedChanged);
			// 
			// label4
			// 
			this.folderLabel.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.folderLabel.Location = new System.Drawing.Point(31, 11);
			this.folderLabel.Name = "label4";
			this.folderLabel.Size = new System.Drawing.Size(217, 17);
			this.folderLabel.TabIndex = 2;
			this.folderLabel.Text = "Полный путь к каталогу для хранения данных";
			// 
			// tbRootPath
			// 
			this.rootPathTextBox.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.rootPathTextBox.Location = new System.Drawing.Point(254, 9);
			this.rootPathTextBox.Name = "tbRootPath";
			this.rootPathTextBox.Size = new System.Drawing.Size(227, 20);
			this.rootPathTextBox.TabIndex = 0;
			this.rootPathTextBox.Text = "";
			this.rootPathTextBox.TextChanged += new System.EventHandler(this.OnRootPathTextChanged);
			// 
			// btBrowsePath
			// 
			this.browseButton.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
			this.browseButton.Location = new System.Drawing.Point(490, 8);
			this.browseButton.Name = "btBrowsePath";
			this.browseButton.TabIndex = 1;
			this.browseButton.Text = "...";
			this.browseButton.Click += new System.EventHandler(this.OnBrowseClick);
			// 
			// panel2
			// 
			this.databasePanel.Controls.Add(this.ftpNameTextBox);
			this.databasePanel.Controls.Add(this.ftpRootTextBox);
			this.databasePanel.Controls.Add(this.dbConnectionLabel);
			this.databasePanel.Controls.Add(this.userNameLabel);
			this.databasePanel.Location = new System.Drawing.Point(0, 138);
			this.databasePanel.Name = "panel2";
			this.databasePanel.Size = new System.Drawing.Size(570, 55);
			this.databasePanel.TabIndex = 5;
			// 
			// panel1
			// 
			this.folderPanel.Controls.Add(this.rootPathTextBox);
			this.folderPanel.Controls.Add(this.folderLabel);
			this.folderPanel.Controls.Add(this.browseButton);
			this.folderPanel.Location = new System.Drawing.Point(0, 81);
			this.folderPanel.Name = "panel1";
			this.folderPanel.Size = new System.Drawing.Size(571, 32);
			this.folderPanel.TabIndex = 3;
			// 
			// label5
			// 
			this.passwordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.passwordLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, (System.Drawing.FontStyle) (System.Drawing.FontStyle.Regular), System.Drawing.GraphicsUnit.Point, ((System.Byte) (204)));
			this.passwordLabel.Location = new System.Drawing.Point(15, 41);
			this.passwordLabel.Name = "label5";
			this.passwordLabel.Size = new System.Drawing.Size(217, 17);
			this.passwordLabel.TabIndex = 29;
			this.passwordLabel.Text = "Пароль";
			// 
			// tbPassword
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(254, 41);
			this.passwordTextBox.Name = "tbPassword";
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(310, 20);
			this.passwordTextBox.TabIndex = 1;
			this.passwordTextBox.Text = "";
			this.passwordTextBox.TextChanged += new System.EventHandler(this.OnPasswordTextChanged);
			// 
			// SettingsForm
			// 
			this.AcceptButton = this.okButton;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(572, 230);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.folderPanel);
			this.Controls.Add(this.databasePanel);
			this.Controls.Add(this.connectionTextBox);
			this.Controls.Add(this.buttonPanel);
			this.Controls.Add(this.databaseRadioButton);
			this.Controls.Add(this.folderRadioButton);
			this.Controls.Add(this.connectionLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SettingsForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Параметры";
			this.buttonPanel.ResumeLayout(false);
			this.databasePanel.ResumeLayout(false);
			this.folderPanel.ResumeLayout(false);
			this.ResumeLayout(false);

	}

	/// <summary>
	/// Both radio handlers call UpdatePanels. Checking one radio button unchecks the other in the
	/// same container, so a single click can run it twice.
	/// </summary>
	private void OnFolderCheckedChanged(object aa, EventArgs ab) {
		UpdatePanels();
	}

	/// <summary>
	/// The folder panel follows the negation of the database option. If neither radio button is
	/// checked, the folder controls stay enabled.
	/// </summary>
	private void UpdatePanels() {
		SetPanelEnabled(folderPanel, !this.databaseRadioButton.Checked);
		SetPanelEnabled(this.databasePanel, this.databaseRadioButton.Checked);
	}

	/// <summary>
	/// Sets Enabled on each direct child of the panel, not on the panel itself, so the panel's own
	/// Enabled flag set in ApplyMode is a separate switch.
	/// </summary>
	private void SetPanelEnabled(System.Windows.Forms.Panel aa, System.Boolean ab) {
		foreach (System.Object ac in aa.Controls) {
			((System.Windows.Forms.Control) ac).Enabled = ab;
		}
	}

	/// <summary>
	/// Code4 removes the database option and forces the folder choice. Every other code makes the
	/// database option available again.
	/// </summary>
	private void ApplyMode(StatusCode aa) {
		if (aa != StatusCode.Code4) {
			databaseRadioButton.Enabled = true;
			databasePanel.Enabled = true;
		} else {
			databaseRadioButton.Enabled = false;
			folderRadioButton.Checked = true;
			databasePanel.Enabled = false;
		}
		UpdatePanels();
	}

	private void OnDatabaseCheckedChanged(object aa, EventArgs ab) {
		UpdatePanels();
	}

	// Загружает параметры подключения к БД
	public void LoadSettings(ConnectionSettings aa, StatusCode ab) {
		mode = ab;
		databaseRadioButton.Checked = aa.IsExtended;
		folderRadioButton.Checked = !aa.IsExtended;
		connectionTextBox.Text = aa.serverName;
		passwordTextBox.Text = aa.password;
		ftpRootTextBox.Text = aa.databaseName;
		ftpNameTextBox.Text = aa.userName;
		rootPathTextBox.Text = aa.dataSource;
		ApplyMode(mode);
	}

	// Получает параметры подключения к БД
	public void SaveSettings(ConnectionSettings aa) {
		aa.IsExtended = databaseRadioButton.Checked;
		aa.serverName = connectionTextBox.Text;
		aa.password = passwordTextBox.Text;
		if (folderRadioButton.Checked) {
			aa.dataSource = rootPathTextBox.Text;
		} else {
			aa.databaseName = ftpRootTextBox.Text;
			aa.userName = ftpNameTextBox.Text;
		}
	}

	/// <summary>
	/// Starts from a new ConnectionSettings, so the fields that SaveSettings skips keep that
	/// class's defaults.
	/// </summary>
	public ConnectionSettings CreateSettings() {
		ConnectionSettings aa = new ConnectionSettings();
		SaveSettings(aa);
		return aa;
	}
	
	/// <summary>
	/// The path is copied only on OK. That copy fires OnRootPathTextChanged, which resets
	/// LastTestResult.
	/// </summary>
	private void OnBrowseClick(object aa, EventArgs ab) {
		using (FolderBrowserDialog ac = new FolderBrowserDialog()) {
			ac.Description = "Выберите каталог для хранения данных:";
			ac.ShowNewFolderButton = false;
			if (DialogHost.ShowCommonDialog(this, ac) == System.Windows.Forms.DialogResult.OK) {
				rootPathTextBox.Text = ac.SelectedPath;
			}
		}
	}

	/// <summary>
	/// aa returns the FormatFull text built from the current controls. The switch returns
	/// ComApplication for Code4, ComConnection for Code5, and null for any other mode.
	/// </summary>
	private IRangeSource CreateSource(ref string aa) {
		ConnectionSettings ab = this.CreateSettings();
		aa = ab.FormatFull(mode);
		switch (mode) {
			case StatusCode.Code4:
				return new App.Commit.ComApplication();
			case StatusCode.Code5:
				return new App.Commit.ComConnection();
			default:
				return null;
		}
	}

	/// <summary>
	/// A null source or a false result from Find gives Failed. On success the source is disposed
	/// and set to null at once, so the finally block does not dispose it again.
	/// </summary>
	private void TestConnection(){
		IRangeSource aa = null;
		try {
			string ab = string.Empty;
			aa = CreateSource(ref ab);
			if (aa == null || !aa.Find(ab)) {
				LastTestResult = TestStatus.Failed;
				System.Windows.Forms.MessageBox.Show(
					"Подключение к {0} не установлено.", 
					"Проверка параметров подключения", System.Windows.Forms.MessageBoxButtons.OK, 
					System.Windows.Forms.MessageBoxIcon.Hand);
			} else {
				aa.Dispose();
				aa = null;
				LastTestResult = TestStatus.Passed;
				System.Windows.Forms.MessageBox.Show("Подключение успешно установлено", 
					"Проверка параметров подключения", System.Windows.Forms.MessageBoxButtons.OK, 
					System.Windows.Forms.MessageBoxIcon.Asterisk);
			}
		} catch (System.Reflection.TargetInvocationException ac) {
			LastTestResult = TestStatus.Failed;
			if (ac.InnerException != null) {
				System.Windows.Forms.MessageBox.Show(string.Format(
					"Подключение не установлено.\nОшибка {0}", (object) ac.InnerException.Message), 
					"Проверка параметров подключения", System.Windows.Forms.MessageBoxButtons.OK, 
					System.Windows.Forms.MessageBoxIcon.Hand);
			} else {
				System.Windows.Forms.MessageBox.Show(
					"Подключение к {0} не установлено.", 
					"Проверка параметров подключения", System.Windows.Forms.MessageBoxButtons.OK, 
					System.Windows.Forms.MessageBoxIcon.Hand);
			}			
		} finally {
			if (aa != null) {
				aa.Dispose();
				aa = null;
			}
		}
	}
	
	/// <summary>
	/// The test runs only while the folder option is checked, and only when Directory.Exists
	/// confirms the typed path.
	/// </summary>
	private void OnCheckConnectionClick(object aa, System.EventArgs ab){
		if (folderRadioButton.Checked) {
			if (Directory.Exists(rootPathTextBox.Text)) {
				TestConnection();
			} else {
				System.Windows.Forms.MessageBox.Show(string.Format(
					"Каталог {0} недоступен.\nПроверка не выполнена.", (object) rootPathTextBox.Text), 
					"Проверка параметров подключения", System.Windows.Forms.MessageBoxButtons.OK, 
					System.Windows.Forms.MessageBoxIcon.Exclamation);
			}
		}
	}

	/// <summary>
	/// The dialog closes on OK because okButton.DialogResult is set, not because of this handler.
	/// </summary>
	private void OnOkClick(object aa, EventArgs ab) {
	}

	// tbRootPath.TextChanged
	private void OnRootPathTextChanged(object aa, EventArgs ab) {
		// Each of these text handlers marks a previous test result as stale once its field is
		// edited.
		LastTestResult = TestStatus.Untested;
	}

	// tbFtpName.TextChanged
	private void OnFtpNameTextChanged(object aa, EventArgs ab) {
		LastTestResult = TestStatus.Untested;
	}

	// tbFtpRoot.TextChanged
	private void OnFtpRootTextChanged(object aa, EventArgs ab) {
		LastTestResult = TestStatus.Untested;
	}

	// tbDbConnection.TextChanged
	private void OnConnectionTextChanged(object aa, EventArgs ab) {
		LastTestResult = TestStatus.Untested;
	}

	// tbPassword.TextChanged
	private void OnPasswordTextChanged(object aa, EventArgs ab) {
		LastTestResult = TestStatus.Untested;
	}
}
}
