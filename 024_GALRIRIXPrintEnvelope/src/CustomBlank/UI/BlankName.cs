/*
 * Keeps the text box and the Name of the attached view's current blank in step, in both
 * directions. Attach must run first: it stores the view, subscribes to the blank's OnChange, loads
 * the name and enables the control. Until then, outside design mode, the Load handler leaves the
 * control disabled. Typing copies the text into the blank, and a change raised by the blank
 * reloads the box. ValidateControls requires a non-empty name and uses a caller-supplied check to
 * reject a name already in use.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Common.CS;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
  public class BlankName : UserControl
  {
    /// <summary>
    /// Receives the typed name. Returning true makes ValidateControls mark the text box with a
    /// duplicate-name error.
    /// </summary>
    public delegate bool NameAlreadyExists(string name);

    private System.Windows.Forms.TextBox txtNameBlank;
    private System.Windows.Forms.Label label1;
    private System.ComponentModel.Container components;

    private IView _Blank;
    /// <summary>
    /// True only while DataLoad fills the text box, so txtNameBlank_TextChanged does not write the
    /// loaded name back into the blank.
    /// </summary>
    private bool _StopEvent;

    public BlankName()
    {
      InitializeComponent();
    }

    #region Component Designer generated code

    /// <summary> 
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.label1 = new System.Windows.Forms.Label();
      this.txtNameBlank = new System.Windows.Forms.TextBox();
      this.SuspendLayout();
      // 
      // label1
      // 
      this.label1.AutoSize = true;
      this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
      this.label1.Location = new System.Drawing.Point(4, 4);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(59, 16);
      this.label1.TabIndex = 0;
      this.label1.Text = "Название:";
      // 
      // txtNameBlank
      // 
      this.txtNameBlank.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
      this.txtNameBlank.Location = new System.Drawing.Point(112, 2);
      this.txtNameBlank.Name = "txtNameBlank";
      this.txtNameBlank.Size = new System.Drawing.Size(132, 20);
      this.txtNameBlank.TabIndex = 0;
      this.txtNameBlank.Text = "";
      this.txtNameBlank.TextChanged += new System.EventHandler(this.txtNameBlank_TextChanged);
      // 
      // BlankName
      // 
      this.Controls.Add(this.txtNameBlank);
      this.Controls.Add(this.label1);
      this.Name = "BlankName";
      this.Size = new System.Drawing.Size(248, 24);
      this.Load += new System.EventHandler(this.BlankName_Load);
      this.ResumeLayout(false);
    }

    #endregion


    public void Attach(IView blank)
    {
      _Blank = blank;
      _Blank.CurrentBlank.OnChange += new EventHandler(CurrentBlank_OnChange);
      DataLoad();
      Enabled = true;
    }

    private void BlankName_Load(object sender, EventArgs e)
    {
      if (!DesignMode)
      {
        Enabled = _Blank != null;
      }
    }

    private void CurrentBlank_OnChange(object sender, EventArgs e)
    {
      DataLoad();
    }

    private void txtNameBlank_TextChanged(object sender, EventArgs e)
    {
      if (_StopEvent) return;

      _Blank.CurrentBlank.Name = txtNameBlank.Text;
    }

    private void DataLoad()
    {
      _StopEvent = true;

      txtNameBlank.Text = _Blank.CurrentBlank.Name;

      _StopEvent = false;
    }

    /// <summary>
    /// The handler is added after the designer's handler, so it runs after the typed text has
    /// reached the blank. It also runs while DataLoad fills the box.
    /// </summary>
    public void InitializeValidation(EventHandler handler)
    {
      txtNameBlank.TextChanged += handler;
    }

    public void ValidateControls(ValidationContext validator, NameAlreadyExists CheckIfNameAlreadyExists)
    {
      validator.ValidateRequired(txtNameBlank);

      if (CheckIfNameAlreadyExists(txtNameBlank.Text))
      {
        validator.MarkError(txtNameBlank, "Бланк с таким именем уже существует");
      }
    }
  }
}
