/*
 * Edits three addresses of a subject (legal, real and postal), each on its own tab inside a
 * copy-enabled picker. Below the tabs, three AddressText rows sum them up. The constructor sets
 * the row captions and cross-links the copy sources. It also hands this_Changed to every picker,
 * so a change there rebuilds the summary through UpdateText. DataLoad and DataSave map postal to
 * Address, legal to LegalAddress and real to RealAddress of an IFullAddressed. AddressText()
 * switches to a compact layout with no copy links and no summary rows.
 */
namespace GALRIRIX.Economic.Subjects.UI
{
  using System;
  using System.Drawing;
  using System.ComponentModel;
  using System.Windows.Forms;
  using OBVEVO.Common.CS.USettings;
  using OBVEVO.Common.CS.Controls;
  using GARTARO.Common.CS;

  /// <summary>
  /// Summary description for AddressesPicker.
  /// </summary>
  public class AddressesPicker : System.Windows.Forms.UserControl
  {
    #region Controls
    /* Controls */
    private System.Windows.Forms.TabPage tabLegal;
    private System.Windows.Forms.TabPage tabReal;
    private System.Windows.Forms.TabPage tabPost;
    private System.Windows.Forms.TabControl tabAddresses;
    private AddressText addressTextLegal;
    private AddressText addressTextReal;
    private AddressText addressTextPost;
    private GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker addressLegal;
    private GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker addressReal;
    private GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker addressPost;
    #endregion
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    public AddressesPicker()
    {
      InitializeComponent();
      // The second argument is the word later rows use when they report matching this address.
      addressTextLegal.InitTitles("Юридический", "юридическим");
      addressTextReal.InitTitles("Фактический", "фактическим");
      addressTextPost.InitTitles("Почтовый", "почтовым");
      // Traced through InitThreeAddresses: addressReal links to addressPost and addressLegal,
      // addressPost links to addressReal and addressLegal, and addressLegal links to addressReal
      // and addressPost. Each link's caption is the text given next to its target picker.
      AddressWithCopyingPicker.InitThreeAddresses(
        "фактического", addressReal, "почтового", addressPost, "юридического", addressLegal);
      
      // The same handler goes to all three pickers' validation setup, so whenever any of them
      // raises it, UpdateText runs.
      InitializeValidation(new EventHandler(this_Changed));
    }

    private void InitLinkData(AddressPicker aPicker)
    {
      aPicker.Tag = aPicker.Parent.Text.Remove(aPicker.Parent.Text.Length - 1, 1).ToLower() + "м";
    }

