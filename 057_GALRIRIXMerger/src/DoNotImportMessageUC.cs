/*
 * A fixed user control with a single centred label that shows a not-imported message; it has no
 * logic beyond its designer layout.
 */
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger{
public class DoNotImportMessageUC : System.Windows.Forms.UserControl	{
		private System.Windows.Forms.Label label1;

		private System.ComponentModel.Container components = null;

	public DoNotImportMessageUC()
	{
		InitializeComponent();
	}

	/// <summary>
	/// Disposes the designer's component container when disposing is true.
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
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.label1.Location = new System.Drawing.Point(120, 96);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(152, 24);
			this.label1.TabIndex = 0;
			this.label1.Text = "Не Импортируется";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// DoNotImportMessageUC
			// 
			this.Controls.Add(this.label1);
			this.Name = "NotImportMessageControl";
			this.Size = new System.Drawing.Size(392, 224);
			this.ResumeLayout(false);

		}
		#endregion
}
}
