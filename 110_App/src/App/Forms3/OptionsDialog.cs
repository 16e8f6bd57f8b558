/*
 * Modal options form that exposes six check boxes through IFlagSet: each getter reads a box's
 * Checked state and each setter writes it. The constructor runs InitializeComponent, which must
 * happen before any of these calls. Boxes 1 to 4 and a select-all link sit in a group box, while
 * boxes 5 and 6 sit on the form below it. The OK and Cancel buttons close the form with their
 * DialogResult values.
 */
using System;
using System.Windows.Forms;
using log4net;

using DB=GARTARO.DBHelpers.DB;
using GARTARO.DBHelpers;

using Core=GARTARO.FileStore.Forms.Interfaces;

namespace App.Forms3
{
	/// <summary>
	/// Форма специальных опций.
	/// </summary>
	public class OptionsDialog : System.Windows.Forms.Form, App.Access.IFlagSet
	{
		protected System.Windows.Forms.CheckBox Option6Box; 
		protected System.Windows.Forms.CheckBox Option5Box;	
		protected System.Windows.Forms.LinkLabel SelectAllLink;
		protected System.Windows.Forms.CheckBox Option4Box;	
		protected System.Windows.Forms.CheckBox Option3Box;		
		protected System.Windows.Forms.CheckBox Option2Box;		
		protected System.Windows.Forms.CheckBox Option1Box;
		protected System.Windows.Forms.Button OkButton;
		/// <summary>
		/// Hides Form.CancelButton; InitializeComponent assigns the form property through
		/// base.CancelButton.
		/// </summary>
		protected new System.Windows.Forms.Button CancelButton;
		protected System.Windows.Forms.GroupBox OptionsGroup;
		/// <summary>
		/// A GroupBox 4 pixels tall, placed across the form at y 200 as a separator above the
		/// buttons.
		/// </summary>
		GroupBox panel1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		protected System.ComponentModel.Container Components;

        /// <summary>
        /// The dialog keeps no copy of the options, so the boxes are their only store.
        /// </summary>
        public bool IsEnabled()
        {
            return this.Option1Box.Checked;
        }

        public void Option1(bool value)
        {
            this.Option1Box.Checked = value;
        }

        public bool Option2()
        {
            return this.Option2Box.Checked;
        }

        public void Option2(bool value)
        {
            this.Option2Box.Checked = value;
        }

        public bool Option3()
        {
            return this.Option3Box.Checked;
        }

        public void Option3(bool value)
        {
            this.Option3Box.Checked = value;
        }

        public bool Option4()
        {
            return this.Option4Box.Checked;
        }

        public void Option4(bool value)
        {
            this.Option4Box.Checked = value;
        }

        public bool IsVisible()
        {
            return this.Option5Box.Checked;
        }

        public void Option5(bool value)
        {
            this.Option5Box.Checked = value;
        }

        public bool Option6()
        {
            return this.Option6Box.Checked;
        }

        public void Option6(bool value)
        {
            this.Option6Box.Checked = value;
        }

		public OptionsDialog()
		{
			this.InitializeComponent();
		}
		/// <summary>
		/// The designer container is disposed only on an explicit Dispose, not from the finalizer,
		/// before base Form disposal runs.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (Components != null)
				{
					Components.Dispose();
				}			
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Only Option1Box starts checked; the other five keep the CheckBox default of unchecked.
		/// SuspendLayout and ResumeLayout(false) stop layout from running while the controls are
		/// set up and added.
		/// </summary>
		protected void InitializeComponent()
		{
			this.Option6Box = new System.Windows.Forms.CheckBox();
			this.Option5Box = new System.Windows.Forms.CheckBox();
			this.SelectAllLink = new System.Windows.Forms.LinkLabel();
			this.Option4Box = new System.Windows.Forms.CheckBox();
			this.Option3Box = new System.Windows.Forms.CheckBox();
			this.Option2Box = new System.Windows.Forms.CheckBox();
			this.Option1Box = new System.Windows.Forms.CheckBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.OptionsGroup = new System.Windows.Forms.GroupBox();
			panel1 = new System.Windows.Forms.GroupBox();
			this.OptionsGroup.SuspendLayout();
			this.SuspendLayout();

			this.Option6Box.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Option6Box.Location = new System.Drawing.Point(24, 176);
            this.Option6Box.Name = App.Resources.StringTable.Option6BoxName();
			this.Option6Box.Size = new System.Drawing.Size(272, 16);
			this.Option6Box.TabIndex = 52;
            this.Option6Box.Text = App.Resources.StringTable.Option6BoxText();

			this.Option5Box.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Option5Box.Location = new System.Drawing.Point(24, 152);
            this.Option5Box.Name = App.Resources.StringTable.Option5BoxName();
			this.Option5Box.Size = new System.Drawing.Size(272, 16);
			this.Option5Box.TabIndex = 51;
            this.Option5Box.Text = App.Resources.StringTable.Option5BoxText();

			this.SelectAllLink.AutoSize = true;
			this.SelectAllLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SelectAllLink.Location = new System.Drawing.Point(358, 112);
            this.SelectAllLink.Name = App.Resources.StringTable.SelectAllLinkName();
			this.SelectAllLink.Size = new System.Drawing.Size(74, 16);
			this.SelectAllLink.TabIndex = 46;
			this.SelectAllLink.TabStop = true;
            this.SelectAllLink.Text = App.Resources.StringTable.SelectAllLinkText();
			this.SelectAllLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.SelectAllLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnSelectAllClicked);

