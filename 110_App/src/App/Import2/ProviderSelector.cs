/*
 * Provides a drop-down control for picking one entry from the list a RecentEntryLoader builds for
 * a StatusCode mode. SetModeAndSelect rebuilds the items for a mode and then selects the entry
 * whose Text matches. SelectedValue and SelectedName return the selected entry's Text and Key, or
 * an empty string when nothing is selected. IsValid accepts any non-empty string, and for an empty
 * one opens a source for the mode and calls Find with the selected key.
 */
#pragma warning disable 1018
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Contracts;

namespace App.Import2 {
[System.Runtime.InteropServices.ComVisible(true)]
public class ProviderSelector 
    : System.Windows.Forms.UserControl {
	private System.Windows.Forms.Label providerLabel;
	private System.Windows.Forms.ComboBox providerComboBox;
	/// <summary>
	/// Replaced on each FillItems call. SelectByText searches this loader's entries.
	/// </summary>
	private RecentEntryLoader loader;
	private System.ComponentModel.Container components = null;
	private StatusCode mode = StatusCode.Failure;

	public ProviderSelector()
	{
		InitializeComponent();
		SetMode(StatusCode.Failure);
	}

	public void SetMode(StatusCode aa) {
		SetModeAndSelect(aa, "");
	}

	public void SetModeAndSelect(StatusCode aa, String ab) {
		mode = aa;
		FillItems(aa);
		SelectByText(ab);
	}

	/// <summary>
	/// Every match reassigns the selection, so the last entry with equal Text wins. With no match
	/// nothing is selected, because FillItems has already cleared the selection.
	/// </summary>
	private void SelectByText(String aa) {
		foreach (ListEntry ac in loader.entries) {
			if (ac.Text == aa && providerComboBox.Items.Contains(ac)) {
				providerComboBox.SelectedItem = ac;
			}
		}
	}

	/// <summary>
	/// Clears the text, the selection and the items before refilling, so no entries from the
	/// previous mode remain.
	/// </summary>
	private void FillItems(StatusCode aa) {
		providerComboBox.Text = "";
		providerComboBox.SelectedItem = null;
		providerComboBox.Items.Clear();
		loader = new RecentEntryLoader(aa);
		foreach (ListEntry ac in loader.entries) {
			providerComboBox.Items.Add(ac);
		}
	}

	public String SelectedValue() {
		if (providerComboBox.SelectedItem != null) {
			return ((ListEntry) providerComboBox.SelectedItem).Text;
		}
		return String.Empty;
	}

	public String SelectedName() {
		if (providerComboBox.SelectedItem != null) {
			return ((ListEntry) providerComboBox.SelectedItem).Key;
		}
		return String.Empty;
	}

	public Boolean HasSelection() {
		return providerComboBox.SelectedItem != null;
	}

	/// <summary>
	/// For example, "x" returns true at once without touching any source, while "" goes to
	/// CheckSource.
	/// </summary>
	public Boolean IsValid(String aa) {
		Boolean ab = false;
		if (aa.Length != 0) {
			ab = true;
		} else {
			ab = CheckSource();
		}
		return ab;
	}

	/// <summary>
	/// The result is true only when the thrown exception's inner message starts with one of two
	/// StringTable strings. A normal return from Find leaves it false, and the source is disposed
	/// in every case.
	/// </summary>
	private Boolean CheckSource() {
		Boolean aa = false;
		IRangeSource ab = null;
		try {
			ab = CreateSource();
			ab.Find(SelectedName());
		} catch (Exception ac) {
			if (ac.InnerException != null) {
				if (ac.InnerException.Message.StartsWith(App.Resources.StringTable.BUv())
					|| ac.InnerException.Message.StartsWith(App.Resources.StringTable.BUW())) {
					aa = true;
				}
			}
		} finally {
			if (ab != null) {
				ab.Dispose();
				ab = null;
			}
		}
		return aa;
	}

	/// <summary>
	/// Unlike the dialog's version, this also maps Code6, to DefaultComConnection. Any other mode
	/// gives null.
	/// </summary>
	private IRangeSource CreateSource() {
		switch (mode) {
			case StatusCode.Code4:
				return new App.Commit.ComApplication();
			case StatusCode.Code5:
				return new App.Commit.ComConnection();
			case StatusCode.Code6:
				return new App.Items.DefaultComConnection();
			default:
				return null;
		}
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
        this.providerLabel = new System.Windows.Forms.Label();
        this.providerComboBox = new System.Windows.Forms.ComboBox();
        this.SuspendLayout();
        // 
        // providerLabel
        // 
        this.providerLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
        this.providerLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
        this.providerLabel.Location = new System.Drawing.Point(16, 4);
        this.providerLabel.Name = "labelLabelFileSystem";
        this.providerLabel.Size = new System.Drawing.Size(192, 23);
        this.providerLabel.TabIndex = 7;
        this.providerLabel.Text = App.Resources.StringTable.BUX();
        // 
        // providerComboBox
        // 
        this.providerComboBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
        this.providerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.providerComboBox.Location = new System.Drawing.Point(32, 24);
        this.providerComboBox.Name = App.Resources.StringTable.BUx();
        this.providerComboBox.Size = new System.Drawing.Size(466, 21);
        this.providerComboBox.TabIndex = 8;
        // 
        // ProviderSelector
        // 
        this.Controls.Add(this.providerComboBox);
        this.Controls.Add(this.providerLabel);
        this.Name = App.Resources.StringTable.BUY();
        this.Size = new System.Drawing.Size(600, 72);
        this.ResumeLayout(false);
	}
}
}
