/*
 * Wraps an address picker with a row of two link labels that copy the address of another instance
 * into this one. Each instance keeps two source references, set by SetCopySource1 and
 * SetCopySource2. Clicking a link reads that source's address list and writes it into this picker.
 * InitThreeAddresses links three instances so each can copy from the other two. Loading,
 * validation and the address string all go to the inner picker. InvisibleCopyAddress hides the
 * link row for a compact layout.
 */
namespace GALRIRIX.Economic.Subjects.UI
{
  using System;
  using System.Collections;
  using System.Drawing;
  using System.ComponentModel;
  using System.Windows.Forms;
  using OBVEVO.Common.CS.USettings;
  using OBVEVO.Common.CS.Controls;
  using GARTARO.Common.CS;

  /// <summary>
  /// Summary description for AddressWithCopyingPicker.
  /// </summary>
  public class AddressWithCopyingPicker : System.Windows.Forms.UserControl
  {
    #region controls
    /* Controls */
    private OBVEVO.Common.CS.Controls.AddressPicker addressPicker;
    private System.Windows.Forms.LinkLabel linklblCopyFrom2;
    private System.Windows.Forms.Label lOr;
    private System.Windows.Forms.LinkLabel linklblCopyFrom1;
    private System.Windows.Forms.Label lCopyFrom;
    #endregion

    private System.ComponentModel.Container components = null;
    /// <summary>
    /// Set by SetCopySource2. The click handler reads it without a null check, so it must be set
    /// before linklblCopyFrom2 is clicked.
    /// </summary>
    private AddressWithCopyingPicker linklblCopyFrom2_Source;
    /// <summary>
    /// Set by SetCopySource1. The same rule holds for linklblCopyFrom1.
    /// </summary>
    private AddressWithCopyingPicker linklblCopyFrom1_Source;

    public AddressWithCopyingPicker()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Exposes the inner picker so owners can call DataLoad and DataSave on it, and so the copy
    /// handlers can read a source's address.
    /// </summary>
    public AddressPicker Original
    {
      get
      {
        return this.addressPicker;
      }
    }

    public string GetAddressString()
    {
      return this.Original.GetAddressString();
    }

    public void InitializeValidation(EventHandler handler)
    {
      Original.InitializeValidation(handler);
    }

    public void ValidateControls(ValidationContext validator)
    {
      Original.ValidateControls(validator);
    }

    /// <summary>
    /// Sets the link caption and its target together. Calling it again points the link at a new
    /// source.
    /// </summary>
    public void SetCopySource1(string txt, AddressWithCopyingPicker source)
    {
      this.linklblCopyFrom1.Text = txt;
      this.linklblCopyFrom1_Source = source;
    }

    public void SetCopySource2(string txt, AddressWithCopyingPicker source)
    {
      this.linklblCopyFrom2.Text = txt;
      this.linklblCopyFrom2_Source = source;
    }

