using System.ComponentModel;
using System.Windows.Forms;
using OBVEVO.Common.CS;
using Xceed.Grid.Editors;
using Xceed.Grid;
using System.Drawing;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for Step_ImportProcess.
	/// </summary>
	public class Step_ImportProcess : System.Windows.Forms.UserControl 
	{
		/// <summary>
		/// Progress display shown while the import runs; public so the wizard host can drive it
		/// directly.
		/// </summary>
		public UCProgress ucImportProcess;
		public System.Windows.Forms.Panel pnl;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Starts true and nothing in this class changes it, so the host sees this step as loaded
		/// as soon as it is constructed.
		/// </summary>
		public bool WasLoaded = true;

		public Step_ImportProcess()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}		

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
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
			this.ucImportProcess = new OBVEVO.Common.CS.UCProgress();
			this.pnl = new System.Windows.Forms.Panel();
			this.pnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// ucImportProcess
			// 
			this.ucImportProcess.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.ucImportProcess.AutoScroll = true;
			this.ucImportProcess.AutoScrollMinSize = new System.Drawing.Size(500, 192);
			this.ucImportProcess.Location = new System.Drawing.Point(0, 0);
			this.ucImportProcess.Name = "ucImportProcess";
			this.ucImportProcess.Size = new System.Drawing.Size(600, 420);
			this.ucImportProcess.TabIndex = 0;
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.pnl.Controls.Add(this.ucImportProcess);
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(600, 420);
			this.pnl.TabIndex = 0;
			// 
			// Step_ImportProcess
			// 
			this.Controls.Add(this.pnl);
			this.Name = "Step_ImportProcess";
			this.Size = new System.Drawing.Size(600, 420);
			this.pnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
