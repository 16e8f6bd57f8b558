/*
 * Provides a user control with a server-name box and a user-name box in a group box, plus OK and
 * Cancel buttons whose DialogResult values can close a hosting form. SetValues fills the two boxes
 * and GetValues reads them back through ref parameters, with no checking of their contents.
 */
#pragma warning disable 1018
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace App.Import2 {
[System.Runtime.InteropServices.ComVisible(true)]
public class CredentialsControl : System.Windows.Forms.UserControl {
	// BD - именование БД (адрес, имя)
	private System.Windows.Forms.TextBox serverNameTextBox;
	// пользователь
	private System.Windows.Forms.TextBox userTextBox;
	private System.Windows.Forms.Label serverNameLabel;
	private System.Windows.Forms.Label userLabel;
	private System.Windows.Forms.GroupBox connectionGroupBox;
	private System.Windows.Forms.Button okButton;
	private System.Windows.Forms.Button cancelButton;
	private System.ComponentModel.Container components = null;
	public System.String DefaultText = "localhost";

	public CredentialsControl()
	{
		InitializeComponent();
	}

	public void SetValues(System.String serverName, System.String userName) {
		serverNameTextBox.Text = serverName;
		userTextBox.Text = userName;
	}

	/// <summary>
	/// Overwrites both ref arguments with the current text, even when the boxes are empty.
	/// </summary>
	public void GetValues(ref System.String serverName, ref System.String userName) {
		serverName = serverNameTextBox.Text;
		userName = userTextBox.Text;
	}

	protected override void Dispose(System.Boolean disposing) {
		if (disposing && components != null) {
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	private void InitializeComponent() {
		this.serverNameTextBox = new System.Windows.Forms.TextBox();
		this.userTextBox = new System.Windows.Forms.TextBox();
		this.serverNameLabel = new System.Windows.Forms.Label();
		this.userLabel = new System.Windows.Forms.Label();
		this.connectionGroupBox = new System.Windows.Forms.GroupBox();
		this.okButton = new System.Windows.Forms.Button();
		this.cancelButton = new System.Windows.Forms.Button();
		this.connectionGroupBox.SuspendLayout();
		this.SuspendLayout();
		// 
		// textBoxBD_SeverName
		// 
		this.serverNameTextBox.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left 
                                                                | System.Windows.Forms.AnchorStyles.Right));
		this.serverNameTextBox.Location = new System.Drawing.Point(72, 24);
		this.serverNameTextBox.Name = "textBoxBD_SeverName";
		this.serverNameTextBox.Size = new System.Drawing.Size(184, 20);
		this.serverNameTextBox.TabIndex = 0;
		this.serverNameTextBox.Text = "";
		// 
		// textBoxUser
		// 
		this.userTextBox.Anchor = ((System.Windows.Forms.AnchorStyles) (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left 
                                                              | System.Windows.Forms.AnchorStyles.Right));
		this.userTextBox.Location = new System.Drawing.Point(72, 56);
		this.userTextBox.Name = "textBoxUser";
		this.userTextBox.Size = new System.Drawing.Size(184, 20);
		this.userTextBox.TabIndex = 1;
		this.userTextBox.Text = "";
		// 
		// labelBD_SeverName
		// 
		this.serverNameLabel.Location = new System.Drawing.Point(8, 24);
		this.serverNameLabel.Name = "labelBD_SeverName";
		this.serverNameLabel.Size = new System.Drawing.Size(48, 23);
		this.serverNameLabel.TabIndex = 2;
		this.serverNameLabel.Text = "БД";
		this.serverNameLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
		// 
		// labelUser
		// 
		this.userLabel.Location = new System.Drawing.Point(8, 56);
		this.userLabel.Name = "labelUser";
		this.userLabel.Size = new System.Drawing.Size(48, 23);
		this.userLabel.TabIndex = 3;
		this.userLabel.Text = "Пользователь";
		this.userLabel.TextAlign = System.Drawing.ContentAlignment.TopRight;
		// 
		// groupBoxConnection
		// 
		this.connectionGroupBox.Controls.Add(this.serverNameLabel);
		this.connectionGroupBox.Controls.Add(this.userLabel);
		this.connectionGroupBox.Controls.Add(this.serverNameTextBox);
		this.connectionGroupBox.Controls.Add(this.userTextBox);
		this.connectionGroupBox.Location = new System.Drawing.Point(8, 8);
		this.connectionGroupBox.Name = "groupBoxConnection";
		this.connectionGroupBox.Size = new System.Drawing.Size(272, 90);
		this.connectionGroupBox.TabIndex = 0;
		this.connectionGroupBox.TabStop = false;
		this.connectionGroupBox.Text = "Настройки подключения к базе данных";
		// 
		// btOk
		// 
		this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
		this.okButton.Location = new System.Drawing.Point(120, 104);
		this.okButton.Name = "btOk";
		this.okButton.TabIndex = 1;
		this.okButton.Text = "OK";
		// 
		// btCancel
		// 
		this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this.cancelButton.Location = new System.Drawing.Point(205, 104);
		this.cancelButton.Name = "btCancel";
		this.cancelButton.TabIndex = 2;
		this.cancelButton.Text = "Отмена";
		// 
		// BelmerixSettingsUserControl
		// 
		this.Controls.Add(this.cancelButton);
		this.Controls.Add(this.okButton);
		this.Controls.Add(this.connectionGroupBox);
		this.Name = "BelmerixSettingsUserControl";
		this.Size = new System.Drawing.Size(288, 136);
		this.connectionGroupBox.ResumeLayout(false);
		this.ResumeLayout(false);
	}
}
}