    /// <summary>
    /// Each caption ti is the text that names ai on the other two controls' links. For example, a2
    /// gets link 1 = t1 → a1 and link 2 = t3 → a3, and no control ever links to itself.
    /// </summary>
    public static void InitThreeAddresses(
      string t1, AddressWithCopyingPicker a1, 
      string t2, AddressWithCopyingPicker a2, 
      string t3, AddressWithCopyingPicker a3)
    {
      a1.SetCopySource1(t2, a2);
      a1.SetCopySource2(t3, a3);
      a2.SetCopySource1(t1, a1);
      a2.SetCopySource2(t3, a3);
      a3.SetCopySource1(t1, a1);
      a3.SetCopySource2(t2, a2);
    }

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

    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.linklblCopyFrom2 = new System.Windows.Forms.LinkLabel();
      this.lOr = new System.Windows.Forms.Label();
      this.linklblCopyFrom1 = new System.Windows.Forms.LinkLabel();
      this.lCopyFrom = new System.Windows.Forms.Label();
      this.addressPicker = new OBVEVO.Common.CS.Controls.AddressPicker();
      this.SuspendLayout();
      // 
      // linklblCopyFrom2
      // 
      this.linklblCopyFrom2.Location = new System.Drawing.Point(232, 0);
      this.linklblCopyFrom2.Name = "linklblCopyFrom2";
      this.linklblCopyFrom2.Size = new System.Drawing.Size(80, 24);
      this.linklblCopyFrom2.TabIndex = 12;
      this.linklblCopyFrom2.TabStop = true;
      this.linklblCopyFrom2.Tag = "2";
      this.linklblCopyFrom2.Text = "почтового";
      this.linklblCopyFrom2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.linklblCopyFrom2.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklblCopyFrom2_LinkClicked);
      // 
      // lOr
      // 
      this.lOr.Location = new System.Drawing.Point(208, 0);
      this.lOr.Name = "lOr";
      this.lOr.Size = new System.Drawing.Size(24, 24);
      this.lOr.TabIndex = 11;
      this.lOr.Text = "или";
      this.lOr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // linklblCopyFrom1
      // 
      this.linklblCopyFrom1.Location = new System.Drawing.Point(128, 0);
      this.linklblCopyFrom1.Name = "linklblCopyFrom1";
      this.linklblCopyFrom1.Size = new System.Drawing.Size(80, 24);
      this.linklblCopyFrom1.TabIndex = 10;
      this.linklblCopyFrom1.TabStop = true;
      this.linklblCopyFrom1.Tag = "1";
      this.linklblCopyFrom1.Text = "фактического";
      this.linklblCopyFrom1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.linklblCopyFrom1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linklblCopyFrom1_LinkClicked);
      // 
      // lCopyFrom
      // 
      this.lCopyFrom.Location = new System.Drawing.Point(0, 0);
      this.lCopyFrom.Name = "lCopyFrom";
      this.lCopyFrom.Size = new System.Drawing.Size(128, 24);
      this.lCopyFrom.TabIndex = 9;
      this.lCopyFrom.Text = "Скопировать адрес из";
      this.lCopyFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // addressPicker
      // 
      this.addressPicker.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.addressPicker.AutoScroll = true;
      this.addressPicker.AutoScrollMinSize = new System.Drawing.Size(212, 80);
      this.addressPicker.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
      this.addressPicker.IsRequired = false;
      this.addressPicker.Location = new System.Drawing.Point(0, 24);
      this.addressPicker.Name = "addressPicker";
      this.addressPicker.Size = new System.Drawing.Size(314, 80);
      this.addressPicker.TabIndex = 8;
      // 
      // AddressWithCopyingPicker
      // 
      this.AutoScroll = true;
      this.AutoScrollMinSize = new System.Drawing.Size(320, 112);
      this.Controls.Add(this.linklblCopyFrom2);
      this.Controls.Add(this.lOr);
      this.Controls.Add(this.linklblCopyFrom1);
      this.Controls.Add(this.lCopyFrom);
      this.Controls.Add(this.addressPicker);
      this.Name = "AddressWithCopyingPicker";
      this.Size = new System.Drawing.Size(320, 112);
      this.ResumeLayout(false);
    }
    #endregion

    private void linklblCopyFrom1_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
      // Passes the list from the source's GetAddressFormatString unchanged to this picker's
      // SetAddressControlText. Nothing is converted along the way.
      ArrayList fa = this.linklblCopyFrom1_Source.Original.GetAddressFormatString();
      Original.SetAddressControlText(fa);
    }

    private void linklblCopyFrom2_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
      ArrayList fa = this.linklblCopyFrom2_Source.Original.GetAddressFormatString();
      Original.SetAddressControlText(fa);
    }

    public void InvisibleCopyAddress()
    {
      // The link row is 24 pixels tall, so with it hidden the picker moves from y = 24 to y = 0
      // and the minimum scroll area shrinks to 274×80.
      this.AutoScrollMinSize = new Size(274, 80);
      this.lCopyFrom.Visible = false;
      this.lOr.Visible = false;
      this.linklblCopyFrom1.Visible = false;
      this.linklblCopyFrom2.Visible = false;
      this.addressPicker.Location = new Point(0,0);
    }
  }
}
