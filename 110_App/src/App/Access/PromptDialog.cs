/*
 * Shows a dialog that places a candidate's left and key values, both read-only, beside an editable
 * right value, and writes the right value back to the candidate on OK. The constructor builds a
 * fixed layout and records it as a baseline. It then swaps three placeholder text boxes for
 * editors supplied by the candidate, fills them, and grows the form by twice the gap between an
 * editor's own size and a placeholder's. HandleResize spreads every later size change over the
 * columns, measured against that baseline. Two links copy the key or left text into the right
 * editor, and reading, writing and locking text only act on editors that are TextBox controls.
 */
using System;

using App.Resources;

namespace App.Access
{
	public class PromptDialog : System.Windows.Forms.Form
	{
		public System.Windows.Forms.Button OkButton;
		protected System.Windows.Forms.Button DismissButton;
		private System.Windows.Forms.TextBox keyTextBox;
		private System.Windows.Forms.Label keyLabel;
		private System.Windows.Forms.Label leftLabel;
		private System.Windows.Forms.TextBox leftTextBox;
		private System.Windows.Forms.LinkLabel copyKeyLink;
		private System.Windows.Forms.LinkLabel copyLeftLink;
		private System.Windows.Forms.Label rightLabel;
		private System.Windows.Forms.TextBox rightTextBox;
		private System.Windows.Forms.Label headerLabel;
		private System.Windows.Forms.GroupBox separatorBox;
		protected System.ComponentModel.Container components;
		/// <summary>
		/// Y position of both copy links in the designer layout; HandleResize offsets it by half
		/// the height change.
		/// </summary>
		private int linkTop;
		/// <summary>
		/// Controls from the candidate that take the places of the three placeholder text boxes;
		/// they stay null until the constructor's ReplaceWithEditor calls.
		/// </summary>
		private System.Windows.Forms.Control leftEditor;
		private System.Windows.Forms.Control keyEditor;
		private System.Windows.Forms.Control rightEditor;
		/// <summary>
		/// Source of the displayed values, and receiver of the edited right value when OK is
		/// clicked.
		/// </summary>
		private Candidate candidate;
		/// <summary>
		/// Asks the candidate for an editor control, gives it the placeholder's size, tab index and
		/// location, and puts it into Controls in place of the placeholder. The placeholder is only
		/// removed from the form, so its field still reports its size and location to later reads.
		/// </summary>
		private System.Windows.Forms.Control ReplaceWithEditor(Candidate source, System.Windows.Forms.TextBox placeholder)
		{
			System.Windows.Forms.Control editor = source.GetControl();
			// Keeps the editor's size from before it is fitted to the placeholder; each call
			// overwrites it, so after the constructor's three calls it holds the right editor's
			// own size.
			editorSize = editor.Size;
			editor.Size = placeholder.Size;
			editor.TabIndex = placeholder.TabIndex;
			editor.Location = placeholder.Location;
			Controls.Add((System.Windows.Forms.Control)editor);
			Controls.Remove((System.Windows.Forms.Control)placeholder);
			return editor;
		}
		/// <summary>
		/// Sets text only when the editor is a TextBox; any other control is left unchanged.
		/// </summary>
		private void SetEditorText(System.Windows.Forms.Control editor, string text)
		{
			if (editor is System.Windows.Forms.TextBox textBox)
			{
				textBox.Text = text;
			}
		}
		/// <summary>
		/// Locks only TextBox editors; other control types stay as the candidate supplied them.
		/// </summary>
		private void MakeReadOnly(System.Windows.Forms.Control editor)
		{
			if (editor is System.Windows.Forms.TextBox textBox)
			{
				textBox.ReadOnly = true;
			}
		}
		/// <summary>
		/// Returns the TextBox text, or the StringTable.ao() value for any other control, so copies
		/// and OK never read a non-text editor directly.
		/// </summary>
		private string GetEditorText(System.Windows.Forms.Control editor)
		{
			if (editor is System.Windows.Forms.TextBox textBox)
			{
				return textBox.Text;
			}
			return StringTable.ao();
		}

