/*
 * Shows a fixed tool window holding one progress bar, placed on load relative to the main window
 * geometry kept in AppConfig. Callers construct it with a maximum, then each Advance moves the bar
 * by one.
 */
using App.Resources;

using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Reports {
	[ComVisible(true)]
	public class ProgressDialog : Form {
		private IContainer components;
		[AccessedThroughProperty("ProgressBar")]
		private ProgressBar _ProgressBar;
		public ProgressDialog() {
			this.Load += new EventHandler(this.ProgressDialog_Load);
			this.InitializeComponent();
		}
		protected override void Dispose(bool disposing) {
			if (disposing && this.components != null) {
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		public virtual ProgressBar ProgressBar {
			get {
				return this._ProgressBar;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set {
				this._ProgressBar = value;
			}
		}
		[DebuggerStepThrough]
		private void InitializeComponent() {
			ResourceManager resources;
			resources = new ResourceManager(typeof(ProgressDialog));
			this.ProgressBar = new ProgressBar();
			this.SuspendLayout();
			this.ProgressBar.Location = new Point(8, 8);
			this.ProgressBar.Name = StringTable.NS();
			this.ProgressBar.Size = new Size(328, 24);
			this.ProgressBar.TabIndex = 2;
			this.AutoScaleBaseSize = new Size(5, 14);
			this.BackColor = SystemColors.Control;
			this.ClientSize = new Size(346, 40);
			this.ControlBox = false;
			this.Controls.Add(this.ProgressBar);
			this.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
			this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
			this.Icon = (Icon)resources.GetObject(StringTable.Nz());
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = StringTable.bPN();
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = StringTable.bPn();
			this.ResumeLayout(false);
		}
		public ProgressDialog(int maximum) : this() {
			this.ProgressBar.Maximum = maximum;
			// Step is a twentieth of the maximum, rounded to even. 100 gives 5, 30 gives 2 and 10
			// gives 0. Advance ignores Step and adds one each time.
			this.ProgressBar.Step = checked((int)Math.Round((double)maximum / 20.0));
		}
		public void Advance() {
			// Stops at Maximum, so extra calls leave the bar full instead of raising the
			// out-of-range error that ProgressBar.Value would throw.
			if (this.ProgressBar.Value < this.ProgressBar.Maximum) {
				ProgressBar bar;
				bar = this.ProgressBar;
				bar.Value = checked(bar.Value + 1);
			}
		}
		private void ProgressDialog_Load(object sender, EventArgs e) {
			// Left is WindowLeft plus half the main width minus 175, or WindowLeft plus 50 when
			// that half is 175 or less. WindowLeft 100 and width 800 give 325.
			this.Left = global::AmaCore.AppConfig.k().WindowLeft;
			if (global::AmaCore.AppConfig.k().WindowWidth / 2.0 > 175.0) {
				this.Left = checked(this.Left + (int)Math.Round(global::AmaCore.AppConfig.k().WindowWidth / 2.0 - 175.0));
			} else {
				this.Left = checked(this.Left + 50);
			}
			this.Top = global::AmaCore.AppConfig.k().WindowTop;
			// Top follows the same rule with 25 as the threshold. Top 0 and height 600 give 275,
			// and height 40 gives 50.
			if (global::AmaCore.AppConfig.k().WindowHeight / 2.0 > 25.0) {
				this.Top = checked(this.Top + (int)Math.Round(global::AmaCore.AppConfig.k().WindowHeight / 2.0 - 25.0));
				return;
			}
			this.Top = checked(this.Top + 50);
		}
	}
}