			this.Option4Box.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Option4Box.Location = new System.Drawing.Point(16, 96);
            this.Option4Box.Name = App.Resources.StringTable.Option4BoxName();
			this.Option4Box.Size = new System.Drawing.Size(416, 16);
			this.Option4Box.TabIndex = 42;
            this.Option4Box.Text = App.Resources.StringTable.Option4BoxText();

			this.Option3Box.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Option3Box.Location = new System.Drawing.Point(16, 72);
            this.Option3Box.Name = App.Resources.StringTable.Option3BoxName();
			this.Option3Box.Size = new System.Drawing.Size(416, 16);
			this.Option3Box.TabIndex = 43;
            this.Option3Box.Text = App.Resources.StringTable.Option3BoxText();

			this.Option2Box.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Option2Box.Location = new System.Drawing.Point(16, 48);
            this.Option2Box.Name = App.Resources.StringTable.Option2BoxName();
			this.Option2Box.Size = new System.Drawing.Size(416, 16);
			this.Option2Box.TabIndex = 44;
			this.Option2Box.Tag = App.Resources.StringTable.PlaceholderValue();
            this.Option2Box.Text = App.Resources.StringTable.Option2BoxText();

			this.Option1Box.Checked = true;
			this.Option1Box.CheckState = System.Windows.Forms.CheckState.Checked;
			this.Option1Box.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Option1Box.Font = new System.Drawing.Font(App.Resources.StringTable.DefaultFontName(), ((System.Single)(8.25F)));
            this.Option1Box.Location = new System.Drawing.Point(16, 24);
            this.Option1Box.Name = App.Resources.StringTable.Option1BoxName();
			this.Option1Box.Size = new System.Drawing.Size(416, 16);
			this.Option1Box.TabIndex = 45;
            this.Option1Box.Text = App.Resources.StringTable.Option1BoxText();

			this.OkButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.OkButton.Location = new System.Drawing.Point(264, 212);
            this.OkButton.Name = App.Resources.StringTable.CachedString864();
			this.OkButton.Size = new System.Drawing.Size(88, 24);
			this.OkButton.TabIndex = 53;
            this.OkButton.Text = App.Resources.StringTable.CachedString865();

			this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CancelButton.Location = new System.Drawing.Point(360, 212);
            this.CancelButton.Name = App.Resources.StringTable.CancelButtonName();
			this.CancelButton.Size = new System.Drawing.Size(88, 24);
			this.CancelButton.TabIndex = 54;
            this.CancelButton.Text = App.Resources.StringTable.CachedString792();

			this.OptionsGroup.Controls.Add(this.Option1Box);
			this.OptionsGroup.Controls.Add(this.Option2Box);
			this.OptionsGroup.Controls.Add(this.Option3Box);
			this.OptionsGroup.Controls.Add(this.Option4Box);
			this.OptionsGroup.Controls.Add(this.SelectAllLink);
			this.OptionsGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.OptionsGroup.Location = new System.Drawing.Point(8, 8);
            this.OptionsGroup.Name = App.Resources.StringTable.OptionsGroupName();
			this.OptionsGroup.Size = new System.Drawing.Size(440, 136);
			this.OptionsGroup.TabIndex = 55;
			this.OptionsGroup.TabStop = false;
            this.OptionsGroup.Text = App.Resources.StringTable.OptionsGroupText();

            // panel1
            this.panel1.Location = new System.Drawing.Point(0, 200);
            this.panel1.Name = App.Resources.StringTable.SeparatorName();
            this.panel1.Size = new System.Drawing.Size(480, 4);
            this.panel1.TabIndex = 56;
            this.panel1.TabStop = false;
            this.panel1.Text = App.Resources.StringTable.SeparatorName();

			this.AcceptButton = this.OkButton;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			base.CancelButton = this.CancelButton;
			this.ClientSize = new System.Drawing.Size(458, 244);
            // panel1
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.OptionsGroup);
			this.Controls.Add(this.CancelButton);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.Option6Box);
			this.Controls.Add(this.Option5Box);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
            this.Name = App.Resources.StringTable.OptionsDialogName();
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = App.Resources.StringTable.OptionsDialogTitle();

			this.OptionsGroup.ResumeLayout(false);
			this.ResumeLayout(false);
		}

        /// <summary>
        /// Checks only the four grouped boxes, so options 5 and 6 keep their state, and no box is
        /// ever unchecked here.
        /// </summary>
        protected void OnSelectAllClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.Option2Box.Checked = true;
            this.Option3Box.Checked = true;
            this.Option4Box.Checked = true;
            this.Option1Box.Checked = true;
        }
	}
}
