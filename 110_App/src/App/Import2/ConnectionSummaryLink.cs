/*
 * Provides a user control that shows a one-line description of the current connection settings as
 * a link and opens ConnectionDialog to edit them. It owns one ConnectionSettings object and a
 * StatusCode mode. ApplySettings loads the settings for a mode, and the format and check methods
 * all use that same mode. The link text is refreshed after every load and after every edit
 * accepted with OK.
 */
#pragma warning disable 1018
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace App.Import2 {
[System.Runtime.InteropServices.ComVisible(true)]
public class ConnectionSummaryLink 
    : System.Windows.Forms.UserControl {
	private System.Windows.Forms.LinkLabel connectionLink;
	// Данные:
	private System.Windows.Forms.Label captionLabel;

	private System.ComponentModel.Container components = null;

	private StatusCode mode = StatusCode.Failure;
	
	/// <summary>
	/// The same object is passed into the dialog and written back from it, so accepted edits change
	/// it in place.
	/// </summary>
	private ConnectionSettings settings = new ConnectionSettings();

	public ConnectionSummaryLink()
	{
		InitializeComponent();
		ApplySettings(StatusCode.Failure);
	}

	public void ApplySettings(StatusCode aa)	{
		ApplySettings(aa, string.Empty);
	}

	/// <summary>
	/// Stores the mode and refreshes the link whatever Load returns, then passes Load's result on
	/// to the caller.
	/// </summary>
	public Boolean ApplySettings(StatusCode aa, String ab)
	{
		mode = aa;
        var ac = settings.Load(aa, ab);
		UpdateLink();
		return ac;
	}

	/// <summary>
	/// aa is handed straight to FormatByKindWithFlag, which may set it.
	/// </summary>
	public String BuildConnectionString(ref Boolean aa) {
		return settings.FormatByKindWithFlag(mode, false, ref aa);
	}

	public String GetDisplayName() {
		return settings.FormatFull(mode);
	}

	public Boolean HasValidSettings() {
		return settings.IsSourceValid(mode);
	}

	private void UpdateLink() {
		connectionLink.Text = settings.BuildDescription();
	}

	protected override void Dispose(Boolean aa)
	{
		if (aa && components != null)
		{
			components.Dispose();
		}
		base.Dispose(aa);
	}

	private void InitializeComponent()
	{
        this.connectionLink = new System.Windows.Forms.LinkLabel();
        this.captionLabel = new System.Windows.Forms.Label();
        this.SuspendLayout();
        // 
        // linkLabelFileSystem
        // 
        this.connectionLink.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
        this.connectionLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.connectionLink.Location = new System.Drawing.Point(32, 22);
        this.connectionLink.Name = "linkLabelFileSystem";
        this.connectionLink.Size = new System.Drawing.Size(550, 27);
        this.connectionLink.TabIndex = 7;
        this.connectionLink.TabStop = true;
        this.connectionLink.Text = "[строка подключения не определена]";
        this.connectionLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnLinkClicked);
        // 
        // labelLabelFileSystem
        // 
        this.captionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.captionLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
        this.captionLabel.Location = new System.Drawing.Point(16, 4);
        this.captionLabel.Name = "labelLabelFileSystem";
        this.captionLabel.Size = new System.Drawing.Size(192, 23);
        this.captionLabel.TabIndex = 6;
        this.captionLabel.Text = "Данные:";
        // 
        // UserControlProfileNameList
        // 
        this.Controls.Add(this.connectionLink);
        this.Controls.Add(this.captionLabel);
        this.Name = "UserControlProfileNameList";
        this.Size = new System.Drawing.Size(600, 77);
        this.ResumeLayout(false);

	}

	// Отображает диалог задания параметров подключения к БД
	private void OnLinkClicked(object aa, LinkLabelLinkClickedEventArgs ab) {
		EditSettings();
	}

	// Отображает диалог задания параметров подключения к БД
	public void EditSettings() {
		ConnectionDialog targetForm = new ConnectionDialog();
		    targetForm.LoadSettings(settings, mode);
		if (DialogHost.ShowFormDialog(ParentForm, targetForm) == System.Windows.Forms.DialogResult.OK) {
			targetForm.SaveSettings(settings);
			UpdateLink();
		}
	}
}
}
