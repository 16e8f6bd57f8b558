/*
 * Lays out an editor panel for DebitEntry items and hands its boxes to the inherited ItemEditor
 * through an EditorControls record, which the base then works with. Several boxes fill slots under
 * other names, for example CodeBox goes in as NameBox and NameBox goes in as AmountBox. Each link
 * label fills its neighbouring box with a default taken from an inherited method or from
 * GetDefaultNote.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using App.Core2;
using App.Forms3;
using App.Items;
using App.Resources;

namespace App.Adapters2
{
	public class SettingsForm : ItemEditor
	{
		
		
		internal Label TypeLabel;
		
		internal Label CodeLabel;
		
		internal Label NotesLabel;
		
		internal Label HintLabel;
		
		internal Label NameLabel;
		
		internal TextBox CodeBox;
		
		internal ComboBox TypeCombo;
		
		internal TextBox NotesBox;
		
		internal TextBox NameBox;
		
		internal Label ExampleLabel;
		
		internal Label ResultLabel;
		
		internal Label OutputLabel;
		private CalendarButton nameCalendarButton;
		
		internal Label AliasLabel;
		
		internal TextBox AliasBox;
		
		internal Label TitleLabel;
		
		internal TextBox TitleBox;
		private CalendarButton pathCalendarButton;
		
		internal Label PathLabel;
		
		internal TextBox DescriptionBox;
		
		internal TextBox PathBox;
		
		internal LinkLabel DescriptionLink;
		
		internal Label DescriptionLabel;
		
		internal TextBox ExtraBox;
		
		internal Label ExtraLabel;
		
		internal TextBox ResultBox;
		
		internal LinkLabel ResultLink;
		
		internal LinkLabel OutputLink;
		
		internal TextBox OutputBox;
		
		internal LinkLabel ExampleLink;
		
		internal TextBox ExampleBox;
		[global::System.Runtime.CompilerServices.SpecialName]
		public override Type GetExposureRecipients()
		{
			return typeof(DebitEntry);
		}
		/// <summary>
		/// InitializeComponent must run first, so that the fields assigned below are not null when
		/// the record is built.
		/// </summary>
		public SettingsForm()
		{
			this.InitializeComponent();
			SettingsForm form = this;
			ItemEditor.EditorControls editorControls = new ItemEditor.EditorControls();
			editorControls.OptionList = this.TypeCombo;
			editorControls.NameBox = this.CodeBox;
			editorControls.ExtraBox = this.ExtraBox;
			editorControls.ResultBox = this.ResultBox;
			editorControls.OutputBox = this.OutputBox;
			editorControls.TitleBox = this.TitleBox;
			editorControls.DescriptionBox = this.AliasBox;
			editorControls.SubtitleBox = this.NotesBox;
			editorControls.DetailBox = this.DescriptionBox;
			editorControls.PathBox = this.PathBox;
			editorControls.ExampleBox = this.ExampleBox;
			editorControls.AmountBox = this.NameBox;
			form.controls = editorControls;
		}
		private void OnResultLinkClick(object sender, EventArgs e)
		{
			this.ResultBox.Text = this.DefaultSubtitle();
		}
		/// <summary>
		/// OutputBox is read-only, so the raw default object is kept in Tag and only its text is
		/// shown; a null default clears the text.
		/// </summary>
		private void OnOutputLinkClick(object sender, EventArgs e)
		{
			object value = this.DefaultValue();
			this.OutputBox.Tag = value;
			this.OutputBox.Text = ((value == null) ? string.Empty : value.ToString());
		}
		private void OnDescriptionLinkClick(object sender, EventArgs e)
		{
			this.DescriptionBox.Text = this.DefaultTitle();
		}
		private void OnExampleLinkClick(object sender, EventArgs e)
		{
			this.ExampleBox.Text = this.GetDefaultNote();
		}
		/// <summary>
		/// Virtual so that derived editors can supply another default note; this one returns a
		/// fixed string-table entry.
		/// </summary>
		protected virtual string GetDefaultNote()
		{
			return StringTable.GetString23512();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// Both calendar buttons are added to the form but are not part of the editor controls
		/// record.
		/// </summary>
		private void InitializeComponent()
		{
			this.nameCalendarButton = new CalendarButton();
			this.pathCalendarButton = new CalendarButton();
			this.DescriptionLink = new LinkLabel();
			this.DescriptionLabel = new Label();
			this.DescriptionBox = new TextBox();
			this.PathBox = new TextBox();
			this.PathLabel = new Label();
			this.TitleBox = new TextBox();
			this.TitleLabel = new Label();
			this.AliasBox = new TextBox();
			this.AliasLabel = new Label();
			this.OutputLabel = new Label();
			this.NameBox = new TextBox();
			this.NameLabel = new Label();
			this.HintLabel = new Label();
			this.NotesBox = new TextBox();
			this.NotesLabel = new Label();
			this.CodeLabel = new Label();
			this.CodeBox = new TextBox();
			this.TypeCombo = new ComboBox();
			this.TypeLabel = new Label();
			this.ExampleLabel = new Label();
			this.ResultLabel = new Label();
			this.ExtraBox = new TextBox();
			this.ExtraLabel = new Label();
			this.ResultBox = new TextBox();
			this.ResultLink = new LinkLabel();
			this.OutputLink = new LinkLabel();
			this.OutputBox = new TextBox();
			this.ExampleLink = new LinkLabel();
			this.ExampleBox = new TextBox();
			this.SuspendLayout();
			this.nameCalendarButton.Location = new Point(273, 8);
			this.nameCalendarButton.Name = StringTable.GetString13797();
			this.nameCalendarButton.Size = new Size(16, 16);
			this.nameCalendarButton.TabIndex = 43;
			this.pathCalendarButton.Location = new Point(273, 88);
			this.pathCalendarButton.Name = StringTable.GetString13791();
			this.pathCalendarButton.Size = new Size(16, 16);
			this.pathCalendarButton.TabIndex = 43;
			this.DescriptionLink.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.DescriptionLink.AutoSize = true;
			this.DescriptionLink.Location = new Point(428, 63);
			this.DescriptionLink.Name = StringTable.GetString23486();
			this.DescriptionLink.Size = new Size(176, 17);
			this.DescriptionLink.TabIndex = 31;
			this.DescriptionLink.TabStop = true;
			this.DescriptionLink.Text = StringTable.GetString22190();
			this.DescriptionLink.Click += new EventHandler(this.OnDescriptionLinkClick);
			this.DescriptionLabel.AutoSize = true;
			this.DescriptionLabel.FlatStyle = FlatStyle.System;
			this.DescriptionLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.DescriptionLabel.Location = new Point(14, 59);
			this.DescriptionLabel.Name = StringTable.GetString20362();
			this.DescriptionLabel.Size = new Size(91, 17);
			this.DescriptionLabel.TabIndex = 30;
			this.DescriptionLabel.Text = StringTable.GetString22285();
			this.DescriptionBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.DescriptionBox.Location = new Point(171, 59);
			this.DescriptionBox.MaxLength = 255;
			this.DescriptionBox.Name = StringTable.GetString23487();
			this.DescriptionBox.Size = new Size(253, 24);
			this.DescriptionBox.TabIndex = 29;
			this.DescriptionBox.WordWrap = false;
			this.PathBox.Location = new Point(171, 85);
			this.PathBox.MaxLength = 50;
			this.PathBox.Name = StringTable.GetString23488();
			this.PathBox.Size = new Size(96, 24);
			this.PathBox.TabIndex = 26;
			this.PathBox.WordWrap = false;
			this.PathLabel.AutoSize = true;
			this.PathLabel.FlatStyle = FlatStyle.System;
			this.PathLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.PathLabel.Location = new Point(14, 85);
			this.PathLabel.Name = StringTable.GetString20403();
			this.PathLabel.Size = new Size(104, 17);
			this.PathLabel.TabIndex = 25;
			this.PathLabel.Text = StringTable.GetString22213();
			this.TitleBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.TitleBox.Location = new Point(171, 34);
			this.TitleBox.MaxLength = 50;
			this.TitleBox.Name = StringTable.GetString23489();
			this.TitleBox.Size = new Size(433, 24);
			this.TitleBox.TabIndex = 2;
			this.TitleBox.WordWrap = false;
			this.TitleLabel.AutoSize = true;
			this.TitleLabel.FlatStyle = FlatStyle.System;
			this.TitleLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.TitleLabel.Location = new Point(14, 34);
			this.TitleLabel.Name = StringTable.GetString20365();
			this.TitleLabel.Size = new Size(111, 17);
			this.TitleLabel.TabIndex = 21;
			this.TitleLabel.Text = StringTable.GetString23490();
			this.AliasBox.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.AliasBox.Location = new Point(508, 8);
			this.AliasBox.MaxLength = 50;
			this.AliasBox.Name = StringTable.GetString23491();
			this.AliasBox.Size = new Size(96, 24);
			this.AliasBox.TabIndex = 1;
			this.AliasBox.WordWrap = false;
			this.AliasLabel.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.AliasLabel.AutoSize = true;
			this.AliasLabel.FlatStyle = FlatStyle.System;
			this.AliasLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.AliasLabel.Location = new Point(372, 8);
			this.AliasLabel.Name = StringTable.GetString23492();
			this.AliasLabel.Size = new Size(128, 17);
			this.AliasLabel.TabIndex = 19;
			this.AliasLabel.Text = StringTable.GetString23493();
			this.OutputLabel.AutoSize = true;
			this.OutputLabel.FlatStyle = FlatStyle.System;
			this.OutputLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.OutputLabel.Location = new Point(14, 214);
			this.OutputLabel.Name = StringTable.GetString23495();
			this.OutputLabel.Size = new Size(122, 17);
			this.OutputLabel.TabIndex = 15;
			this.OutputLabel.Text = StringTable.GetString23496();
			this.NameBox.Location = new Point(171, 5);
			this.NameBox.MaxLength = 50;
			this.NameBox.Name = StringTable.GetString23497();
			this.NameBox.Size = new Size(96, 24);
			this.NameBox.TabIndex = 0;
			this.NameBox.WordWrap = false;
			this.NameLabel.AutoSize = true;
			this.NameLabel.FlatStyle = FlatStyle.System;
			this.NameLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.NameLabel.Location = new Point(14, 8);
			this.NameLabel.Name = StringTable.GetString6111();
			this.NameLabel.Size = new Size(119, 17);
			this.NameLabel.TabIndex = 0;
			this.NameLabel.Text = StringTable.GetString23498();
			this.HintLabel.AutoSize = true;
			this.HintLabel.FlatStyle = FlatStyle.System;
			this.HintLabel.ForeColor = SystemColors.GrayText;
			this.HintLabel.Location = new Point(380, 114);
			this.HintLabel.Name = StringTable.CachedString842();
			this.HintLabel.Size = new Size(210, 17);
			this.HintLabel.TabIndex = 8;
			this.HintLabel.Text = StringTable.GetString23513();
			this.NotesBox.AcceptsReturn = true;
			this.NotesBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.NotesBox.Location = new Point(171, 267);
			this.NotesBox.Multiline = true;
			this.NotesBox.Name = StringTable.GetString13787();
			this.NotesBox.ScrollBars = ScrollBars.Vertical;
			this.NotesBox.Size = new Size(427, 39);
			this.NotesBox.TabIndex = 9;
			this.NotesLabel.FlatStyle = FlatStyle.System;
			this.NotesLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.NotesLabel.Location = new Point(14, 270);
			this.NotesLabel.Name = StringTable.GetString11864();
			this.NotesLabel.Size = new Size(84, 14);
			this.NotesLabel.TabIndex = 17;
			this.NotesLabel.Text = StringTable.GetString13822();
			this.CodeLabel.AutoSize = true;
			this.CodeLabel.FlatStyle = FlatStyle.System;
			this.CodeLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.CodeLabel.Location = new Point(14, 138);
			this.CodeLabel.Name = StringTable.GetString6125();
			this.CodeLabel.Size = new Size(55, 17);
			this.CodeLabel.TabIndex = 9;
			this.CodeLabel.Text = StringTable.GetString20363();
			this.CodeBox.Location = new Point(171, 135);
			this.CodeBox.MaxLength = 12;
			this.CodeBox.Name = StringTable.GetString20364();
			this.CodeBox.Size = new Size(152, 24);
			this.CodeBox.TabIndex = 5;
			this.CodeBox.WordWrap = false;
			this.TypeCombo.DropDownStyle = ComboBoxStyle.DropDownList;
			this.TypeCombo.ItemHeight = 17;
			this.TypeCombo.Location = new Point(171, 110);
			this.TypeCombo.Name = StringTable.GetString23500();
			this.TypeCombo.Size = new Size(201, 25);
			this.TypeCombo.TabIndex = 4;
			this.TypeLabel.AutoSize = true;
			this.TypeLabel.FlatStyle = FlatStyle.System;
			this.TypeLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.TypeLabel.Location = new Point(14, 110);
			this.TypeLabel.Name = StringTable.GetString6120();
			this.TypeLabel.Size = new Size(71, 17);
			this.TypeLabel.TabIndex = 6;
			this.TypeLabel.Text = StringTable.GetString23514();
			this.ExampleLabel.AutoSize = true;
			this.ExampleLabel.FlatStyle = FlatStyle.System;
			this.ExampleLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.ExampleLabel.Location = new Point(14, 188);
			this.ExampleLabel.Name = StringTable.GetString23502();
			this.ExampleLabel.Size = new Size(161, 17);
			this.ExampleLabel.TabIndex = 13;
			this.ExampleLabel.Text = StringTable.GetString23515();
			this.ResultLabel.AutoSize = true;
			this.ResultLabel.FlatStyle = FlatStyle.System;
			this.ResultLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.ResultLabel.Location = new Point(14, 164);
			this.ResultLabel.Name = StringTable.GetString22195();
			this.ResultLabel.Size = new Size(137, 17);
			this.ResultLabel.TabIndex = 11;
			this.ResultLabel.Text = StringTable.GetString23516();
			this.ExtraBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.ExtraBox.Location = new Point(171, 239);
			this.ExtraBox.MaxLength = 255;
			this.ExtraBox.Name = StringTable.GetString23505();
			this.ExtraBox.Size = new Size(432, 24);
			this.ExtraBox.TabIndex = 32;
			this.ExtraBox.WordWrap = false;
			this.ExtraLabel.AutoSize = true;
			this.ExtraLabel.FlatStyle = FlatStyle.System;
			this.ExtraLabel.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.ExtraLabel.Location = new Point(13, 241);
			this.ExtraLabel.Name = StringTable.GetString15970();
			this.ExtraLabel.Size = new Size(142, 17);
			this.ExtraLabel.TabIndex = 33;
			this.ExtraLabel.Text = StringTable.GetString23506();
			this.ResultBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.ResultBox.Location = new Point(171, 163);
			this.ResultBox.MaxLength = 255;
			this.ResultBox.Name = StringTable.GetString23507();
			this.ResultBox.Size = new Size(350, 24);
			this.ResultBox.TabIndex = 44;
			this.ResultBox.WordWrap = false;
			this.ResultLink.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.ResultLink.AutoSize = true;
			this.ResultLink.Location = new Point(527, 166);
			this.ResultLink.Name = StringTable.GetString23508();
			this.ResultLink.Size = new Size(76, 17);
			this.ResultLink.TabIndex = 45;
			this.ResultLink.TabStop = true;
			this.ResultLink.Text = StringTable.GetString7327();
			this.ResultLink.Click += new EventHandler(this.OnResultLinkClick);
			this.OutputLink.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.OutputLink.AutoSize = true;
			this.OutputLink.Location = new Point(527, 216);
			this.OutputLink.Name = StringTable.GetString23509();
			this.OutputLink.Size = new Size(76, 17);
			this.OutputLink.TabIndex = 47;
			this.OutputLink.TabStop = true;
			this.OutputLink.Text = StringTable.GetString7327();
			this.OutputLink.Click += new EventHandler(this.OnOutputLinkClick);
			this.OutputBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.OutputBox.Location = new Point(171, 213);
			this.OutputBox.MaxLength = 255;
			this.OutputBox.Name = StringTable.GetString23510();
			this.OutputBox.ReadOnly = true;
			this.OutputBox.Size = new Size(350, 24);
			this.OutputBox.TabIndex = 46;
			this.OutputBox.WordWrap = false;
			this.ExampleLink.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.ExampleLink.AutoSize = true;
			this.ExampleLink.Location = new Point(527, 191);
			this.ExampleLink.Name = StringTable.GetString23517();
			this.ExampleLink.Size = new Size(76, 17);
			this.ExampleLink.TabIndex = 49;
			this.ExampleLink.TabStop = true;
			this.ExampleLink.Text = StringTable.GetString7327();
			this.ExampleLink.Click += new EventHandler(this.OnExampleLinkClick);
			this.ExampleBox.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.ExampleBox.Location = new Point(171, 188);
			this.ExampleBox.MaxLength = 255;
			this.ExampleBox.Name = StringTable.GetString23494();
			this.ExampleBox.Size = new Size(350, 24);
			this.ExampleBox.TabIndex = 48;
			this.ExampleBox.WordWrap = false;
			base.AutoScaleDimensions = new SizeF(8f, 17f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.Controls.Add(this.ExampleLink);
			base.Controls.Add(this.ExampleBox);
			base.Controls.Add(this.OutputLink);
			base.Controls.Add(this.OutputBox);
			base.Controls.Add(this.ResultLink);
			base.Controls.Add(this.ResultBox);
			base.Controls.Add(this.nameCalendarButton);
			base.Controls.Add(this.ExtraBox);
			base.Controls.Add(this.ExtraLabel);
			base.Controls.Add(this.DescriptionLink);
			base.Controls.Add(this.DescriptionLabel);
			base.Controls.Add(this.DescriptionBox);
			base.Controls.Add(this.PathBox);
			base.Controls.Add(this.PathLabel);
			base.Controls.Add(this.TitleBox);
			base.Controls.Add(this.TitleLabel);
			base.Controls.Add(this.AliasBox);
			base.Controls.Add(this.AliasLabel);
			base.Controls.Add(this.OutputLabel);
			base.Controls.Add(this.NameBox);
			base.Controls.Add(this.NameLabel);
			base.Controls.Add(this.HintLabel);
			base.Controls.Add(this.NotesBox);
			base.Controls.Add(this.NotesLabel);
			base.Controls.Add(this.CodeLabel);
			base.Controls.Add(this.CodeBox);
			base.Controls.Add(this.TypeCombo);
			base.Controls.Add(this.TypeLabel);
			base.Controls.Add(this.ExampleLabel);
			base.Controls.Add(this.ResultLabel);
			base.Controls.Add(this.pathCalendarButton);
			this.Font = new Font(StringTable.CachedString193(), 8.25f);
			this.Name = StringTable.GetString23518();
			this.Padding = new Padding(4);
			this.Size = new Size(617, 314);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		private IContainer components;
	}
}
