/*
 * A 392 by 224 user control holding a single label, 152 by 24 with centered text and
 * AnchorStyles.None, whose name and text come from StringTable; besides building the label, it
 * only disposes its components container.
 */
namespace App.Access {
	using System.Drawing;
    using System.ComponentModel;
	using System.Windows.Forms;
	using App.Resources;

    public class PlaceholderPanel : UserControl {
        private System.Windows.Forms.Label infoLabel;

        private System.ComponentModel.Container components = null;

        public PlaceholderPanel() {
            this.InitializeComponent();
		}

        protected override void Dispose( bool disposing ) {
            if ( disposing && components != null )
                components.Dispose();
            base.Dispose( disposing );
        }


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
            infoLabel = new System.Windows.Forms.Label();
            SuspendLayout();
            infoLabel.Anchor = AnchorStyles.None;
            infoLabel.Location = new Point(120, 96);
            infoLabel.Name = StringTable.bT();
            infoLabel.Size = new Size(152, 24);
            infoLabel.TabIndex = 0;
            infoLabel.Text = StringTable.BVp();
            infoLabel.TextAlign = ContentAlignment.MiddleCenter;
            Controls.Add(infoLabel);
            Name = StringTable.BVQ();
            Size = new Size(392, 224);
            ResumeLayout(false);
		}
		#endregion
	}
}
