/*
 * Shows a modal progress dialog for one generation run. The constructor subscribes to the
 * controller's events, which the controller posts through the synchronization context it captured
 * when it was created, not from the generating thread. Cancel returns DialogResult.Cancel, and the
 * caller turns that into an abort.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Progress dialog shown while a document is generated.
	/// </summary>
	public class GenerationView : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Button btnCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		public GenerationView(IGenerationController controller)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			controller.GenerationInit += new GenerationEventHandler(controller_GenerationInit);
			controller.GenerationUpdate += new GenerationEventHandler(controller_GenerationUpdate);
			controller.GenerationStep += new EventHandler(controller_GenerationStep);
			controller.GenerationFinish += new EventHandler(controller_GenerationFinish);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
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
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// progressBar
			// 
			this.progressBar.Location = new System.Drawing.Point(8, 8);
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(392, 24);
			this.progressBar.TabIndex = 0;
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(320, 40);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отмена";
			// 
			// GenerationView
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(408, 70);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.progressBar);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MinimizeBox = false;
			this.Name = "GenerationView";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Генерация документа";
			this.ResumeLayout(false);

		}
		#endregion

		private void controller_GenerationInit(object sender, GenerationEventArgs e)
		{
			// e.Count is the step total registered before generation started.
			progressBar.Maximum = e.Count;
			progressBar.Step = 1;
			progressBar.Value = 0;
		}

		private void controller_GenerationUpdate(object sender, GenerationEventArgs e)
		{
			// Steps added mid-run, such as child elements, only raise the maximum and leave the
			// current value as it is.
			progressBar.Maximum += e.Count;
		}
		private void controller_GenerationStep(object sender, EventArgs e)
		{
			// The guard keeps Value in range, since setting a Value above Maximum throws
			// ArgumentOutOfRangeException.
			if ( progressBar.Value < progressBar.Maximum ) progressBar.Value += 1;
		}

		private void controller_GenerationFinish(object sender, EventArgs e)
		{
			// Ending ShowDialog with OK keeps Generate from aborting after a normal finish.
			DialogResult = DialogResult.OK;
			Close();
		}
	}
}