    public void DataLoad(IFullAddressed addresses)
    {
      addressPost.Original.DataLoad(addresses.Address);
      addressLegal.Original.DataLoad(addresses.LegalAddress);
      addressReal.Original.DataLoad(addresses.RealAddress);
      // Refreshes the summary so it shows the loaded addresses and not the earlier ones.
      UpdateText();
    }
    public void DataSave(IFullAddressed addresses)
    {
      addressPost.Original.DataSave(addresses.Address);
      addressLegal.Original.DataSave(addresses.LegalAddress);
      addressReal.Original.DataSave(addresses.RealAddress);
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if(components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    private void InitializeComponent()
    {
      this.tabLegal = new System.Windows.Forms.TabPage();
      this.addressLegal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
      this.tabReal = new System.Windows.Forms.TabPage();
      this.addressReal = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
      this.tabPost = new System.Windows.Forms.TabPage();
      this.addressPost = new GALRIRIX.Economic.Subjects.UI.AddressWithCopyingPicker();
      this.tabAddresses = new System.Windows.Forms.TabControl();
      this.addressTextLegal = new GALRIRIX.Economic.Subjects.UI.AddressText();
      this.addressTextReal = new GALRIRIX.Economic.Subjects.UI.AddressText();
      this.addressTextPost = new GALRIRIX.Economic.Subjects.UI.AddressText();
      this.tabLegal.SuspendLayout();
      this.tabReal.SuspendLayout();
      this.tabPost.SuspendLayout();
      this.tabAddresses.SuspendLayout();
      this.SuspendLayout();
      // 
      // tabLegal
      // 
      this.tabLegal.Controls.Add(this.addressLegal);
      this.tabLegal.Location = new System.Drawing.Point(4, 25);
      this.tabLegal.Name = "tabLegal";
      this.tabLegal.Size = new System.Drawing.Size(320, 107);
      this.tabLegal.TabIndex = 0;
      this.tabLegal.Text = "Юридический";
      // 
      // addressLegal
      // 
      this.addressLegal.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressLegal.AutoScroll = true;
      this.addressLegal.AutoScrollMinSize = new System.Drawing.Size(311, 0);
      this.addressLegal.Location = new System.Drawing.Point(0, 0);
      this.addressLegal.Name = "addressLegal";
      this.addressLegal.Size = new System.Drawing.Size(320, 104);
      this.addressLegal.TabIndex = 0;
      // 
      // tabReal
      // 
      this.tabReal.Controls.Add(this.addressReal);
      this.tabReal.Location = new System.Drawing.Point(4, 25);
      this.tabReal.Name = "tabReal";
      this.tabReal.Size = new System.Drawing.Size(312, 107);
      this.tabReal.TabIndex = 1;
      this.tabReal.Text = "Фактический";
      this.tabReal.Visible = false;
      // 
      // addressReal
      // 
      this.addressReal.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressReal.AutoScroll = true;
      this.addressReal.AutoScrollMinSize = new System.Drawing.Size(311, 0);
      this.addressReal.Location = new System.Drawing.Point(0, 0);
      this.addressReal.Name = "addressReal";
      this.addressReal.Size = new System.Drawing.Size(312, 104);
      this.addressReal.TabIndex = 0;
      // 
      // tabPost
      // 
      this.tabPost.Controls.Add(this.addressPost);
      this.tabPost.Location = new System.Drawing.Point(4, 25);
      this.tabPost.Name = "tabPost";
      this.tabPost.Size = new System.Drawing.Size(312, 107);
      this.tabPost.TabIndex = 2;
      this.tabPost.Text = "Почтовый";
      this.tabPost.Visible = false;
      // 
      // addressPost
      // 
      this.addressPost.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressPost.AutoScroll = true;
      this.addressPost.AutoScrollMinSize = new System.Drawing.Size(311, 0);
      this.addressPost.Location = new System.Drawing.Point(0, 0);
      this.addressPost.Name = "addressPost";
      this.addressPost.Size = new System.Drawing.Size(312, 104);
      this.addressPost.TabIndex = 0;
      // 
      // tabAddresses
      // 
      this.tabAddresses.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.tabAddresses.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
      this.tabAddresses.Controls.Add(this.tabLegal);
      this.tabAddresses.Controls.Add(this.tabReal);
      this.tabAddresses.Controls.Add(this.tabPost);
      this.tabAddresses.ItemSize = new System.Drawing.Size(80, 21);
      this.tabAddresses.Location = new System.Drawing.Point(0, 0);
      this.tabAddresses.Multiline = true;
      this.tabAddresses.Name = "tabAddresses";
      this.tabAddresses.SelectedIndex = 0;
      this.tabAddresses.Size = new System.Drawing.Size(328, 136);
      this.tabAddresses.TabIndex = 5;
      // 
      // addressTextLegal
      // 
      this.addressTextLegal.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressTextLegal.Location = new System.Drawing.Point(40, 136);
      this.addressTextLegal.Name = "addressTextLegal";
      this.addressTextLegal.Size = new System.Drawing.Size(280, 21);
      this.addressTextLegal.TabIndex = 6;
      this.addressTextLegal.TextValue = "";
      this.addressTextLegal.Title = "";
      // 
      // addressTextReal
      // 
      this.addressTextReal.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressTextReal.Location = new System.Drawing.Point(40, 160);
      this.addressTextReal.Name = "addressTextReal";
      this.addressTextReal.Size = new System.Drawing.Size(280, 21);
      this.addressTextReal.TabIndex = 7;
      this.addressTextReal.TextValue = "";
      this.addressTextReal.Title = "";
      // 
      // addressTextPost
      // 
      this.addressTextPost.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressTextPost.Location = new System.Drawing.Point(40, 184);
      this.addressTextPost.Name = "addressTextPost";
      this.addressTextPost.Size = new System.Drawing.Size(280, 21);
      this.addressTextPost.TabIndex = 8;
      this.addressTextPost.TextValue = "";
      this.addressTextPost.Title = "";
      // 
      // AddressesPicker
      // 
      this.AutoScroll = true;
      this.AutoScrollMinSize = new System.Drawing.Size(328, 216);
      this.Controls.Add(this.addressTextPost);
      this.Controls.Add(this.addressTextReal);
      this.Controls.Add(this.addressTextLegal);
      this.Controls.Add(this.tabAddresses);
      this.Name = "AddressesPicker";
      this.Size = new System.Drawing.Size(328, 216);
      this.Enter += new System.EventHandler(this.AddressesPicker_Enter);
      this.tabLegal.ResumeLayout(false);
      this.tabReal.ResumeLayout(false);
      this.tabPost.ResumeLayout(false);
      this.tabAddresses.ResumeLayout(false);
      this.ResumeLayout(false);

    }
    #endregion

    private void AddressesPicker_Enter(object sender, System.EventArgs e)
    {
      // Entering the control puts focus on the postal picker, whichever tab is selected.
      this.addressPost.Original.Focus();
    }

    private void SetText(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
      Control lbl = (Control)sender;
      byte page = Convert.ToByte(lbl.Tag.ToString());
      System.Collections.ArrayList fa = ((AddressPicker)tabAddresses.TabPages[page].Tag).GetAddressFormatString();
      ((AddressPicker)lbl.Parent.Tag).SetAddressControlText(fa);
    }

    public void UpdateText()
    {
      // All three assignments come first because each one resets its row's match label. If a
      // comparison ran before a later assignment, that assignment would undo its result.
      addressTextLegal.TextValue = addressLegal.GetAddressString();
      addressTextReal.TextValue = addressReal.GetAddressString();
      addressTextPost.TextValue = addressPost.GetAddressString();
      // Legal is never collapsed, and real is compared only with legal. Postal is checked against
      // legal first, then real. For example, if all three are equal, both real and postal report
      // matching legal. If only real and postal are equal, postal reports matching real.
      addressTextReal.SafeFixUsingPreviousAddress(addressTextLegal);
      addressTextPost.SafeFixUsingPreviousAddress(addressTextLegal);
      addressTextPost.SafeFixUsingPreviousAddress(addressTextReal);
    }

    private void this_Changed(object sender, EventArgs e)
    {
      UpdateText();
    }

    /// <summary>
    /// Public so an owner can attach further handlers to all three pickers. Each call adds the
    /// handler to every picker again.
    /// </summary>
    public void InitializeValidation(EventHandler handler)
    {
      addressPost.InitializeValidation(handler);
      addressLegal.InitializeValidation(handler);      
      addressReal.InitializeValidation(handler);
    }

    public void ValidateControls(ValidationContext m_Validator)
    {
      addressPost.ValidateControls(m_Validator);
      addressLegal.ValidateControls(m_Validator);
      addressReal.ValidateControls(m_Validator);
    }

    /// <summary>
    /// Compact mode: with the designer height of 104 for addressLegal and extraSpace 4, the tab
    /// control becomes 108 high and the whole control 112.
    /// </summary>
    public void AddressText()
    {
      byte extraSpace = 4;
      addressLegal.InvisibleCopyAddress();
      addressPost.InvisibleCopyAddress();
      addressReal.InvisibleCopyAddress();
      addressTextLegal.Visible = false;
      addressTextReal.Visible = false;
      addressTextPost.Visible = false;
      tabAddresses.Size = new Size(tabAddresses.Size.Width, addressLegal.Size.Height + extraSpace);
      this.AutoScrollMinSize = new Size(287, tabAddresses.Size.Height);
      this.Size = new Size(294, tabAddresses.Size.Height + extraSpace);
    }
  }
}
