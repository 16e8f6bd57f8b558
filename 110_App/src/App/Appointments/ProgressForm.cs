/*
 * Shows a modal progress bar driven by the IEventSource events it subscribes to in its
 * constructor. Validated sets the maximum and rewinds the bar to zero, Changed raises the maximum,
 * Loaded advances one step, and Closed ends the dialog with OK. The Cancel button makes ShowDialog
 * return DialogResult.Cancel instead.
 */
namespace App.Appointments
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using App.Resources;

	public class ProgressForm:Form
	{
		private ProgressBar progressBar = null;
		private Button cancelButton = null;
		private System.ComponentModel.Container components = null;

		public ProgressForm(IEventSource source)
		{
			this.InitializeComponent();
			source.AddValidated(new ChangeHandler(this.ResetProgress));
			source.AddChanged(new ChangeHandler(this.ExtendProgress));
			source.AddLoaded(new System.EventHandler(this.StepProgress));
			source.AddClosed(new System.EventHandler(this.CloseOnFinish));
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();

			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			progressBar = new ProgressBar();
			cancelButton = new Button();
			this.SuspendLayout();
			progressBar.Location = new System.Drawing.Point(8, 8);
			progressBar.Name = StringTable.CachedString880();
			progressBar.Size = new System.Drawing.Size(392, 24);
			progressBar.TabIndex = 0;
			cancelButton.DialogResult = DialogResult.Cancel;
			cancelButton.FlatStyle = FlatStyle.System;
			cancelButton.Location = new System.Drawing.Point(320, 40);
			cancelButton.Name = StringTable.bV();
			cancelButton.Size = new System.Drawing.Size(80, 24);
			cancelButton.TabIndex = 1;
			cancelButton.Text = StringTable.CachedString792();
			AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			ClientSize = new System.Drawing.Size(408, 70);
			Controls.Add(this.cancelButton);
			Controls.Add(this.progressBar);
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			MinimizeBox = false;
			Name = StringTable.Bkz();
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = StringTable.BLA();
			this.ResumeLayout(false);
		}

		private void ResetProgress(object sender, ProgressEventArgs e)
		{
			progressBar.Maximum = e.Progress;
			progressBar.Step = 1;
			progressBar.Value = 0;
		}

		private void ExtendProgress(object sender, ProgressEventArgs e)
		{
			progressBar.Maximum += e.Progress;
		}

		private void StepProgress(object sender, EventArgs e)
		{
			// Loaded events past the maximum are ignored, since setting Value above Maximum would
			// throw.
			if (progressBar.Value < progressBar.Maximum)
				progressBar.Value += 1;
		}

		private void CloseOnFinish(object sender, EventArgs e)
		{
			DialogResult = DialogResult.OK;
			Close();
		}
	}
}
