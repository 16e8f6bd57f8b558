/*
 * Hosts a ProgressForm inside an anchored panel, with autoscroll and a 500×192 minimum scroll
 * area, so larger content scrolls within the 600×420 control.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace App.Import2
{
	public class ScrollHostView : UserControl
	{
		public Panel ContentPanel;
		public global::App.CreditorDemands.ProgressForm ScrollView;
		private Container components;
		public bool AllowEditing = true;

		public ScrollHostView()
		{
			this.InitializeComponent();
		}

		protected override void Dispose(bool aa)
		{
			if (aa && this.components != null)
			{
				((IDisposable)this.components).Dispose();
			}
			base.Dispose(aa);
		}

		private void InitializeComponent()
		{
			this.ScrollView = new global::App.CreditorDemands.ProgressForm();
			this.ContentPanel = new System.Windows.Forms.Panel();
			this.ContentPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// _innerPanel
			// 
			this.ScrollView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ScrollView.AutoScroll = true;
			this.ScrollView.AutoScrollMinSize = new System.Drawing.Size(500, 192);
			this.ScrollView.Location = new System.Drawing.Point(0, 0);
			this.ScrollView.Name = "_innerPanel";
			this.ScrollView.Size = new System.Drawing.Size(600, 420);
			this.ScrollView.TabIndex = 0;
			// 
			// _panelMain
			// 
			this.ContentPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ContentPanel.Controls.Add(this.ScrollView);
			this.ContentPanel.Location = new System.Drawing.Point(0, 0);
			this.ContentPanel.Name = "_panelMain";
			this.ContentPanel.Size = new System.Drawing.Size(600, 420);
			this.ContentPanel.TabIndex = 0;
			// 
			// box_Box
			// 
			this.Controls.Add(this.ContentPanel);
			this.Name = "box_Box";
			this.Size = new System.Drawing.Size(600, 420);
			this.ContentPanel.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
