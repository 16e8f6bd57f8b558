/*
 * Dialog where the user ticks any of eleven reason checkboxes, plus an "other" option that has a
 * multi-line free-text box. Every checkbox change reaches the base CheckGroupForm's
 * OnCheckChanged; the "other" box first switches the text box on or off. GetDialogName reads the
 * typed text back.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using App.Persistence;
using App.Resources;

namespace App.Dialogs2
{
	internal partial class ExtensionReasonForm : CheckGroupForm<ViewFlags>
	{
		private IContainer components;
		private SplitContainer splitContainer;
		private Button okButton;
		private Button cancelButton;
		private FlowLayoutPanel reasonsPanel;
		private Label titleLabel;
		private CheckBox reasonCheckBox1;
		private CheckBox reasonCheckBox2;
		private CheckBox reasonCheckBox3;
		private CheckBox reasonCheckBox4;
		private CheckBox reasonCheckBox5;
		private CheckBox reasonCheckBox6;
		private CheckBox reasonCheckBox7;
		private CheckBox reasonCheckBox8;
		private CheckBox reasonCheckBox9;
		private CheckBox reasonCheckBox10;
		private CheckBox reasonCheckBox11;
		private FlowLayoutPanel otherPanel;
		private CheckBox otherCheckBox;
		private PictureBox otherInfoPictureBox;
		private TextBox otherTextBox;
		private ToolTip toolTip;
		private Label separatorLabel;

		public override string GetDialogName()
		{
			// Returns the free text even when the other box is unchecked, because unchecking only
			// disables the text box and does not clear its Text.
			return this.otherTextBox.Text;
		}

		private void OnOtherCheckedChanged(object sender, EventArgs e)
		{
			// The text box starts disabled in InitializeComponent, so it is editable only while
			// the other box is ticked.
			this.otherTextBox.Enabled = this.otherCheckBox.Checked;
			this.OnCheckChanged(sender, e);
		}

		protected override void Dispose(bool disposing)
		{
			bool flag = disposing && this.components != null;
			if (flag)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			this.toolTip = new ToolTip(this.components);
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.splitContainer = new SplitContainer();
			this.reasonsPanel = new FlowLayoutPanel();
			this.titleLabel = new Label();
			this.reasonCheckBox1 = new CheckBox();
			this.reasonCheckBox2 = new CheckBox();
			this.reasonCheckBox3 = new CheckBox();
			this.reasonCheckBox4 = new CheckBox();
			this.reasonCheckBox5 = new CheckBox();
			this.reasonCheckBox6 = new CheckBox();
			this.reasonCheckBox7 = new CheckBox();
			this.reasonCheckBox8 = new CheckBox();
			this.reasonCheckBox9 = new CheckBox();
			this.reasonCheckBox10 = new CheckBox();
			this.reasonCheckBox11 = new CheckBox();
			this.otherPanel = new FlowLayoutPanel();
			this.otherCheckBox = new CheckBox();
			this.otherInfoPictureBox = new PictureBox();
			this.otherTextBox = new TextBox();
			this.separatorLabel = new Label();
			((ISupportInitialize)this.splitContainer).BeginInit();
			this.splitContainer.Panel1.SuspendLayout();
			this.splitContainer.Panel2.SuspendLayout();
			this.splitContainer.SuspendLayout();
			this.reasonsPanel.SuspendLayout();
			this.otherPanel.SuspendLayout();
			((ISupportInitialize)this.otherInfoPictureBox).BeginInit();
			base.SuspendLayout();
			this.toolTip.AutomaticDelay = 0;
			this.toolTip.AutoPopDelay = 32000;
			this.toolTip.InitialDelay = 0;
			this.toolTip.ReshowDelay = 0;
			this.okButton.DialogResult = DialogResult.OK;
			this.okButton.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.okButton.Location = new System.Drawing.Point(547, 10);
			this.okButton.Name = StringTable.CachedString864();
			this.okButton.Size = new System.Drawing.Size(75, 27);
			this.okButton.TabIndex = 3;
			this.okButton.Text = StringTable.CachedString865();
			this.okButton.UseVisualStyleBackColor = true;
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.cancelButton.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.cancelButton.Location = new System.Drawing.Point(628, 10);
			this.cancelButton.Name = StringTable.bV();
			this.cancelButton.Size = new System.Drawing.Size(75, 27);
			this.cancelButton.TabIndex = 2;
			this.cancelButton.Text = StringTable.CachedString792();
			this.cancelButton.UseVisualStyleBackColor = true;
			this.splitContainer.Dock = DockStyle.Fill;
			this.splitContainer.IsSplitterFixed = true;
			this.splitContainer.Location = new System.Drawing.Point(0, 0);
			this.splitContainer.Name = StringTable.CNQ();
			this.splitContainer.Orientation = Orientation.Horizontal;
			this.splitContainer.Panel1.Controls.Add(this.reasonsPanel);
			this.splitContainer.Panel2.Controls.Add(this.separatorLabel);
			this.splitContainer.Panel2.Controls.Add(this.okButton);
			this.splitContainer.Panel2.Controls.Add(this.cancelButton);
			this.splitContainer.Size = new System.Drawing.Size(737, 493);
			this.splitContainer.SplitterDistance = 442;
			this.splitContainer.TabIndex = 0;
			this.reasonsPanel.Controls.Add(this.titleLabel);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox1);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox2);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox3);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox4);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox5);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox6);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox7);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox8);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox9);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox10);
			this.reasonsPanel.Controls.Add(this.reasonCheckBox11);
			this.reasonsPanel.Controls.Add(this.otherPanel);
			this.reasonsPanel.Controls.Add(this.otherTextBox);
			this.reasonsPanel.Dock = DockStyle.Fill;
			this.reasonsPanel.FlowDirection = FlowDirection.TopDown;
			this.reasonsPanel.Location = new System.Drawing.Point(0, 0);
			this.reasonsPanel.Name = StringTable.CNq();
			this.reasonsPanel.Padding = new Padding(10, 15, 0, 0);
			this.reasonsPanel.Size = new System.Drawing.Size(737, 442);
			this.reasonsPanel.TabIndex = 0;
			this.titleLabel.AutoSize = true;
			this.titleLabel.Font = new System.Drawing.Font(StringTable.CmZ(), 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
			this.titleLabel.Location = new System.Drawing.Point(13, 15);
			this.titleLabel.Margin = new Padding(3, 0, 3, 3);
			this.titleLabel.Name = StringTable.bT();
			this.titleLabel.Size = new System.Drawing.Size(418, 18);
			this.titleLabel.TabIndex = 2;
			this.titleLabel.Text = StringTable.Cmz();
			this.reasonCheckBox1.AutoSize = true;
			this.reasonCheckBox1.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox1.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox1.Location = new System.Drawing.Point(35, 39);
			this.reasonCheckBox1.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox1.Name = StringTable.CNR();
			this.reasonCheckBox1.Size = new System.Drawing.Size(438, 20);
			this.reasonCheckBox1.TabIndex = 3;
			this.reasonCheckBox1.Text = StringTable.CNr();
			this.reasonCheckBox1.UseVisualStyleBackColor = true;
			this.reasonCheckBox1.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox2.AutoSize = true;
			this.reasonCheckBox2.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox2.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox2.Location = new System.Drawing.Point(35, 65);
			this.reasonCheckBox2.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox2.Name = StringTable.CNS();
			this.reasonCheckBox2.Size = new System.Drawing.Size(313, 20);
			this.reasonCheckBox2.TabIndex = 4;
			this.reasonCheckBox2.Text = StringTable.CNs();
			this.reasonCheckBox2.UseVisualStyleBackColor = true;
			this.reasonCheckBox2.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox3.AutoSize = true;
			this.reasonCheckBox3.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox3.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox3.Location = new System.Drawing.Point(35, 91);
			this.reasonCheckBox3.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox3.Name = StringTable.CNT();
			this.reasonCheckBox3.Size = new System.Drawing.Size(267, 20);
			this.reasonCheckBox3.TabIndex = 5;
			this.reasonCheckBox3.Text = StringTable.CNt();
			this.reasonCheckBox3.UseVisualStyleBackColor = true;
			this.reasonCheckBox3.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox4.AutoSize = true;
			this.reasonCheckBox4.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox4.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox4.Location = new System.Drawing.Point(35, 117);
			this.reasonCheckBox4.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox4.Name = StringTable.CNU();
			this.reasonCheckBox4.Size = new System.Drawing.Size(416, 20);
			this.reasonCheckBox4.TabIndex = 6;
			this.reasonCheckBox4.Text = StringTable.CNu();
			this.reasonCheckBox4.UseVisualStyleBackColor = true;
			this.reasonCheckBox4.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox5.AutoSize = true;
			this.reasonCheckBox5.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox5.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox5.Location = new System.Drawing.Point(35, 143);
			this.reasonCheckBox5.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox5.Name = StringTable.CNV();
			this.reasonCheckBox5.Size = new System.Drawing.Size(416, 20);
			this.reasonCheckBox5.TabIndex = 7;
			this.reasonCheckBox5.Text = StringTable.CNv();
			this.reasonCheckBox5.UseVisualStyleBackColor = true;
			this.reasonCheckBox5.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox6.AutoSize = true;
			this.reasonCheckBox6.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox6.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox6.Location = new System.Drawing.Point(35, 169);
			this.reasonCheckBox6.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox6.Name = StringTable.CNW();
			this.reasonCheckBox6.Size = new System.Drawing.Size(321, 20);
			this.reasonCheckBox6.TabIndex = 8;
			this.reasonCheckBox6.Text = StringTable.CNw();
			this.reasonCheckBox6.UseVisualStyleBackColor = true;
			this.reasonCheckBox6.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox7.AutoSize = true;
			this.reasonCheckBox7.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox7.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox7.Location = new System.Drawing.Point(35, 195);
			this.reasonCheckBox7.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox7.Name = StringTable.CNH();
			this.reasonCheckBox7.Size = new System.Drawing.Size(301, 20);
			this.reasonCheckBox7.TabIndex = 9;
			this.reasonCheckBox7.Text = StringTable.CNX();
			this.reasonCheckBox7.UseVisualStyleBackColor = true;
			this.reasonCheckBox7.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox8.AutoSize = true;
			this.reasonCheckBox8.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox8.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox8.Location = new System.Drawing.Point(35, 221);
			this.reasonCheckBox8.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox8.Name = StringTable.CNx();
			this.reasonCheckBox8.Size = new System.Drawing.Size(285, 20);
			this.reasonCheckBox8.TabIndex = 10;
			this.reasonCheckBox8.Text = StringTable.CNY();
			this.reasonCheckBox8.UseVisualStyleBackColor = true;
			this.reasonCheckBox8.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox9.AutoSize = true;
			this.reasonCheckBox9.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox9.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox9.Location = new System.Drawing.Point(35, 247);
			this.reasonCheckBox9.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox9.Name = StringTable.CNy();
			this.reasonCheckBox9.Size = new System.Drawing.Size(257, 20);
			this.reasonCheckBox9.TabIndex = 11;
			this.reasonCheckBox9.Text = StringTable.CNZ();
			this.reasonCheckBox9.UseVisualStyleBackColor = true;
			this.reasonCheckBox9.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox10.AutoSize = true;
			this.reasonCheckBox10.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox10.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox10.Location = new System.Drawing.Point(35, 273);
			this.reasonCheckBox10.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox10.Name = StringTable.CNJ();
			this.reasonCheckBox10.Size = new System.Drawing.Size(307, 20);
			this.reasonCheckBox10.TabIndex = 12;
			this.reasonCheckBox10.Text = StringTable.CNz();
			this.reasonCheckBox10.UseVisualStyleBackColor = true;
			this.reasonCheckBox10.CheckedChanged += this.OnCheckChanged;
			this.reasonCheckBox11.AutoSize = true;
			this.reasonCheckBox11.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.reasonCheckBox11.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.reasonCheckBox11.Location = new System.Drawing.Point(35, 299);
			this.reasonCheckBox11.Margin = new Padding(25, 3, 3, 3);
			this.reasonCheckBox11.Name = StringTable.CNK();
			this.reasonCheckBox11.Size = new System.Drawing.Size(601, 20);
			this.reasonCheckBox11.TabIndex = 13;
			this.reasonCheckBox11.Text = StringTable.CnA();
			this.reasonCheckBox11.UseVisualStyleBackColor = true;
			this.reasonCheckBox11.CheckedChanged += this.OnCheckChanged;
			this.otherPanel.Controls.Add(this.otherCheckBox);
			this.otherPanel.Controls.Add(this.otherInfoPictureBox);
			this.otherPanel.Dock = DockStyle.Fill;
			this.otherPanel.Location = new System.Drawing.Point(35, 325);
			this.otherPanel.Margin = new Padding(25, 3, 3, 3);
			this.otherPanel.Name = StringTable.CNL();
			this.otherPanel.Size = new System.Drawing.Size(668, 20);
			this.otherPanel.TabIndex = 19;
			this.otherCheckBox.AutoSize = true;
			this.otherCheckBox.Font = new System.Drawing.Font(StringTable.bs(), 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
			this.otherCheckBox.Location = new System.Drawing.Point(0, 0);
			this.otherCheckBox.Margin = new Padding(0);
			this.otherCheckBox.Name = StringTable.CNl();
			this.otherCheckBox.Size = new System.Drawing.Size(105, 20);
			this.otherCheckBox.TabIndex = 9;
			this.otherCheckBox.Text = StringTable.CNM();
			this.otherCheckBox.UseVisualStyleBackColor = true;
			this.otherCheckBox.CheckedChanged += this.OnOtherCheckedChanged;
			this.otherInfoPictureBox.Location = new System.Drawing.Point(105, 0);
			this.otherInfoPictureBox.Margin = new Padding(0);
			this.otherInfoPictureBox.Name = StringTable.CNm();
			this.otherInfoPictureBox.Size = new System.Drawing.Size(16, 16);
			this.otherInfoPictureBox.SizeMode = PictureBoxSizeMode.StretchImage;
			this.otherInfoPictureBox.TabIndex = 16;
			this.otherInfoPictureBox.TabStop = false;
			this.otherTextBox.AcceptsReturn = true;
			this.otherTextBox.Enabled = false;
			this.otherTextBox.Location = new System.Drawing.Point(50, 351);
			this.otherTextBox.Margin = new Padding(40, 3, 3, 3);
			this.otherTextBox.Multiline = true;
			this.otherTextBox.Name = StringTable.CNN();
			this.otherTextBox.ScrollBars = ScrollBars.Vertical;
			this.otherTextBox.Size = new System.Drawing.Size(653, 49);
			this.otherTextBox.TabIndex = 18;
			this.separatorLabel.BorderStyle = BorderStyle.Fixed3D;
			this.separatorLabel.Location = new System.Drawing.Point(1, 2);
			this.separatorLabel.Name = StringTable.CNn();
			this.separatorLabel.Size = new System.Drawing.Size(736, 2);
			this.separatorLabel.TabIndex = 4;
			base.AcceptButton = this.okButton;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.BackColor = System.Drawing.SystemColors.ButtonHighlight;
			base.CancelButton = this.cancelButton;
			base.ClientSize = new System.Drawing.Size(737, 493);
			base.Controls.Add(this.splitContainer);
			base.FormBorderStyle = FormBorderStyle.FixedDialog;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = StringTable.Cna();
			base.ShowInTaskbar = false;
			this.Text = StringTable.CNo();
			this.splitContainer.Panel1.ResumeLayout(false);
			this.splitContainer.Panel2.ResumeLayout(false);
			((ISupportInitialize)this.splitContainer).EndInit();
			this.splitContainer.ResumeLayout(false);
			this.reasonsPanel.ResumeLayout(false);
			this.reasonsPanel.PerformLayout();
			this.otherPanel.ResumeLayout(false);
			this.otherPanel.PerformLayout();
			((ISupportInitialize)this.otherInfoPictureBox).EndInit();
			base.ResumeLayout(false);
		}
	}
}
