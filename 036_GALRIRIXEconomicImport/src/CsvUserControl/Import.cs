/*
 * A WinForms user control that collects CSV import options and shows the first lines of the file
 * as a preview. Its public properties read and write the child controls directly: a 1-based start
 * row, an encoding chosen by code page, a delimiter picked from a single-check list or typed in, a
 * quote character, and a flag for merging repeated delimiters. The preview is rebuilt when the
 * control loads and whenever the encoding selection changes, by reading up to 20 lines of the file
 * at PathToCsv with that encoding. PathToCsv must be set before Load for the preview to show
 * anything.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using System.IO;
using GALRIRIX.Economic.Import;
using System.ComponentModel;

namespace GALRIRIX.Economic.Import.CsvUserControl
{
	public class Import : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Holds the file path only; setting it does not refresh the preview, which is read again
		/// only on Load or on an encoding change.
		/// </summary>
		public string PathToCsv { get { return fileName; } set { fileName = value; } }
		public string Preview { get { return PreviewBox.Text; } set { PreviewBox.Text = value; } }
		public int BegginingMax { get { return (int)BeginningBox.Maximum; } set { BeginningBox.Maximum = (decimal)value; } }
		/// <summary>
		/// Start row, 1-based because the designer sets Minimum to 1. Values below Minimum, such as
		/// 0 or -5, are raised to Minimum. Callers must keep values at or below BegginingMax, since
		/// NumericUpDown.Value throws ArgumentOutOfRangeException for larger ones.
		/// </summary>
		public int Beginning { 
			get { return (int)BeginningBox.Value; } 
			set { 
				if (value < BeginningBox.Minimum) this.BeginningBox.Value = this.BeginningBox.Minimum;
				else this.BeginningBox.Value = (decimal)value; 
			} 
		}

		/// <summary>
		/// The getter returns the whole item text, e.g. "65001: UTF-8", which getPreview splits at
		/// ':' to get the code page; it relies on the constructor having selected an item. The
		/// setter matches a case-insensitive substring, so "utf-8" or "65001" selects "65001:
		/// UTF-8". When several items match, the last one wins: "Кириллица" ends on "10007:
		/// Кириллица (Mac)". A null value, or one that matches nothing, leaves the selection as it
		/// was.
		/// </summary>
		public string Encoding 
		{
			get { return EncodingBox.SelectedItem.ToString(); }
			set 
			{
				if (value != null) 
				{
					string v = value.ToLower();
					for (int i = 0; i < EncodingBox.Items.Count; i++) 
					{
						if (EncodingBox.Items[i].ToString().ToLower().IndexOf(v) >= 0)
						{
							EncodingBox.SelectedIndex = i;
						}
					}
				}
			}
		}
		public char Delimiter 
		{ 
			// Finds the first checked item, whose index maps to a character in the same order as
			// the list items. If nothing is checked, the loop ends at 5 and the result falls back
			// to ','. If "other" is checked but its box is empty, the result also falls back to
			// ','. With "other" checked and "|;" typed, only '|' is returned.
			get 
			{
				int i;
				for (i = 0; i < DelimiterBox.Items.Count; i++)
				{
					if (DelimiterBox.GetItemChecked(i)) break;
				}

				switch (i)
				{
					case 0: return '\t';
					case 1: return ';';
					case 2: return ',';
					case 3: return ' ';
					case 4: if (this.OtherDelimiter.Text.Length != 0) return OtherDelimiter.Text[0]; break;
				}
				return ',';
			}

			// Checks the matching item and unchecks the rest, so only one delimiter stays marked.
			// Any character outside the four fixed ones is written into the custom box, and item 4
			// is checked.
			set 
			{
				switch (value) 
				{
					case '\t': this.DelimiterBox.SetItemChecked(0, true); othersDeselect(0); break;
					case ';': this.DelimiterBox.SetItemChecked(1, true); othersDeselect(1); break;
					case ',': this.DelimiterBox.SetItemChecked(2, true); othersDeselect(2); break;
					case ' ': this.DelimiterBox.SetItemChecked(3, true); othersDeselect(3); break;
					default: 
						OtherDelimiter.Text = value.ToString(); this.DelimiterBox.SetItemChecked(4, true); othersDeselect(4); break;
				}
			}
		}

		/// <summary>
		/// The getter returns the first character of the selected item (the double or the single
		/// quote) and relies on the constructor's initial selection. The setter selects the last
		/// item that contains the character, and leaves the selection unchanged when none does.
		/// </summary>
		public char LimiterString {
			get { return EndStringBox.SelectedItem.ToString()[0]; }
			set 
			{
				for (int i = 0; i < EndStringBox.Items.Count; i++) 
				{
					if (EndStringBox.Items[i].ToString().IndexOf(value) >= 0) EndStringBox.SelectedIndex = i;
				}
			}
		}

		public bool FloodDelimiter
		{
			get { return FloodDelimiterBox.Checked; }
			set { FloodDelimiterBox.Checked = value; }
		}
		

		/// <summary>
		/// First demands read permission on the path. Then it parses the number before ':' as a
		/// code page, so "866: Кириллица (DOS)" gives 866. It reads at most 20 lines, ending each
		/// with "\n". Any failure (a null or missing path, denied permission, an unknown code page)
		/// is swallowed and yields an empty string, which simply clears the preview box.
		/// </summary>
		private string getPreview(string encoding)
		{
			try 
			{
				System.Security.Permissions.FileIOPermission p = 
					new System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Read, this.PathToCsv);
				p.Demand();

				StringBuilder sb = new StringBuilder();
				// Caps the preview at 20 lines, so a large file is never read in full here.
				int maxCounter = 20;
				System.Text.Encoding en = System.Text.Encoding.GetEncoding(int.Parse(encoding.Split(':')[0]));
				using (System.IO.StreamReader sr = new System.IO.StreamReader(this.PathToCsv, en)) 
				{
					while (maxCounter>0 && !sr.EndOfStream)
					{
						sb.Append(sr.ReadLine() + "\n");
						maxCounter--;
					}
				}
				return sb.ToString();
			} 
			catch 
			{
				return String.Empty;
			}
		}

		/// <summary>
		/// Unchecks every item except index j. With j = -1, which SelectedIndex returns when
		/// nothing is selected, all items are unchecked.
		/// </summary>
		private void othersDeselect(int j) {		
			for (int i = 0; i < DelimiterBox.Items.Count; i++) 
				if (j!=i) DelimiterBox.SetItemChecked(i, false);
		}
		/// <summary>
		/// Selecting the first encoding and quote entries ensures the Encoding and LimiterString
		/// getters find a selected item. Without it, SelectedItem would be null and they would
		/// throw.
		/// </summary>
		public Import()
		{
			InitializeComponents();

			EncodingBox.SelectedIndex = 0;
			EndStringBox.SelectedIndex = 0;
		}

		private void Import_Resize(object sender, System.EventArgs e)
		{
		}

		private void BeginningBox_ValueChanged(object sender, System.EventArgs e)
		{
		}

		private void OtherDelimiter_TextChanged(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Makes the checked list act like radio buttons: with CheckOnClick on, a click selects and
		/// checks an item, and every other item is cleared. Choosing "other" (index 4) moves focus
		/// to its text box. Any other choice empties that box, so no leftover custom character is
		/// kept.
		/// </summary>
		private void DelimiterBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			othersDeselect(this.DelimiterBox.SelectedIndex);

			if (this.DelimiterBox.SelectedIndex == 4) this.OtherDelimiter.Focus();
			else this.OtherDelimiter.Text = "";
		}

		/// <summary>
		/// Wired to the group's Leave event. It warns without blocking focus: once if nothing is
		/// checked, or once if "other" is checked with no character typed. Both warnings cannot
		/// fire together, because an empty list leaves i at 5.
		/// </summary>
		private void GroupDelimiterBox_Validating(object sender, System.EventArgs e)
		{
			int i;
			for (i = 0; i < DelimiterBox.Items.Count; i++) 
			{
				if (DelimiterBox.GetItemChecked(i)) break;
			}
			if (DelimiterBox.CheckedItems.Count == 0) {
				MessageBox.Show("Вы не выбрали символ-разделитель", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				GroupDelimiterBox.Focus();
			}
			if (i == 4 && OtherDelimiter.Text.Length == 0) {
				MessageBox.Show("Пожалуйста, введите ваш символ-разделитель", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				OtherDelimiter.Focus();
			}
		}

		/// <summary>
		/// Rebuilds the preview with the selected encoding; the encoding change handler also calls
		/// it directly with null arguments.
		/// </summary>
		private void Import_Load(object sender, System.EventArgs e)
		{
			this.Preview = getPreview(Encoding);			
		}

		private void EncodingBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Reloads the preview so the file is shown decoded with the newly chosen code page.
		/// </summary>
		private void EncodingBox_SelectedValueChanged(object sender, EventArgs e)
		{
			Import_Load(null, null);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
		private void InitializeComponents()
		{
			this.BeginningBox = new System.Windows.Forms.NumericUpDown();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.EncodingBox = new System.Windows.Forms.ComboBox();
			this.label6 = new System.Windows.Forms.Label();
			this.PreviewBox = new System.Windows.Forms.RichTextBox();
			this.GroupDelimiterBox = new System.Windows.Forms.GroupBox();
			this.OtherDelimiter = new System.Windows.Forms.TextBox();
			this.DelimiterBox = new System.Windows.Forms.CheckedListBox();
			this.FloodDelimiterBox = new System.Windows.Forms.CheckBox();
			this.label1 = new System.Windows.Forms.Label();
			this.EndStringBox = new System.Windows.Forms.ComboBox();
			((System.ComponentModel.ISupportInitialize)(this.BeginningBox)).BeginInit();
			this.GroupDelimiterBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// BeginningBox
			// 
			this.BeginningBox.Location = new System.Drawing.Point(157, 135);
			// Minimum and Value are both 1, so the start row can never go below the first line.
			this.BeginningBox.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.BeginningBox.Name = "BeginningBox";
			this.BeginningBox.Size = new System.Drawing.Size(62, 20);
			this.BeginningBox.TabIndex = 2;
			this.BeginningBox.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(9, 139);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(139, 13);
			this.label4.TabIndex = 3;
			this.label4.Text = "Начать импорт со строки:";
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(232, 94);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(87, 13);
			this.label5.TabIndex = 4;
			this.label5.Text = "Формат файла:";
			// 
			// EncodingBox
			// 
			this.EncodingBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.EncodingBox.FormattingEnabled = true;
			// Each item begins with a numeric code page followed by ':', and getPreview depends on
			// that prefix. Index 0 (1251) is the default the constructor selects.
			this.EncodingBox.Items.AddRange(new object[] {
            "1251: Кириллица (Windows)",
            "65001: UTF-8",
            "28595: Кириллица (ISO)",
            "20866: Кириллица (KOI8-R)",
            "866: Кириллица (DOS)",
            "855: OEM - кириллица",
            "10007: Кириллица (Mac)"});
			this.EncodingBox.Location = new System.Drawing.Point(323, 90);
			this.EncodingBox.Name = "EncodingBox";
			this.EncodingBox.Size = new System.Drawing.Size(149, 21);
			this.EncodingBox.TabIndex = 5;
			this.EncodingBox.SelectedValueChanged += new System.EventHandler(this.EncodingBox_SelectedValueChanged);
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(9, 167);
			this.label6.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(187, 13);
			this.label6.TabIndex = 6;
			this.label6.Text = "Предварительный просмотр файла";
			// 
			// PreviewBox
			// 
			this.PreviewBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.PreviewBox.Location = new System.Drawing.Point(13, 183);
			this.PreviewBox.Name = "PreviewBox";
			this.PreviewBox.ReadOnly = true;
			this.PreviewBox.Size = new System.Drawing.Size(492, 96);
			this.PreviewBox.TabIndex = 7;
			this.PreviewBox.Text = "";
			// 
			// GroupDelimiterBox
			// 
			this.GroupDelimiterBox.Controls.Add(this.OtherDelimiter);
			this.GroupDelimiterBox.Controls.Add(this.DelimiterBox);
			this.GroupDelimiterBox.Location = new System.Drawing.Point(12, 13);
			this.GroupDelimiterBox.Name = "GroupDelimiterBox";
			this.GroupDelimiterBox.Size = new System.Drawing.Size(207, 104);
			this.GroupDelimiterBox.TabIndex = 8;
			this.GroupDelimiterBox.TabStop = false;
			this.GroupDelimiterBox.Text = "Символом-разделителем является:";
			this.GroupDelimiterBox.Leave += new System.EventHandler(this.GroupDelimiterBox_Validating);
			// 
			// OtherDelimiter
			// 
			this.OtherDelimiter.Location = new System.Drawing.Point(114, 77);
			this.OtherDelimiter.Name = "OtherDelimiter";
			this.OtherDelimiter.Size = new System.Drawing.Size(34, 20);
			this.OtherDelimiter.TabIndex = 3;
			// 
			// DelimiterBox
			// 
			this.DelimiterBox.BackColor = System.Drawing.SystemColors.Control;
			this.DelimiterBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.DelimiterBox.CheckOnClick = true;
			this.DelimiterBox.FormattingEnabled = true;
			// The item order must match the index switches in Delimiter's getter and setter and
			// the index 4 checks in the handlers.
			this.DelimiterBox.Items.AddRange(new object[] {
            "знак табуляции",
            "точка с запятой",
            "запятая",
            "пробел",
            "другой:"});
			this.DelimiterBox.Location = new System.Drawing.Point(6, 19);
			this.DelimiterBox.Name = "DelimiterBox";
			this.DelimiterBox.Size = new System.Drawing.Size(99, 75);
			this.DelimiterBox.TabIndex = 2;
			this.DelimiterBox.SelectedIndexChanged += new System.EventHandler(this.DelimiterBox_SelectedIndexChanged);
			// 
			// FloodDelimiterBox
			// 
			this.FloodDelimiterBox.AutoSize = true;
			this.FloodDelimiterBox.Location = new System.Drawing.Point(235, 20);
			this.FloodDelimiterBox.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
			this.FloodDelimiterBox.Name = "FloodDelimiterBox";
			this.FloodDelimiterBox.Size = new System.Drawing.Size(269, 17);
			this.FloodDelimiterBox.TabIndex = 11;
			this.FloodDelimiterBox.Text = "Считать последовательные разделители одним";
			this.FloodDelimiterBox.UseVisualStyleBackColor = true;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(232, 56);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(113, 13);
			this.label1.TabIndex = 10;
			this.label1.Text = "Ограничитель строк:";
			// 
			// EndStringBox
			// 
			this.EndStringBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.EndStringBox.FormattingEnabled = true;
			// LimiterString returns the first character of each item. Index 0, the double quote,
			// is the default.
			this.EndStringBox.Items.AddRange(new object[] {
            "\"",
            "\'"});
			this.EndStringBox.Location = new System.Drawing.Point(351, 52);
			this.EndStringBox.Name = "EndStringBox";
			this.EndStringBox.Size = new System.Drawing.Size(121, 21);
			this.EndStringBox.TabIndex = 9;
			// 
			// Import
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.FloodDelimiterBox);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.EndStringBox);
			this.Controls.Add(this.GroupDelimiterBox);
			this.Controls.Add(this.PreviewBox);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.EncodingBox);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.BeginningBox);
			this.Name = "Import";
			this.Padding = new System.Windows.Forms.Padding(10);
			this.Size = new System.Drawing.Size(517, 293);
			this.Load += new System.EventHandler(this.Import_Load);
			((System.ComponentModel.ISupportInitialize)(this.BeginningBox)).EndInit();
			this.GroupDelimiterBox.ResumeLayout(false);
			this.GroupDelimiterBox.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region Instance fields
		/// <summary>
		/// Backing field for PathToCsv. It stays null until a caller sets it, and until then the
		/// preview stays empty.
		/// </summary>
		private string fileName;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private NumericUpDown BeginningBox;
		private Label label4;
		private Label label5;
		private ComboBox EncodingBox;
		private Label label6;
		private RichTextBox PreviewBox;
		private GroupBox GroupDelimiterBox;
		private TextBox OtherDelimiter;
		private CheckedListBox DelimiterBox;
		private CheckBox FloodDelimiterBox;
		private Label label1;
		private ComboBox EndStringBox;
		#endregion Instance fields
	}
}