		/// <summary>
		/// Layout baseline taken in the constructor before the editors are swapped in; HandleResize
		/// measures each resize against these values, and a zero form size means no baseline has
		/// been taken yet.
		/// </summary>
		private System.Drawing.Size initialFormSize = new System.Drawing.Size(0, 0);
		private System.Drawing.Size initialValueSize = new System.Drawing.Size(0, 0);
		private System.Drawing.Point initialLeftLocation = new System.Drawing.Point(0, 0);
		private System.Drawing.Size initialRightSize = new System.Drawing.Size(0, 0);
		private System.Drawing.Point initialRightLocation = new System.Drawing.Point(0, 0);
		private System.Drawing.Point initialRightLabelLocation = new System.Drawing.Point(0, 0);
		/// <summary>
		/// Natural size of the last editor passed to ReplaceWithEditor, used once to grow the form.
		/// </summary>
		private System.Drawing.Size editorSize = new System.Drawing.Size(0, 0);

		/// <summary>
		/// Order matters here: the components must exist before their texts are set, the baseline
		/// must be read from the designer layout before the placeholders are replaced, and the
		/// editors must exist before the final Size assignment, which raises Resize when the size
		/// changes and lets HandleResize lay them out.
		/// </summary>
		public PromptDialog(Candidate source)
		{
			candidate = source;

			InitializeComponents();

			string itemText = source.ItemText();
			string itemName = source.ItemName();

			// When the item name equals the StringTable.ao() value, the header uses the
			// one-argument format with the item text only; otherwise the format receives both the
			// name and the text.
			headerLabel.Text = itemName == StringTable.ao() ? string.Format(StringTable.BVR(), itemText) : string.Format(StringTable.BVq(), itemName, itemText);
			keyLabel.Text = StringTable.BVo();
			leftLabel.Text = StringTable.BVO();
			rightLabel.Text = StringTable.BVP();
			// Both link captions are formatted with a down-arrow character, pointing at the right
			// value field below the links.
			copyLeftLink.Text = string.Format(StringTable.BVr(), '↓');
			copyKeyLink.Text = string.Format(StringTable.BVS(), '↓');

			// Read after InitializeComponents but before the swap, so these values describe the
			// designer layout.
			initialFormSize = Size;
			initialValueSize = leftTextBox.Size;
			initialRightSize = rightTextBox.Size;

			initialLeftLocation = leftTextBox.Location;
			initialRightLocation = rightTextBox.Location;
			linkTop = copyLeftLink.Location.Y;
			initialRightLabelLocation = rightLabel.Location;

			// Swapped in left, key, right order, which leaves the right editor's natural size in
			// editorSize.
			leftEditor = ReplaceWithEditor(source, leftTextBox);
			keyEditor = ReplaceWithEditor(source, keyTextBox);
			rightEditor = ReplaceWithEditor(source, rightTextBox);

			SetEditorText(leftEditor, source.LeftValue());
			SetEditorText(keyEditor, source.KeyValue());
			SetEditorText(rightEditor, source.RightValue());

			// The right editor stays editable because its text is the only value written back on
			// OK.
			MakeReadOnly(leftEditor);
			MakeReadOnly(keyEditor);

			// Grows each dimension by twice the difference between the editor's natural size and
			// the placeholder, which still reads 196x20; an editor of 296x24, for example, adds
			// 200 to the width and 8 to the height.
			Size = new System.Drawing.Size(initialFormSize.Width + (editorSize.Width - leftTextBox.Size.Width) * 2,
				initialFormSize.Height + (editorSize.Height - leftTextBox.Size.Height) * 2);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		protected void InitializeComponents()
		{
			// Supplies the form icon, looked up by a StringTable key.
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PromptDialog));

