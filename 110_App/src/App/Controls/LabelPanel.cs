/*
 * Lays out three caption labels beside an embedded TextBoxPanel and forwards binding, reading and
 * read-only requests to it unchanged. The labels hold fixed short captions from StringTable, and
 * this class never updates them.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using App.Adapters2;
using App.Forms3;
using App.Lists;
using App.Resources;

namespace App.Controls
{
	/// <summary>
	/// Three captions beside a panel of three text boxes
	/// </summary>
	public class LabelPanel : System.Windows.Forms.UserControl, IUnitHandler
	{
        private System.Windows.Forms.Label bottomLabel;

		private System.Windows.Forms.Label topLabel;

		private System.Windows.Forms.Label middleLabel;
		/// <summary>
		/// Public so that ViewSwitcher.Init can attach this inner panel as the value handler of its
		/// Binder. Record data goes through it rather than through this control.
		/// </summary>
		public TextBoxPanel fieldPanel;
		private System.ComponentModel.Container components;

		public LabelPanel()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Forward request to <see cref="TextBoxPanel.Bind"></see> - write data to control
		/// </summary>
		/// <param name="param1">Record</param>
		public void Bind(DetailDescriptor param1)
		{
			fieldPanel.Bind(param1);
		}

		/// <summary>
		/// Forward request to <see cref="TextBoxPanel.Dispatch"></see> - write data to control
		/// </summary>
		/// <param name="param1">Record</param>
		public void Dispatch(IReportable2 param1)
		{
			fieldPanel.Dispatch(param1);
		}

		/// <summary>
		/// Forward request to <see cref="TextBoxPanel.Push"></see> - read data from control
		/// </summary>
		/// <param name="param1">Record</param>
		public void Push(DetailDescriptor param1)
		{
			fieldPanel.Push(param1);
		}

		/// <summary>
		/// Only the text boxes change; the labels keep their state.
		/// </summary>
		public void SetReadOnly(bool value)
		{
			fieldPanel.SetReadOnly(value);
		}

        /// <summary>
        /// InitializeComponent never assigns components, so the null check skips it and
        /// base.Dispose handles the rest.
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
            this.bottomLabel = new System.Windows.Forms.Label();
            this.topLabel = new System.Windows.Forms.Label();
            this.middleLabel = new System.Windows.Forms.Label();
            this.fieldPanel = new TextBoxPanel();
            this.SuspendLayout();
            // 
            // bottomLabel
            // 
            this.bottomLabel.AutoSize = true;
            this.bottomLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.bottomLabel.Location = new System.Drawing.Point(4, 52);
            this.bottomLabel.Name = StringTable.BottomLabelName();
            this.bottomLabel.Size = new System.Drawing.Size(57, 16);
            this.bottomLabel.TabIndex = 32;
            this.bottomLabel.Text = StringTable.ShortResult();
            this.bottomLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // topLabel
            // 
            this.topLabel.AutoSize = true;
            this.topLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.topLabel.Location = new System.Drawing.Point(4, 4);
            this.topLabel.Name = StringTable.TopLabelName();
            this.topLabel.Size = new System.Drawing.Size(57, 16);
            this.topLabel.TabIndex = 30;
            this.topLabel.Text = StringTable.ShortResearch();
            this.topLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // middleLabel
            // 
            this.middleLabel.AutoSize = true;
            this.middleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.middleLabel.Location = new System.Drawing.Point(4, 28);
            this.middleLabel.Name = StringTable.MiddleLabelName();
            this.middleLabel.Size = new System.Drawing.Size(30, 16);
            this.middleLabel.TabIndex = 31;
            this.middleLabel.Text = StringTable.ShortYear();
            this.middleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // fieldPanel
            // 
            this.fieldPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.fieldPanel.AutoScroll = true;
            this.fieldPanel.Location = new System.Drawing.Point(100, 0);
            this.fieldPanel.Name = StringTable.TextBoxPanelName();
            this.fieldPanel.Size = new System.Drawing.Size(36, 72);
            this.fieldPanel.TabIndex = 33;
            // 
            // LabelPanel
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.fieldPanel);
            this.Controls.Add(this.bottomLabel);
            this.Controls.Add(this.topLabel);
            this.Controls.Add(this.middleLabel);
            this.Name = StringTable.PanelName();
            this.Size = new System.Drawing.Size(136, 72);
            this.ResumeLayout(false);

		}
		#endregion
	}
}
