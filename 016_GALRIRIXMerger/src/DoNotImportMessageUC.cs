using System.Windows.Forms;
using System.ComponentModel;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for NotImportMessageControl.
	/// </summary>
	public class DoNotImportMessageUC : UserControl
	{
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// Must not be changed
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Shows only a centred label. It holds no data and raises no events.
		/// </summary>
		public DoNotImportMessageUC()
		{
			InitializeComponent();
		}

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


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();

            // Setup Options

            this.label1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.label1.Location = new System.Drawing.Point(120, 96);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(152, 24);
            this.label1.TabIndex = 0;
            this.label1.Text = "Не Импортируется";
            this.label1.TextAlign = ((System.Drawing.ContentAlignment)((System.Drawing.ContentAlignment.MiddleCenter)));

            // Setup Children
            this.Controls.Add(this.label1);

            // Setup Us
            this.Name = "NotImportMessageControl";
            this.Size = new System.Drawing.Size(392, 224);
            this.ResumeLayout(false);


		}
		#endregion
	}
}
