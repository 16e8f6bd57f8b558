/*
 * MainForm hosts an ImportPage, takes its size from the page and nudges the page's buttons and
 * labels sideways. SettingsPanel puts three LinkedFieldPanel editors in flat-button tabs above
 * three read-only LabeledTextBox summaries. Every editor change reruns RefreshFields, which copies
 * each editor's display text into its summary and swaps a box for a warning when its value repeats
 * an earlier box's value. Each LinkedFieldPanel links to the other two, so a click copies their
 * items into its own editor. FieldBinder, separately, uses reflection over public fields to copy
 * TextBox and ComboBox references from a control into a tree of binders, then checks them and
 * forwards their change events upward.
 */
namespace App.Lists
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Data;
	using System.Drawing;
	using System.Reflection;
	using System.Resources;
	using System.Windows.Forms;
	using App.Adapters2;
	using App.Controls;
	using App.Forms3;
	using App.Grid;
	using App.Processing;
	using App.Resources;
	using Contracts.Mapping;

	/// <summary>
	/// Dialog shell whose whole content is one ImportPage; both constructors must create and
	/// configure the page before LayoutPage adds it to Controls.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Created in the constructor and placed by LayoutPage; the nav controls moved there belong
		/// to this page.
		/// </summary>
		private ImportPage page;

		/// <summary>
		///Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Builds a fresh page and only gives it the document context; no processor is set.
		/// </summary>
		public MainForm(IDocument document, MessageBuilder builder)
		{
			page = new ImportPage();
			this.InitializeComponent();
			page.SetDocumentContext(document, builder);

			this.LayoutPage();
		}

		/// <summary>
		/// Gets the page from ImportPage.GetCancelButton and also hands it the processor through
		/// SetSource, before the form's own designer setup runs.
		/// </summary>
		public MainForm(IDocument document, ProcessorBase processor, MessageBuilder builder)
		{
			page = ImportPage.GetCancelButton();
			page.SetDocumentContext(document, builder);
			page.SetSource(processor);

			this.InitializeComponent();
			this.LayoutPage();
		}

		/// <summary>
		/// Shifts a control horizontally by offset pixels and keeps its Y unchanged; a negative
		/// offset moves it left.
		/// </summary>
		private void MoveControl(System.Windows.Forms.Control control, int offset)
		{
			control.Location = new Point(control.Location.X + offset, control.Location.Y);
		}

		/// <summary>
		/// Fixes the page at the top-left, anchored on all four sides so it stretches with the
		/// form. The form's current and minimum size both come from page.OnValidating(), so the
		/// dialog can never shrink below the page.
		/// </summary>
		private void LayoutPage()
		{
			page.Anchor = System.Windows.Forms.AnchorStyles.Top|System.Windows.Forms.AnchorStyles.Bottom|System.Windows.Forms.AnchorStyles.Left|System.Windows.Forms.AnchorStyles.Right;
			page.Font = new System.Drawing.Font(StringTable.lX(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte) (204)));
			page.Location = new System.Drawing.Point(0, 0);
			page.Name = StringTable.BTn();
			page.Size = new System.Drawing.Size(528, 440);
			page.TabIndex = 0;
			// The size is assigned before the page is added and again after, so the later add
			// cannot leave the form at a different size.
			this.Size = page.OnValidating();
			this.Controls.Add(page);
			this.MinimumSize = this.Size = page.OnValidating();
			// Help moves 8 px right; Next, Back and Cancel move 16 px left; title and description
			// move 9 px left. For example, a Next button at X=400 ends at X=384.
			int helpOffset = 8;
			this.MoveControl(page.HelpButton, helpOffset);
			int buttonOffset = -16;
			this.MoveControl(page.NextButton, buttonOffset);
			this.MoveControl(page.BackButton, buttonOffset);
			this.MoveControl(page.CancelButton, buttonOffset);
			int labelOffset = -9;
			this.MoveControl(page.TitleLabel, labelOffset);
			this.MoveControl(page.DescriptionLabel, labelOffset);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			ResourceManager resources = new System.Resources.ResourceManager(typeof(MainForm));
			// 
			// MainForm
			// 
			AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			ClientSize = new System.Drawing.Size(542, 366);
			Icon = ((System.Drawing.Icon) (resources.GetObject(StringTable.Nz())));
			Name = StringTable.BTO();
			ShowInTaskbar = false;
			SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			Text = StringTable.BXd();
		}
	}

	/// <summary>
	/// Three tabbed editors plus a summary strip; the summary boxes are kept in step with the
	/// editors through the change handler wired in the constructor.
	/// </summary>
	public class SettingsPanel : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TabPage firstPage;
		private System.Windows.Forms.TabPage secondPage;
		private System.Windows.Forms.TabPage thirdPage;
		private System.Windows.Forms.TabControl tabControl;
		/// <summary>
		/// Summary boxes placed below the tab control at Y 136, 160 and 184, one per editor panel.
		/// </summary>
		private LabeledTextBox firstBox, secondBox, thirdBox;
		private LinkedFieldPanel firstPanel, secondPanel, thirdPanel;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// The boxes get the same caption strings as the matching tab titles set in
		/// InitializeComponent, so each summary is labelled like its tab.
		/// </summary>
		public SettingsPanel()
		{
			this.InitializeComponent();

			firstBox.SetCaptionAndWarning(StringTable.BXE(), StringTable.BXe());
			secondBox.SetCaptionAndWarning(StringTable.BXF(), StringTable.BXf());
			thirdBox.SetCaptionAndWarning(StringTable.BXG(), StringTable.BXg());

			// LinkSections treats its second argument as "first", so secondPanel, thirdPanel and
			// firstPanel are passed in that order; each panel still ends up linked to the other
			// two.
			LinkedFieldPanel.LinkSections(StringTable.BXH(), secondPanel, StringTable.BXh(), thirdPanel, StringTable.BXI(), firstPanel);

			// Registers the same handler on all three editors, so an edit in any tab refreshes all
			// three summaries.
			this.AttachChangeHandler(new System.EventHandler(this.OnFieldsChanged));
		}

		/// <summary>
		/// Builds the tag from the parent's text minus its last character, lowercased, plus a fixed
		/// suffix; the parent text must have at least one character or Remove throws.
		/// </summary>
		private void SetEditorTag(FieldEditor editor)
		{
			editor.Tag = editor.Parent.Text.Remove(editor.Parent.Text.Length - 1, 1).ToLower() + StringTable.BXi();
		}

		/// <summary>
		/// Fills each editor from the matching link of the source, then refreshes the summaries so
		/// they show the loaded text.
		/// </summary>
		public void LoadValues(OptionSource source)
		{
			thirdPanel.GetEditor().LoadFrom(source.GetThirdLink());
			firstPanel.GetEditor().LoadFrom(source.GetFirstLink());
			secondPanel.GetEditor().LoadFrom(source.GetSecondLink());

			this.RefreshFields();
		}

		/// <summary>
		/// Despite its name, this writes each editor's contents back into the source's links
		/// through SaveTo.
		/// </summary>
		public void ShowValues(OptionSource source)
		{
			thirdPanel.GetEditor().SaveTo(source.GetThirdLink());
			firstPanel.GetEditor().SaveTo(source.GetFirstLink());
			secondPanel.GetEditor().SaveTo(source.GetSecondLink());
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.firstPage = new System.Windows.Forms.TabPage();
			this.firstPanel = new LinkedFieldPanel();
			this.secondPage = new System.Windows.Forms.TabPage();
			this.secondPanel = new LinkedFieldPanel();
			this.thirdPage = new System.Windows.Forms.TabPage();
			this.thirdPanel = new LinkedFieldPanel();
			this.tabControl = new System.Windows.Forms.TabControl();
			this.firstBox = new LabeledTextBox();
			this.secondBox = new LabeledTextBox();
			this.thirdBox = new LabeledTextBox();
			this.firstPage.SuspendLayout();
			this.secondPage.SuspendLayout();
			this.thirdPage.SuspendLayout();
			this.tabControl.SuspendLayout();
			this.SuspendLayout();
			// 
			// firstPage
			// 
			this.firstPage.Controls.Add(this.firstPanel);
			this.firstPage.Location = new System.Drawing.Point(4, 25);
			this.firstPage.Name = StringTable.BXJ();
			this.firstPage.Size = new System.Drawing.Size(320, 107);
			this.firstPage.TabIndex = 0;
			this.firstPage.Text = StringTable.BXE();
			// 
			// firstPanel
			// 
			this.firstPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.firstPanel.AutoScroll = true;
			this.firstPanel.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.firstPanel.Location = new System.Drawing.Point(0, 0);
			this.firstPanel.Name = StringTable.BXj();
			this.firstPanel.Size = new System.Drawing.Size(320, 104);
			this.firstPanel.TabIndex = 0;
			// 
			// secondPage
			// 
			this.secondPage.Controls.Add(this.secondPanel);
			this.secondPage.Location = new System.Drawing.Point(4, 25);
			this.secondPage.Name = StringTable.BXK();
			this.secondPage.Size = new System.Drawing.Size(312, 107);
			this.secondPage.TabIndex = 1;
			this.secondPage.Text = StringTable.BXF();
			this.secondPage.Visible = false;
			// 
			// secondPanel
			// 
			this.secondPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.secondPanel.AutoScroll = true;
			this.secondPanel.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.secondPanel.Location = new System.Drawing.Point(0, 0);
			this.secondPanel.Name = StringTable.BXk();
			this.secondPanel.Size = new System.Drawing.Size(312, 104);
			this.secondPanel.TabIndex = 0;
			// 
			// thirdPage
			// 
			this.thirdPage.Controls.Add(this.thirdPanel);
			this.thirdPage.Location = new System.Drawing.Point(4, 25);
			this.thirdPage.Name = StringTable.BXL();
			this.thirdPage.Size = new System.Drawing.Size(312, 107);
			this.thirdPage.TabIndex = 2;
			this.thirdPage.Text = StringTable.BXG();
			this.thirdPage.Visible = false;
			// 
			// thirdPanel
			// 
			this.thirdPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.thirdPanel.AutoScroll = true;
			this.thirdPanel.AutoScrollMinSize = new System.Drawing.Size(311, 0);
			this.thirdPanel.Location = new System.Drawing.Point(0, 0);
			this.thirdPanel.Name = StringTable.BXl();
			this.thirdPanel.Size = new System.Drawing.Size(312, 104);
			this.thirdPanel.TabIndex = 0;
			// 
			// tabControl
			// 
			this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tabControl.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
			this.tabControl.Controls.Add(this.firstPage);
			this.tabControl.Controls.Add(this.secondPage);
			this.tabControl.Controls.Add(this.thirdPage);
			this.tabControl.ItemSize = new System.Drawing.Size(80, 21);
			this.tabControl.Location = new System.Drawing.Point(0, 0);
			this.tabControl.Multiline = true;
			this.tabControl.Name = StringTable.BXM();
			this.tabControl.SelectedIndex = 0;
			this.tabControl.Size = new System.Drawing.Size(328, 136);
			this.tabControl.TabIndex = 5;
			// 
			// firstBox
			// 
			this.firstBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.firstBox.Location = new System.Drawing.Point(40, 136);
			this.firstBox.Name = StringTable.BXm();
			this.firstBox.Size = new System.Drawing.Size(280, 21);
			this.firstBox.TabIndex = 6;
			this.firstBox.SetValue(StringTable.ao());
			this.firstBox.SetCaption(StringTable.ao());
			// 
			// secondBox
			// 
			this.secondBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.secondBox.Location = new System.Drawing.Point(40, 160);
			this.secondBox.Name = StringTable.BXN();
			this.secondBox.Size = new System.Drawing.Size(280, 21);
			this.secondBox.TabIndex = 7;
			this.secondBox.SetValue(StringTable.ao());
			this.secondBox.SetCaption(StringTable.ao());
			// 
			// thirdBox
			// 
			this.thirdBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.thirdBox.Location = new System.Drawing.Point(40, 184);
			this.thirdBox.Name = StringTable.BXn();
			this.thirdBox.Size = new System.Drawing.Size(280, 21);
			this.thirdBox.TabIndex = 8;
			this.thirdBox.SetValue(StringTable.ao());
			this.thirdBox.SetCaption(StringTable.ao());
			// 
			// SettingsPanel
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(328, 216);
			this.Controls.Add(this.thirdBox);
			this.Controls.Add(this.secondBox);
			this.Controls.Add(this.firstBox);
			this.Controls.Add(this.tabControl);
			this.Name = StringTable.BXO();
			this.Size = new System.Drawing.Size(328, 216);
			this.Enter += new System.EventHandler(this.Panel_Enter);
			this.firstPage.ResumeLayout(false);
			this.secondPage.ResumeLayout(false);
			this.thirdPage.ResumeLayout(false);
			this.tabControl.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Entering the panel always puts focus on the third panel's editor, whichever tab is
		/// showing.
		/// </summary>
		private void Panel_Enter(object sender, System.EventArgs e)
		{
			thirdPanel.GetEditor().Focus();
		}

		private void MoveItemsToPage(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			System.Windows.Forms.Control con = (System.Windows.Forms.Control)sender;
			byte pageIndex = System.Convert.ToByte(con.Tag.ToString());
			System.Collections.ArrayList items = ((FieldEditor)tabControl.TabPages[pageIndex].Tag).GetItems();

			((FieldEditor)con.Parent.Tag).SetItems(items);
		}

		/// <summary>
		/// SetValue resets every warning first, then the checks run in a fixed order: second
		/// against first, third against first, third against second. If all three hold "a", second
		/// and third both show first's warning, and the third-versus-second check is skipped
		/// because third's box is already hidden.
		/// </summary>
		public void RefreshFields()
		{
			firstBox.SetValue(firstPanel.GetText());
			secondBox.SetValue(secondPanel.GetText());
			thirdBox.SetValue(thirdPanel.GetText());

			// Only earlier boxes are compared with later ones, so the first box never shows a
			// warning.
			secondBox.CopyWarningFrom(firstBox);
			thirdBox.CopyWarningFrom(firstBox);
			thirdBox.CopyWarningFrom(secondBox);
		}

		private void OnFieldsChanged(object sender, System.EventArgs e)
		{
			this.RefreshFields();
		}

		/// <summary>
		/// Public so callers can add their own listeners; the handler is attached to every editor.
		/// </summary>
		public void AttachChangeHandler(System.EventHandler handler)
		{
			thirdPanel.AttachChangedHandler(handler);
			firstPanel.AttachChangedHandler(handler);
			secondPanel.AttachChangedHandler(handler);
		}

		/// <summary>
		/// Passes the validator to every editor so it sees changes from all three tabs.
		/// </summary>
		public void AttachValidator(FormValidator validator)
		{
			thirdPanel.AttachEditorListener(validator);
			firstPanel.AttachEditorListener(validator);
			secondPanel.AttachEditorListener(validator);
		}

		/// <summary>
		/// Compact mode with no navigation rows and no summaries. With the panel's designer height
		/// of 104 and padding 4, the tab control becomes 108 high and the whole panel 294 by 112.
		/// </summary>
		public void CollapseLayout()
		{
			int padding = 4;

			firstPanel.HideNavigation();
			thirdPanel.HideNavigation();
			secondPanel.HideNavigation();

			firstBox.Visible = secondBox.Visible = thirdBox.Visible = false;

			this.tabControl.Size = new System.Drawing.Size(this.tabControl.Size.Width, this.firstPanel.Size.Height + padding);
			this.AutoScrollMinSize = new System.Drawing.Size(287, this.tabControl.Size.Height);
			this.Size = new System.Drawing.Size(294, this.tabControl.Size.Height + padding);
		}
	}

	/// <summary>
	/// A caption, a read-only value box and a warning label. The box and the warning share location
	/// (80,0) and size, so only one of them is shown at a time.
	/// </summary>
	public class LabeledTextBox : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label captionLabel;
		private System.Windows.Forms.TextBox valueBox;
		private System.Windows.Forms.Label warningLabel;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Holds the caption without the suffix that SetCaption appends for display.
		/// </summary>
		private string caption = StringTable.ao();

		/// <summary>
		/// Public because CopyWarningFrom reads it from another instance; this is the text shown
		/// when another box duplicates this box's value.
		/// </summary>
		public string warningMessage = StringTable.BXo();

		public LabeledTextBox()
		{
			this.InitializeComponent();
		}

		public void SetCaption(string value)
		{
			caption = value;

			// The label shows the caption plus a fixed suffix, while GetCaption returns the bare
			// value.
			captionLabel.Text = value + StringTable.Ob();
		}

		public string GetCaption()
		{
			return caption;
		}

		public void SetCaptionAndWarning(string captionText, string warning)
		{
			this.SetCaption(captionText);
			warningMessage = warning;
		}

		public string GetValue()
		{
			return valueBox.Text;
		}

		public void SetValue(string value)
		{
			this.valueBox.Text = value;

			// An empty value hides both caption and box, and each call clears any earlier warning,
			// so warnings must be reapplied after every SetValue.
			captionLabel.Visible = valueBox.Visible = value != string.Empty;
			this.warningLabel.Visible = false;
		}

		/// <summary>
		/// Swaps the value box for the warning label when the shown text equals value. A hidden
		/// box, from an empty value or an earlier warning, never matches, so empty values never
		/// warn and the first warning applied stays.
		/// </summary>
		public void ShowWarningIfMatches(string value, string warning)
		{
			if (valueBox.Visible && valueBox.Text == value)
			{
				valueBox.Visible = false;
				warningLabel.Visible = true;
				warningLabel.Text = StringTable.BXP() + warning;
			}
		}

		/// <summary>
		/// Warns when this box's value equals other's, using other's warning message.
		/// </summary>
		public void CopyWarningFrom(LabeledTextBox other)
		{
			this.ShowWarningIfMatches(other.GetValue(), other.warningMessage);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.captionLabel = new System.Windows.Forms.Label();
			this.valueBox = new System.Windows.Forms.TextBox();
			this.warningLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// captionLabel
			// 
			this.captionLabel.Location = new System.Drawing.Point(0, 0);
			this.captionLabel.Name = StringTable.BXp();
			this.captionLabel.Size = new System.Drawing.Size(88, 20);
			this.captionLabel.TabIndex = 0;
			this.captionLabel.Text = StringTable.BXQ();
			this.captionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// valueBox
			// 
			this.valueBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.valueBox.Location = new System.Drawing.Point(80, 0);
			this.valueBox.Name = StringTable.BXq();
			this.valueBox.ReadOnly = true;
			this.valueBox.Size = new System.Drawing.Size(72, 20);
			this.valueBox.TabIndex = 1;
			this.valueBox.Text = StringTable.ao();
			// 
			// warningLabel
			// 
			this.warningLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.warningLabel.Location = new System.Drawing.Point(80, 0);
			this.warningLabel.Name = StringTable.BXR();
			this.warningLabel.Size = new System.Drawing.Size(72, 20);
			this.warningLabel.TabIndex = 2;
			this.warningLabel.Text = StringTable.BXr();
			this.warningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// LabeledTextBox
			// 
			this.Controls.Add(this.warningLabel);
			this.Controls.Add(this.valueBox);
			this.Controls.Add(this.captionLabel);
			this.Name = StringTable.BXS();
			this.Size = new System.Drawing.Size(153, 21);
			this.ResumeLayout(false);
		}

		#endregion
	}

	/// <summary>
	/// Header row with title and previous/next links above a FieldEditor; the links must be set
	/// through SetPreviousLink and SetNextLink before they are clicked.
	/// </summary>
	public class LinkedFieldPanel : System.Windows.Forms.UserControl
	{
		private FieldEditor editor;
		private System.Windows.Forms.LinkLabel nextLink;
		private System.Windows.Forms.Label separatorLabel;
		private System.Windows.Forms.LinkLabel previousLink;
		private System.Windows.Forms.Label titleLabel;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public LinkedFieldPanel()
		{
			this.InitializeComponent();
		}

		public FieldEditor GetEditor()
		{
			return editor;
		}

		public string GetText()
		{
			return this.GetEditor().GetDisplayText();
		}

		public void AttachChangedHandler(System.EventHandler handler)
		{
			this.GetEditor().AddChangedHandler(handler);
		}

		public void AttachEditorListener(FormValidator validator)
		{
			this.GetEditor().AttachValidator(validator);
		}

		/// <summary>
		/// Stores the target panel used by OnPreviousLinkClicked and sets the link text.
		/// </summary>
		public void SetPreviousLink(string text, LinkedFieldPanel panel)
		{
			previousLink.Text = text;
			previousPanel = panel;
		}

		public void SetNextLink(string text, LinkedFieldPanel panel)
		{
			nextLink.Text = text;
			nextPanel = panel;
		}

		/// <summary>
		/// Each panel gets links to the other two: first to second and third, second to first and
		/// third, third to first and second. The strings become the link texts for the panel they
		/// point to.
		/// </summary>
		public static void LinkSections(string firstText, LinkedFieldPanel first, string secondText, LinkedFieldPanel second, string thirdText, LinkedFieldPanel third)
		{
			first.SetPreviousLink(secondText, second);
			first.SetNextLink(thirdText, third);

			second.SetPreviousLink(firstText, first);
			second.SetNextLink(thirdText, third);

			third.SetPreviousLink(firstText, first);
			third.SetNextLink(secondText, second);
		}

		/// <summary>
		/// Replaces this editor's items with those of the linked panel's editor; it needs
		/// SetPreviousLink to have run first.
		/// </summary>
		private void OnPreviousLinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			this.GetEditor().SetItems(previousPanel.GetEditor().GetItems());
		}

		private void OnNextLinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			this.GetEditor().SetItems(nextPanel.GetEditor().GetItems());
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.nextLink = new System.Windows.Forms.LinkLabel();
			this.separatorLabel = new System.Windows.Forms.Label();
			this.previousLink = new System.Windows.Forms.LinkLabel();
			this.titleLabel = new System.Windows.Forms.Label();
			this.editor = new FieldEditor();
			this.SuspendLayout();
			// 
			// nextLink
			// 
			this.nextLink.Location = new System.Drawing.Point(232, 0);
			this.nextLink.Name = StringTable.BXs();
			this.nextLink.Size = new System.Drawing.Size(80, 24);
			this.nextLink.TabIndex = 12;
			this.nextLink.TabStop = true;
			this.nextLink.Tag = StringTable.Bpa();
			this.nextLink.Text = StringTable.BXh();
			this.nextLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.nextLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnNextLinkClicked);
			// 
			// separatorLabel
			// 
			this.separatorLabel.Location = new System.Drawing.Point(208, 0);
			this.separatorLabel.Name = StringTable.BXT();
			this.separatorLabel.Size = new System.Drawing.Size(24, 24);
			this.separatorLabel.TabIndex = 11;
			this.separatorLabel.Text = StringTable.BXt();
			this.separatorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// previousLink
			// 
			this.previousLink.Location = new System.Drawing.Point(128, 0);
			this.previousLink.Name = StringTable.BXU();
			this.previousLink.Size = new System.Drawing.Size(80, 24);
			this.previousLink.TabIndex = 10;
			this.previousLink.TabStop = true;
			this.previousLink.Tag = StringTable.aGo();
			this.previousLink.Text = StringTable.BXH();
			this.previousLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.previousLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnPreviousLinkClicked);
			// 
			// titleLabel
			// 
			this.titleLabel.Location = new System.Drawing.Point(0, 0);
			this.titleLabel.Name = StringTable.BXu();
			this.titleLabel.Size = new System.Drawing.Size(128, 24);
			this.titleLabel.TabIndex = 9;
			this.titleLabel.Text = StringTable.BXV();
			this.titleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// editor
			// 
			this.editor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.editor.AutoScroll = true;
			this.editor.AutoScrollMinSize = new System.Drawing.Size(212, 80);
			this.editor.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte) (204)));
			this.editor.SetReadOnly(false);
			this.editor.Location = new System.Drawing.Point(0, 24);
			this.editor.Name = StringTable.BXv();
			this.editor.Size = new System.Drawing.Size(314, 80);
			this.editor.TabIndex = 8;
			// 
			// LinkedFieldPanel
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(320, 112);
			this.Controls.Add(this.nextLink);
			this.Controls.Add(this.separatorLabel);
			this.Controls.Add(this.previousLink);
			this.Controls.Add(this.titleLabel);
			this.Controls.Add(this.editor);
			this.Name = StringTable.BXW();
			this.Size = new System.Drawing.Size(320, 112);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Hides the whole header row and moves the editor from Y=24 up to the top, shrinking the
		/// scroll minimum to 274 by 80.
		/// </summary>
		public void HideNavigation()
		{
			this.AutoScrollMinSize = new System.Drawing.Size(274, 80);
			titleLabel.Visible = false;
			separatorLabel.Visible = false;
			previousLink.Visible = false;
			nextLink.Visible = false;

			int newXPos = 0;

			this.editor.Location = new System.Drawing.Point(newXPos, 0);
		}

		/// <summary>
		/// Set only through SetPreviousLink and SetNextLink.
		/// </summary>
		private LinkedFieldPanel previousPanel, nextPanel;
	}

	/// <summary>
	/// Binder tree filled by reflection. Call Setup, which binds, validates and hooks in that
	/// order; the later steps cast the fields without null checks, so binding and validation must
	/// come first.
	/// </summary>
	public class FieldBinder
	{
		private const string TextBoxPrefix = "txt", ComboBoxPrefix = "cb";

		/// <summary>
		/// Only fields whose type is exactly TextBox or ComboBox are copied; subclasses are ignored
		/// here. Other field types are skipped.
		/// </summary>
		public static void BindFields(object target, System.Windows.Forms.Control source, System.Reflection.FieldInfo[] fields)
		{
			foreach (System.Reflection.FieldInfo field in fields)
			{
				if (typeof(System.Windows.Forms.TextBox) == field.FieldType)
				{
					CopyTextBox(target, source, field);
				}
				else if (typeof(System.Windows.Forms.ComboBox) == field.FieldType)
				{
					CopyComboBox(target, source, field);
				}
			}
		}

		/// <summary>
		/// Copies the control reference held in the source field into the target field, so both
		/// refer to the same control.
		/// </summary>
		private static void CopyValue(object target, System.Windows.Forms.Control source, System.Reflection.FieldInfo sourceField, System.Reflection.FieldInfo targetField)
		{
			object value = sourceField.GetValue(source);
			targetField.SetValue(target, value);
		}

		private static System.Reflection.FieldInfo FindTextBoxField(object target, string name)
		{
			return FindField(target, typeof(System.Windows.Forms.TextBox), name);
		}

		private static System.Reflection.FieldInfo FindComboBoxField(object target, string name)
		{
			return FindField(target, typeof(System.Windows.Forms.ComboBox), name);
		}

		/// <summary>
		/// Matches a public field of the target on exact type and exact name; returns null when
		/// none matches.
		/// </summary>
		private static System.Reflection.FieldInfo FindField(object target, System.Type type, string name)
		{
			foreach (System.Reflection.FieldInfo field in target.GetType().GetFields())
			{
				if (type == field.FieldType && name == field.Name)
				{
					return field;
				}
			}
			return null;
		}

		/// <summary>
		/// Tries the same name first. Failing that, and only if the name starts with the prefix
		/// string, it strips the prefix and retries. A field named prefix+"Name" can therefore fill
		/// a target field called "Name".
		/// </summary>
		private static void CopyTextBox(object target, System.Windows.Forms.Control source, System.Reflection.FieldInfo sourceField)
		{
			string name = sourceField.Name;

			System.Reflection.FieldInfo targetField = FindTextBoxField(target, name);
			if (null != targetField)
			{
				CopyValue(target, source, sourceField, targetField);
				return;
			}
			// If neither name matches, the field is silently left unbound.
			if (name.StartsWith(StringTable.nC()))
			{
				targetField = FindTextBoxField(target, name.Substring(StringTable.nC().Length));
				if (null != targetField)
				{
					CopyValue(target, source, sourceField, targetField);
				}
			}
		}

		/// <summary>
		/// Same two-step name match as CopyTextBox, but with its own prefix string and ComboBox
		/// fields.
		/// </summary>
		private static void CopyComboBox(object target, System.Windows.Forms.Control source, System.Reflection.FieldInfo sourceField)
		{
			string name = sourceField.Name;

			System.Reflection.FieldInfo targetField = FindComboBoxField(target, name);
			if (null != targetField)
			{
				CopyValue(target, source, sourceField, targetField);
				return;
			}
			if (name.StartsWith(StringTable.BXw()))
			{
				targetField = FindComboBoxField(target, name.Substring(StringTable.BXw().Length));

				if (null != targetField)
				{
					CopyValue(target, source, sourceField, targetField);
				}
			}
		}

		public static void BindControl(object target, System.Windows.Forms.Control control)
		{
			System.Reflection.FieldInfo[] fields = control.GetType().GetFields();
			BindFields(target, control, fields);
		}

		/// <summary>
		/// Binds this binder from the control's public fields, then repeats the binding against the
		/// same control for every non-null public child binder field, so nested binders find their
		/// controls too.
		/// </summary>
		public virtual void BindRecursively(System.Windows.Forms.Control control)
		{
			BindControl(this, control);

			foreach (System.Reflection.FieldInfo field in this.GetType().GetFields())
			{
				if (typeof(FieldBinder).IsAssignableFrom(field.FieldType))
				{
					FieldBinder child = field.GetValue(this) as FieldBinder;

					if (child != null)
					{
						child.BindRecursively(control);
					}
				}
			}
		}

		private bool ReportMissingField(System.Reflection.FieldInfo field)
		{
			log.ErrorFormat(StringTable.BXX(), field.Name);
			return false;
		}

		/// <summary>
		/// Returns false at the first problem, depth first. A null child binder fails without
		/// logging; a null TextBox or ComboBox field is logged by name. Unlike binding, this check
		/// uses IsAssignableFrom, so subclass-typed fields are checked too.
		/// </summary>
		public virtual bool ValidateFields()
		{
			foreach (System.Reflection.FieldInfo field in this.GetType().GetFields())
			{
				if (typeof(FieldBinder).IsAssignableFrom(field.FieldType))
				{
					FieldBinder child = field.GetValue(this) as FieldBinder;

					// A missing child binder counts as invalid.
					if (child == null || !child.ValidateFields())
					{
						return false;
					}
				}
				else if (typeof(System.Windows.Forms.TextBox).IsAssignableFrom(field.FieldType))
				{
					object textBox = field.GetValue(this);

					if (textBox == null)
					{
						return this.ReportMissingField(field);
					}
				}
				else if (typeof(System.Windows.Forms.ComboBox).IsAssignableFrom(field.FieldType))
				{
					object comboBox = field.GetValue(this);

					if (comboBox == null)
					{
						return this.ReportMissingField(field);
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Subscribes OnValueChanged to each TextBox's TextChanged and each ComboBox's
		/// SelectedIndexChanged. Each child binder is hooked first and then forwards to this
		/// binder, so a change anywhere in the tree reaches the top with its original sender.
		/// </summary>
		public virtual void HookEvents()
		{
			foreach (System.Reflection.FieldInfo field in this.GetType().GetFields())
			{
				if (typeof(FieldBinder).IsAssignableFrom(field.FieldType))
				{
					FieldBinder child = field.GetValue(this) as FieldBinder;

					child.HookEvents();
					child.AddValueChanged(new System.EventHandler(this.OnValueChanged));
				}
				else if (typeof(System.Windows.Forms.TextBox).IsAssignableFrom(field.FieldType))
				{
					((System.Windows.Forms.TextBox) field.GetValue(this)).TextChanged += new System.EventHandler(this.OnValueChanged);
				}
				else if (typeof(System.Windows.Forms.ComboBox).IsAssignableFrom(field.FieldType))
				{
					((System.Windows.Forms.ComboBox) field.GetValue(this)).SelectedIndexChanged += new System.EventHandler(this.OnValueChanged);
				}
			}
		}

		/// <summary>
		/// The order is required: fields must be bound before they can be checked, and HookEvents
		/// would throw on an unbound field.
		/// </summary>
		public void Setup(System.Windows.Forms.Control control)
		{
			this.BindRecursively(control);

			// Throws instead of returning, so a binder with any unbound control is never hooked.
			this.EnsureValid();

			this.HookEvents();
		}

		private void EnsureValid()
		{
			if (!this.ValidateFields())
			{
				throw new System.Exception(StringTable.BXx());
			}
		}

		/// <summary>
		/// Recurses into child binders; text boxes become read-only, while combo boxes are
		/// disabled, since ComboBox has no ReadOnly flag. Every field must already be bound.
		/// </summary>
		public void SetReadOnly(bool readOnly)
		{
			foreach (System.Reflection.FieldInfo field in this.GetType().GetFields())
			{
				if (typeof(FieldBinder).IsAssignableFrom(field.FieldType))
				{
					((FieldBinder) field.GetValue(this)).SetReadOnly(readOnly);
				}
				else if (typeof(System.Windows.Forms.TextBox).IsAssignableFrom(field.FieldType))
				{
					((System.Windows.Forms.TextBox) field.GetValue(this)).ReadOnly = readOnly;
				}
				else if (typeof(System.Windows.Forms.ComboBox).IsAssignableFrom(field.FieldType))
				{
					((System.Windows.Forms.ComboBox) field.GetValue(this)).Enabled = !readOnly;
				}
			}
		}

		/// <summary>
		/// Combined delegate of subscribers, changed only through AddValueChanged and
		/// RemoveValueChanged.
		/// </summary>
		private System.EventHandler valueChanged;

		/// <summary>
		/// Lock-free add: combine with the delegate read last and publish only if the field still
		/// holds it; otherwise retry with the newer value, so concurrent adds are not lost.
		/// </summary>
		public void AddValueChanged(System.EventHandler handler)
		{
			System.EventHandler current = this.valueChanged;
			System.EventHandler previous;

			do
			{
				previous = current;
				System.EventHandler combined = (System.EventHandler) System.Delegate.Combine(previous, handler);
				current = System.Threading.Interlocked.CompareExchange(ref this.valueChanged, combined, previous);
			} while (current != previous);
		}

		/// <summary>
		/// The same compare-and-swap loop as AddValueChanged, but removing the handler; removing a
		/// handler that was never added leaves the delegate unchanged.
		/// </summary>
		public void RemoveValueChanged(System.EventHandler handler)
		{
			System.EventHandler current = this.valueChanged;
			System.EventHandler previous;
			do
			{
				previous = current;
				System.EventHandler remaining = (System.EventHandler) System.Delegate.Remove(previous, handler);
				current = System.Threading.Interlocked.CompareExchange(ref this.valueChanged, remaining, previous);
			} while (current != previous);
		}

		/// <summary>
		/// Raises valueChanged with the original sender and arguments; nothing happens when no
		/// handler is subscribed.
		/// </summary>
		private void OnValueChanged(object sender, System.EventArgs e)
		{
			if (valueChanged != null)
			{
				valueChanged(sender, e);
			}
		}

		public FieldBinder()
		{
		}

		/// <summary>
		/// Shared log4net logger used by ReportMissingField.
		/// </summary>
		private static log4net.ILog log = log4net.LogManager.GetLogger(typeof (FieldBinder));
	}
}
