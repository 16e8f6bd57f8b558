/*
 * Shows one address as a read-only single-line box with a caption to its left, or, when the
 * address matches one shown earlier, hides the box and shows a label naming that earlier address
 * instead. A caller first assigns TextValue, which resets the row to its plain state, and only
 * then calls SafeFixUsingPreviousAddress. An empty address hides the caption and the box, so such
 * a row is never marked as matching.
 */
namespace GALRIRIX.Economic.Subjects.UI
{
  using System.Drawing;
  using System.ComponentModel;
  using System.Windows.Forms;

  /// <summary>
  /// Summary description for AddressText.
  /// </summary>
  public class AddressText : System.Windows.Forms.UserControl
  {
    #region Controls
    /* Controls */
    private System.Windows.Forms.Label lTitle;
    private System.Windows.Forms.TextBox txtAddress;
    private System.Windows.Forms.Label lTheSameAs;
    #endregion

    private System.ComponentModel.Container components = null;
    private string mTitleValue = string.Empty;
    /// <summary>
    /// The word another AddressText puts after its match label text when it reports matching this
    /// one; it is read by the overload of SafeFixUsingPreviousAddress that takes an AddressText.
    /// </summary>
    public string TitleForTheSameAs = "предыдущим";

    public AddressText()
    {
      InitializeComponent();
    }

    public string Title
    {
      get
      {
        return mTitleValue;
      }
      set
      {
        mTitleValue = value;
        // The label gets a trailing colon ("Legal" shows as "Legal:"), but the getter returns the
        // value without it.
        lTitle.Text = value + ":";
      }
    }

    public void InitTitles(string t, string tForTheSameAs)
    {
      Title = t;
      TitleForTheSameAs = tForTheSameAs;
    }

    public string TextValue
    {
      get
      {
        return txtAddress.Text;
      }
      set
      {
        txtAddress.Text = value;
        // Empty text hides both caption and box, and SafeFixUsingPreviousAddress skips hidden
        // boxes.
        lTitle.Visible = txtAddress.Visible = !(value == string.Empty);
        // Clears any earlier match so each new value starts out shown in the box.
        lTheSameAs.Visible = false;
      }
    }

    public void SafeFixUsingPreviousAddress(string previous_address, string previous_name_text)
    {
      // Compares with exact string equality. The Visible test means a row that was already
      // collapsed by an earlier call keeps its first match.
      if (txtAddress.Visible && txtAddress.Text == previous_address)
      {
        txtAddress.Visible = false;
        lTheSameAs.Visible = true;
        lTheSameAs.Text = "совпадает с " + previous_name_text;
      }
    }

    public void SafeFixUsingPreviousAddress(AddressText previous)
    {
      // TextValue reads the box text even when that box is hidden, so a collapsed row can still be
      // matched against.
      SafeFixUsingPreviousAddress(previous.TextValue, previous.TitleForTheSameAs);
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

    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.lTitle = new System.Windows.Forms.Label();
      this.txtAddress = new System.Windows.Forms.TextBox();
      this.lTheSameAs = new System.Windows.Forms.Label();
      this.SuspendLayout();
      // 
      // lTitle
      // 
      this.lTitle.Location = new System.Drawing.Point(0, 0);
      this.lTitle.Name = "lTitle";
      this.lTitle.Size = new System.Drawing.Size(88, 20);
      this.lTitle.TabIndex = 0;
      this.lTitle.Text = "Юридический:";
      this.lTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // txtAddress
      // 
      this.txtAddress.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.txtAddress.Location = new System.Drawing.Point(80, 0);
      this.txtAddress.Name = "txtAddress";
      this.txtAddress.ReadOnly = true;
      this.txtAddress.Size = new System.Drawing.Size(72, 20);
      this.txtAddress.TabIndex = 1;
      this.txtAddress.Text = "";
      // 
      // lTheSameAs
      // 
      this.lTheSameAs.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
        | System.Windows.Forms.AnchorStyles.Right);
      this.lTheSameAs.Location = new System.Drawing.Point(80, 0);
      this.lTheSameAs.Name = "lTheSameAs";
      this.lTheSameAs.Size = new System.Drawing.Size(72, 20);
      this.lTheSameAs.TabIndex = 2;
      this.lTheSameAs.Text = "совпадает с";
      this.lTheSameAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // AddressText
      // 
      this.Controls.Add(this.lTheSameAs);
      this.Controls.Add(this.txtAddress);
      this.Controls.Add(this.lTitle);
      this.Name = "AddressText";
      this.Size = new System.Drawing.Size(153, 21);
      this.ResumeLayout(false);

    }
    #endregion
  }
}
