/*
 * Hosts a single UCProgress control inside a panel that fills the 600 by 420 step and stretches
 * with it; both are public fields so the code that owns this step can reach the progress display.
 */
#nullable disable
namespace GALRIRIX.Economic.Import
{
    using OBVEVO.Common.CS;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class Step_ImportProcess : UserControl
    {
        public Panel pnl;
        public UCProgress ucImportProcess;
        private Container components = null;
        public bool WasLoaded = true;

        public Step_ImportProcess() => this.InitializeComponent();

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ucImportProcess = new UCProgress();
            this.pnl = new Panel();
            this.pnl.SuspendLayout();
            this.SuspendLayout();
            this.ucImportProcess.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.ucImportProcess.AutoScroll = true;
            this.ucImportProcess.AutoScrollMinSize = new Size(500, 192);
            this.ucImportProcess.Location = new Point(0, 0);
            this.ucImportProcess.Name = "ucImportProcess";
            this.ucImportProcess.Size = new Size(600, 420);
            this.ucImportProcess.TabIndex = 0;
            this.pnl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.pnl.Controls.Add((Control) this.ucImportProcess);
            this.pnl.Location = new Point(0, 0);
            this.pnl.Name = "pnl";
            this.pnl.Size = new Size(600, 420);
            this.pnl.TabIndex = 0;
            this.Controls.Add((Control) this.pnl);
            this.Name = nameof (Step_ImportProcess);
            this.Size = new Size(600, 420);
            this.pnl.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
