using System;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
  /// <summary>
  /// The blank's page size in millimetres (width and height), edited in place on the blank
  /// editor, beside BlankName and bound to the same view.
  /// </summary>
  public class PageSize : UserControl
  {
    private System.Windows.Forms.Label lblWidth;
    private System.Windows.Forms.Label lblHeight;
    private System.Windows.Forms.NumericUpDown numWidth;
    private System.Windows.Forms.NumericUpDown numHeight;

    private IView _Blank;
    /// <summary>Set while DataLoad fills the fields, so loading does not write back into the blank.</summary>
    private bool _StopEvent;

    public PageSize()
    {
      InitializeComponent();
    }

    private void InitializeComponent()
    {
      this.lblWidth = new System.Windows.Forms.Label();
      this.lblHeight = new System.Windows.Forms.Label();
      this.numWidth = new System.Windows.Forms.NumericUpDown();
      this.numHeight = new System.Windows.Forms.NumericUpDown();
      this.SuspendLayout();
      this.lblWidth.Location = new System.Drawing.Point(4, 6);
      this.lblWidth.Size = new System.Drawing.Size(70, 16);
      this.lblWidth.Text = "Ширина, мм:";
      this.lblHeight.Location = new System.Drawing.Point(4, 30);
      this.lblHeight.Size = new System.Drawing.Size(70, 16);
      this.lblHeight.Text = "Высота, мм:";
      this.numWidth.Location = new System.Drawing.Point(80, 2);
      this.numWidth.Size = new System.Drawing.Size(62, 20);
      this.numWidth.Maximum = 1000;
      this.numWidth.Minimum = 1;
      this.numWidth.ValueChanged += new System.EventHandler(this.numWidth_ValueChanged);
      this.numHeight.Location = new System.Drawing.Point(80, 26);
      this.numHeight.Size = new System.Drawing.Size(62, 20);
      this.numHeight.Maximum = 1000;
      this.numHeight.Minimum = 1;
      this.numHeight.ValueChanged += new System.EventHandler(this.numHeight_ValueChanged);
      this.Controls.Add(this.lblWidth);
      this.Controls.Add(this.numWidth);
      this.Controls.Add(this.lblHeight);
      this.Controls.Add(this.numHeight);
      this.Name = "PageSize";
      this.Size = new System.Drawing.Size(146, 50);
      this.Load += new System.EventHandler(this.PageSize_Load);
      this.ResumeLayout(false);
    }

    public void Attach(IView blank)
    {
      _Blank = blank;
      _Blank.CurrentBlank.OnChange += new EventHandler(CurrentBlank_OnChange);
      DataLoad();
      Enabled = true;
    }

    private void PageSize_Load(object sender, EventArgs e)
    {
      if (!DesignMode)
        Enabled = _Blank != null;
    }

    private void CurrentBlank_OnChange(object sender, EventArgs e)
    {
      DataLoad();
    }

    private void numWidth_ValueChanged(object sender, EventArgs e)
    {
      if (_StopEvent) return;
      _Blank.CurrentBlank.Width = (int)numWidth.Value;
    }

    private void numHeight_ValueChanged(object sender, EventArgs e)
    {
      if (_StopEvent) return;
      _Blank.CurrentBlank.Height = (int)numHeight.Value;
    }

    private void DataLoad()
    {
      _StopEvent = true;
      numWidth.Value = Math.Max(numWidth.Minimum, Math.Min(numWidth.Maximum, _Blank.CurrentBlank.Width));
      numHeight.Value = Math.Max(numHeight.Minimum, Math.Min(numHeight.Maximum, _Blank.CurrentBlank.Height));
      _StopEvent = false;
    }
  }
}
