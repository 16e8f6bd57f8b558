/*
 * Modal progress dialog for one generation run. It subscribes to the controller's four events in
 * its constructor: it sets the bar maximum from the initial step count, raises the maximum when
 * steps are added, advances by one per step, and closes with OK when generation finishes. Its
 * Cancel button closes the dialog with DialogResult.Cancel, which Generate treats as a request to
 * abort.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class GenerationView : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Button btnCancel;
		private System.ComponentModel.Container components;

		public GenerationView(IGenerationController controller)
		{
			InitializeComponent();
			
			// subscribe step event
			controller.GenerationInit   += new GenerationEventHandler(this.controller_GenerationInit);
			controller.GenerationUpdate += new GenerationEventHandler(this.controller_GenerationUpdate);
			controller.GenerationStep   += new System.EventHandler(this.controller_GenerationStep);
			controller.GenerationFinish += new System.EventHandler(this.controller_GenerationFinish);
		}

		/// Clean up any resources being used.
		protected override void Dispose(bool disposing)
		{
			if( disposing ) {if(components != null) {components.Dispose();}}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		///  the support for Designer -
		///  do not change the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// progressBar
			//
			this.progressBar.Name= "progressBar";
			this.progressBar.Location = new System.Drawing.Point(8, 8);
			this.progressBar.Size = new System.Drawing.Size(392, 24);
			this.progressBar.TabIndex = 0;
			// 
			// btnCancel
			// 
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(320, 40);
			this.btnCancel.Size = new System.Drawing.Size(80, 24);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отмена";
			this.btnCancel.DialogResult = DialogResult.Cancel;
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
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Генерация документа";

			this.ResumeLayout(false);
		}
		#endregion

		private void controller_GenerationInit(object sender, GenerationEventArgs e)
		{
			// The bar restarts from zero with the step total registered before the run.
			progressBar.Maximum = e.Count;
			progressBar.Step = 1;
			progressBar.Value = 0;
		}

		private void controller_GenerationUpdate(object sender, GenerationEventArgs e)
		{
			// Steps added mid-run raise the maximum, e.g. 17 plus 4 children gives 21.
			progressBar.Maximum += e.Count;
		}

		private void controller_GenerationStep(object sender, EventArgs e)
		{
			// The cap keeps Value within Maximum, since ProgressBar throws
			// ArgumentOutOfRangeException for a larger value.
			if (progressBar.Value < progressBar.Maximum)
				progressBar.Value += 1;
		}

		private void controller_GenerationFinish(object sender, EventArgs e)
		{
			// Setting DialogResult closes the modal dialog with OK, so Generate does not treat the
			// close as a cancel.
			this.DialogResult= DialogResult.OK;
			this.Close();
		}
	}
}