			OkButton = new System.Windows.Forms.Button();
			DismissButton = new System.Windows.Forms.Button();
			keyTextBox = new System.Windows.Forms.TextBox();
			keyLabel = new System.Windows.Forms.Label();
			leftLabel = new System.Windows.Forms.Label();
			leftTextBox = new System.Windows.Forms.TextBox();
			copyKeyLink = new System.Windows.Forms.LinkLabel();
			copyLeftLink = new System.Windows.Forms.LinkLabel();
			rightLabel = new System.Windows.Forms.Label();
			rightTextBox = new System.Windows.Forms.TextBox();
			headerLabel = new System.Windows.Forms.Label();
			separatorBox = new System.Windows.Forms.GroupBox();
			SuspendLayout();
			// 
			// OkButton
			// 
			OkButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			// Besides running OnOkClick, the OK result ends the dialog; DismissButton's Cancel
			// result ends it without writing the right value back.
			OkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			OkButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			OkButton.Location = new System.Drawing.Point(268, 168);
			OkButton.Name = StringTable.CachedString864();
			OkButton.Size = new System.Drawing.Size(96, 24);
			OkButton.TabIndex = 5;
			OkButton.Text = StringTable.BVs();
			OkButton.Click += new System.EventHandler(OnOkClick);
			// 
			// DismissButton
			// 
			DismissButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			DismissButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			DismissButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			DismissButton.Location = new System.Drawing.Point(372, 168);
			DismissButton.Name = StringTable.bV();
			DismissButton.Size = new System.Drawing.Size(96, 24);
			DismissButton.TabIndex = 6;
			DismissButton.Text = StringTable.CachedString792();
			// 
			// keyTextBox
			// 
			keyTextBox.Location = new System.Drawing.Point(44, 60);
			keyTextBox.Name = StringTable.BVT();
			keyTextBox.Size = new System.Drawing.Size(196, 20);
			keyTextBox.TabIndex = 7;
			keyTextBox.Text = StringTable.BVm();
			// 
			// keyLabel
			// 
			keyLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			keyLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			keyLabel.Location = new System.Drawing.Point(24, 40);
			keyLabel.Name = StringTable.BVt();
			keyLabel.Size = new System.Drawing.Size(216, 16);
			keyLabel.TabIndex = 8;
			keyLabel.Text = StringTable.BVU();
			// 
			// leftLabel
			// 
			leftLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			leftLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			leftLabel.Location = new System.Drawing.Point(252, 40);
			leftLabel.Name = StringTable.BVu();
			leftLabel.Size = new System.Drawing.Size(216, 16);
			leftLabel.TabIndex = 9;
			leftLabel.Text = StringTable.BVV();
			// 
			// leftTextBox
			// 
			leftTextBox.Location = new System.Drawing.Point(272, 60);
			leftTextBox.Name = StringTable.BVv();
			leftTextBox.Size = new System.Drawing.Size(196, 20);
			leftTextBox.TabIndex = 10;
			leftTextBox.Text = StringTable.Bdc();
			// 
			// copyKeyLink
			// 
			copyKeyLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
			copyKeyLink.Font = new System.Drawing.Font(StringTable.RL(), 9.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			copyKeyLink.Location = new System.Drawing.Point(44, 84);
			copyKeyLink.Name = StringTable.BVW();
			copyKeyLink.Size = new System.Drawing.Size(196, 16);
			copyKeyLink.TabIndex = 11;
			copyKeyLink.TabStop = true;
			copyKeyLink.Text = StringTable.BVw();
			copyKeyLink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			copyKeyLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(OnCopyKeyClick);
			// 
			// copyLeftLink
			// 
			copyLeftLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
			copyLeftLink.Font = new System.Drawing.Font(StringTable.RL(), 9.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			copyLeftLink.Location = new System.Drawing.Point(272, 84);
			copyLeftLink.Name = StringTable.BVX();
			copyLeftLink.Size = new System.Drawing.Size(196, 16);
			copyLeftLink.TabIndex = 12;
			copyLeftLink.TabStop = true;
			copyLeftLink.Text = StringTable.BVx();
			copyLeftLink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			copyLeftLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(OnCopyLeftClick);
			// 
			// rightLabel
			// 
			rightLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			rightLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			rightLabel.Location = new System.Drawing.Point(24, 108);
			rightLabel.Name = StringTable.BVY();
			rightLabel.Size = new System.Drawing.Size(444, 16);
			rightLabel.TabIndex = 13;
			rightLabel.Text = StringTable.BVy();
			// 
			// rightTextBox
			// 
			rightTextBox.Location = new System.Drawing.Point(44, 128);
			rightTextBox.Name = StringTable.BVZ();
			rightTextBox.Size = new System.Drawing.Size(424, 20);
			rightTextBox.TabIndex = 14;
			rightTextBox.Text = StringTable.BVN();
			// 
			// headerLabel
			// 
			headerLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			headerLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			headerLabel.Location = new System.Drawing.Point(12, 12);
			headerLabel.Name = StringTable.BVz();
			headerLabel.Size = new System.Drawing.Size(456, 16);
			headerLabel.TabIndex = 15;
			headerLabel.Text = StringTable.BvA();
			// 
			// separatorBox
			// 
			separatorBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			separatorBox.Location = new System.Drawing.Point(0, 156);
			separatorBox.Name = StringTable.Bva();
			separatorBox.Size = new System.Drawing.Size(484, 4);
			separatorBox.TabIndex = 16;
			separatorBox.TabStop = false;
			separatorBox.Text = StringTable.Bva();
			// 
			// PromptDialog
			// 
			AcceptButton = OkButton;
			AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			CancelButton = DismissButton;
			ClientSize = new System.Drawing.Size(484, 205);
			Controls.Add(separatorBox);
			Controls.Add(headerLabel);
			Controls.Add(rightTextBox);
			Controls.Add(leftTextBox);
			Controls.Add(keyTextBox);
			Controls.Add(rightLabel);
			Controls.Add(copyLeftLink);
			Controls.Add(copyKeyLink);
			Controls.Add(leftLabel);
			Controls.Add(keyLabel);
			Controls.Add(DismissButton);
			Controls.Add(OkButton);
			Icon = (System.Drawing.Icon)resources.GetObject(StringTable.Nz());
			MinimumSize = new System.Drawing.Size(492, 232);
			Name = StringTable.BvB();
			ShowInTaskbar = false;
			SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			Text = StringTable.Bvb();
			// Subscribed after the designer sizes are set; HandleResize still checks that the
			// constructor has taken the baseline.
			Resize += new System.EventHandler(HandleResize);
			ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Copies the right editor's text into the candidate; the left and key values are never
		/// written back.
		/// </summary>
		protected void OnOkClick(object sender, System.EventArgs e)
		{
			candidate.SetRightValue(GetEditorText(rightEditor));
		}

		/// <summary>
		/// Each top column takes half the width change, while the right editor spans both columns
		/// and takes the whole width change. The top editors and the right editor each take half
		/// the height change, and the rows below the top editors move down by that half.
		/// </summary>
		private void HandleResize(object sender, System.EventArgs e)
		{
			// A zero baseline means the constructor has not reached the capture step, and the
			// editors may not exist yet.
			if (initialFormSize.Width != 0 && initialFormSize.Height != 0)
			{
				// Positive when the form is smaller than the baseline, negative when it is larger.
				// Growing by 40x20 gives (-40,-20), so each top editor grows by 20x10 and the left
				// column moves right by 20. Integer division truncates toward zero, so an odd
				// change of 41 splits as 20.
				var shrink = initialFormSize - Size;
				var valueSize = new System.Drawing.Size(initialValueSize.Width - shrink.Width / 2, initialValueSize.Height - shrink.Height / 2);
				leftEditor.Size = valueSize;
				keyEditor.Size = valueSize;
				// The links match the new editor width but keep their height.
				copyLeftLink.Size = copyKeyLink.Size = new System.Drawing.Size(valueSize.Width, copyLeftLink.Size.Height);

				var leftLocation = new System.Drawing.Point(initialLeftLocation.X - shrink.Width / 2, initialLeftLocation.Y);
				// The label and the link shift by the left editor's move, measured from its
				// current location, so these lines must run before leftEditor.Location is updated
				// below.
				leftLabel.Location = new System.Drawing.Point(leftLabel.Location.X + leftLocation.X - leftEditor.Location.X, leftLabel.Location.Y);
				copyLeftLink.Location = new System.Drawing.Point(copyLeftLink.Location.X + leftLocation.X - leftEditor.Location.X, linkTop - shrink.Height / 2);
				// The key column keeps its X; only the link row's Y follows half the height
				// change.
				copyKeyLink.Location = new System.Drawing.Point(copyKeyLink.Location.X, linkTop - shrink.Height / 2);
				leftEditor.Location = leftLocation;

				// With the 40x20 growth example, the right editor becomes 40 wider and 10 taller
				// and, like its label, moves down by 10.
				rightEditor.Size = new System.Drawing.Size(initialRightSize.Width - shrink.Width, initialRightSize.Height - shrink.Height / 2);
				rightEditor.Location = new System.Drawing.Point(rightEditor.Location.X, initialRightLocation.Y - shrink.Height / 2);

				rightLabel.Location = new System.Drawing.Point(rightLabel.Location.X, initialRightLabelLocation.Y - shrink.Height / 2);
			}
		}

		/// <summary>
		/// Overwrites the right editor with the key text; Cancel still discards this because only
		/// OK writes back.
		/// </summary>
		private void OnCopyKeyClick(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			SetEditorText(rightEditor, GetEditorText(keyEditor));
		}

		/// <summary>
		/// Works like the key link, but takes the left value as the source.
		/// </summary>
		private void OnCopyLeftClick(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			SetEditorText(rightEditor, GetEditorText(leftEditor));
		}
	}
}
