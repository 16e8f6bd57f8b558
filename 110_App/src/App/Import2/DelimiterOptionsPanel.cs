/*
 * A user control that previews the first lines of a text file and collects the options for
 * splitting it into columns: delimiter, text qualifier, encoding, header row and a row count.
 * Callers set FilePath and then read or set the option properties, each of which maps onto a child
 * control built in InitializeComponent. The preview is filled by ReadFirstLines when the control
 * loads and again whenever the encoding selection changes, so FilePath should be set before the
 * control is shown. Leaving the delimiter group warns when no delimiter, or an empty custom one,
 * is chosen.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Security.Permissions;
using System.IO;
using System.Text;
using System.Windows.Forms;
using App.Import2;
namespace App.Import2
{
    /// <summary>
    /// Represents visual component for reading files.
    /// </summary>
    public class DelimiterOptionsPanel : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Path to the file being read.
        /// </summary>
        private string filePath;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.NumericUpDown numericUpDownCountString;
        private System.Windows.Forms.Label labelCountString;
        private System.Windows.Forms.Label labelEncoding;
        private System.Windows.Forms.ComboBox comboBoxEncoding;
        private  System.Windows.Forms.Label labelFirst10String;
        private  System.Windows.Forms.RichTextBox richTextBoxTextFile10Lines;
        private System.Windows.Forms.GroupBox groupBoxColumnSeparate;
        private System.Windows.Forms.TextBox additionalChar;
        private  System.Windows.Forms.CheckedListBox columnSeparateVariants;
        private System.Windows.Forms.CheckBox checkBoxFirstRecordRows;
        private  System.Windows.Forms.Label labelStringSeparate;
        /// <summary>
        /// Supplies TextQualifier from the first character of its selected item.
        /// </summary>
        private System.Windows.Forms.ComboBox comboBoxEOL;
        /// <summary>
        /// Gets or sets path to the file being read.
        /// </summary>
        public string FilePath
        {
            get { return filePath; }
            set { filePath = value; }
        }

        /// <summary>
        /// Gets or sets the text shown in the preview box.
        /// </summary>
        public string PreviewText
        {
            get { return richTextBoxTextFile10Lines.Text; }
            set { richTextBoxTextFile10Lines.Text = value; }
        }

        /// <summary>
        /// Gets max amount of string for separate columns names and values. If this amount less that actual the component read all string.
        /// </summary>
        public int MaxRows
        {
            get { return (int)numericUpDownCountString.Maximum; }
            set { numericUpDownCountString.Maximum = value; }
        }

        public int StartRow
        {
            get { return (int)numericUpDownCountString.Value; }
            set
            {
                // Values below Minimum (1, set in InitializeComponent) are raised to it, so 0 or
                // -3 becomes 1; values above Maximum are passed on, and NumericUpDown rejects them
                // with ArgumentOutOfRangeException.
                if (value < numericUpDownCountString.Minimum)
                    numericUpDownCountString.Value = numericUpDownCountString.Minimum;
                else
                    numericUpDownCountString.Value = value;
            }
        }

        public string EncodingName
        {
            // ReadFirstLines expects this text to begin with an integer code page followed by ':'.
            get { return comboBoxEncoding.SelectedItem.ToString(); }
            set
            {
                // Matching is a case-insensitive substring test and the loop does not stop at a
                // hit, so the last matching item is selected; with no match or a null value the
                // selection is unchanged.
                if (value != null)
                    for (int loc0 = 0; loc0 < comboBoxEncoding.Items.Count; loc0 += 1)
                    {
                        if (comboBoxEncoding.Items[loc0].ToString().ToLower().IndexOf(value.ToLower()) >= 0)
                        {
                            comboBoxEncoding.SelectedIndex = loc0;
                        }
                    }
            }
        }

        public char Delimiter
        {
            get
            {
                // loc0 ends at the first checked index, or at Items.Count (5) when nothing is
                // checked, which falls to the default branch.
                var loc0 = 0;
                for (; loc0 < columnSeparateVariants.Items.Count; loc0 += 1)
                {
                    if (columnSeparateVariants.GetItemChecked(loc0))
                        break;
                }
                // Items 0-3 map to tab, semicolon, comma and space, and item 4 takes the first
                // character of the custom box; nothing checked, or item 4 with an empty box, both
                // yield ','.
                switch (loc0)
                {
                    case 0: return '\t';
                    case 1: return ';';
                    case 2: return ',';
                    case 3: return ' ';
                    case 4: if (additionalChar.Text.Length > 0) return additionalChar.Text[0]; else break;
                    default: break;
                }
                return ',';
            }
            set
            {
                // Any other character goes into the custom box with option 4 checked, so setting
                // '|' and reading Delimiter back returns '|'.
                switch (value)
                {
                    case '\t': columnSeparateVariants.SetItemChecked(0, true); UncheckOthers(0); break;
                    case ';': columnSeparateVariants.SetItemChecked(1, true); UncheckOthers(1); break;
                    case ',': columnSeparateVariants.SetItemChecked(2, true); UncheckOthers(2); break;
                    case ' ': columnSeparateVariants.SetItemChecked(3, true); UncheckOthers(3); break;
                    default: additionalChar.Text = value.ToString(); columnSeparateVariants.SetItemChecked(4, true); UncheckOthers(4); break;
                }
            }
        }

        public char TextQualifier
        {
            get { return comboBoxEOL.SelectedItem.ToString()[0]; }
            set
            {
                for (var loc0 = 0; loc0 < comboBoxEOL.Items.Count; loc0 += 1)
                {
                    if (comboBoxEOL.Items[loc0].ToString().IndexOf(value) >= 0)
                    {
                        comboBoxEOL.SelectedIndex = loc0;
                    }
                }
            }
        }

        public bool FirstRowIsHeader
        {
            get { return checkBoxFirstRecordRows.Checked; }
            set { checkBoxFirstRecordRows.Checked = value; }
        }
        /// <summary>
        /// Get first lines of a file.
        /// </summary>
        /// <param name="encodingKey">Encoding of the file. Is used to convert bit stream</param>
        /// <returns>First lines of the file</returns>
        private string ReadFirstLines(string encodingKey)
        {
            // Any failure, such as an unset or missing path, a denied read or an encoding text
            // that does not start with an integer, gives an empty preview instead of an exception.
            try
            {
                var per_f2 = new FileIOPermission(FileIOPermissionAccess.Read, this.FilePath);
                per_f2.Demand();

                StringBuilder sb = new StringBuilder();
                int readNum = 20;
                Encoding enc = Encoding.GetEncoding(int.Parse(encodingKey.Split(new char[] { ':' })[0]));
                using (StreamReader sr = new StreamReader(this.FilePath, enc))
                {
                    // Reads at most 20 lines, stopping early at end of stream; each line is
                    // re-terminated with Environment.NewLine.
                    for (int i = 0; (i < readNum) && (!sr.EndOfStream); i += 1)
                        sb.Append(sr.ReadLine() + Environment.NewLine);
                }
                return sb.ToString();
            }
            catch
            {
                return string.Empty;
            }
        }
        /// <summary>
        /// Unchecks all delimiter variants except the given one.
        /// </summary>
        private void UncheckOthers(int aa)
        {
            for (int loc0 = 0; loc0 < columnSeparateVariants.Items.Count; loc0++)
            {
                if (aa != loc0)
                {
                    columnSeparateVariants.SetItemChecked(loc0, false);
                }
            }
        }

        public DelimiterOptionsPanel()
        {
            InitializeComponent();
            // Gives both drop-down lists a selection, so EncodingName and TextQualifier have a
            // SelectedItem to read.
            comboBoxEncoding.SelectedIndex = 0;
            comboBoxEOL.SelectedIndex = 0;
        }

        private void columnSeparateVariants_SelectedIndexChanged(object aa, System.EventArgs ab)
        {
            // Clears every option but the selected one, so at most one delimiter stays checked;
            // option 4 is the custom character.
            UncheckOthers(columnSeparateVariants.SelectedIndex);
            if (columnSeparateVariants.SelectedIndex == 4)
            {
                additionalChar.Focus();
            }
            else
            {
                additionalChar.Text = string.Empty;
            }
        }

        private void groupBoxColumnSeparate_Leave(object aa, System.EventArgs ab)
        {
            // loc0 is the first checked index, or Items.Count when none is, so the custom-text
            // check below runs only when option 4 is the first checked item.
            int loc0 = 0;
            for (; loc0 < columnSeparateVariants.Items.Count; loc0 += 1)
            {
                if (columnSeparateVariants.GetItemChecked(loc0))
                    break;
            }
            if (columnSeparateVariants.CheckedItems.Count == 0)
            {
                MessageBox.Show(DataTransfer.Resource.DataBrowserCheckedListEmpty, DataTransfer.Resource.SettingsMessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                groupBoxColumnSeparate.Focus();
            }
            if ((loc0 == 4) && (additionalChar.Text.Length == 0))
            {
                MessageBox.Show(DataTransfer.Resource.DataBrowserTextCheckedListEmpty, DataTransfer.Resource.SettingsMessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                additionalChar.Focus();
            }
        }

        private void FileViewer_Load(object aa, System.EventArgs ab)
        {
            // Also called by the encoding change handler with null arguments, which are not used.
            this.PreviewText = ReadFirstLines(EncodingName);
        }

        private void comboBoxEncoding_SelectedValueChanged(object aa, System.EventArgs ab)
        {
            FileViewer_Load(null, null);
        }

        protected override void Dispose(bool aa)
        {
            // aa is true for an explicit Dispose call; only then are the designer components
            // released.
            if (aa && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(aa);
        }
        /// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            numericUpDownCountString = new System.Windows.Forms.NumericUpDown();
            labelCountString = new System.Windows.Forms.Label();
            labelEncoding = new System.Windows.Forms.Label();
            comboBoxEncoding = new System.Windows.Forms.ComboBox();
            labelFirst10String = new System.Windows.Forms.Label();
            richTextBoxTextFile10Lines = new System.Windows.Forms.RichTextBox();
            groupBoxColumnSeparate = new System.Windows.Forms.GroupBox();
            additionalChar = new System.Windows.Forms.TextBox();
            columnSeparateVariants = new System.Windows.Forms.CheckedListBox();
            checkBoxFirstRecordRows = new System.Windows.Forms.CheckBox();
            labelStringSeparate = new System.Windows.Forms.Label();
            comboBoxEOL = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownCountString)).BeginInit();
            groupBoxColumnSeparate.SuspendLayout();
            this.SuspendLayout();
            // 
            // numericUpDownCountString
            // 
            numericUpDownCountString.Location = new System.Drawing.Point(157, 135);
            numericUpDownCountString.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            numericUpDownCountString.Name = "numericUpDownCountString";
            numericUpDownCountString.Size = new System.Drawing.Size(62, 20);
            numericUpDownCountString.TabIndex = 2;
            numericUpDownCountString.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // labelCountString
            // 
            labelCountString.AutoSize = true;
            labelCountString.Location = new System.Drawing.Point(9, 139);
            labelCountString.Name = "labelCountString";
            labelCountString.Size = new System.Drawing.Size(139, 13);
            labelCountString.TabIndex = 3;
            labelCountString.Text = DataTransfer.Resource.DataBrowserLabelCountString;
            // 
            // labelEncoding
            // 
            labelEncoding.AutoSize = true;
            labelEncoding.Location = new System.Drawing.Point(232, 94);
            labelEncoding.Name = "labelEncoding";
            labelEncoding.Size = new System.Drawing.Size(87, 13);
            labelEncoding.TabIndex = 4;
            labelEncoding.Text = DataTransfer.Resource.DataBrowserLabelEncoding;
            // 
            // comboBoxEncoding
            // 
            comboBoxEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            comboBoxEncoding.FormattingEnabled = true;
            comboBoxEncoding.Items.AddRange(new object[] {
            DataTransfer.Resource.DataBrowserItemsEncoding1,
            DataTransfer.Resource.DataBrowserItemsEncoding2,
            DataTransfer.Resource.DataBrowserItemsEncoding3,
            DataTransfer.Resource.DataBrowserItemsEncoding4,
            DataTransfer.Resource.DataBrowserItemsEncoding5,
            DataTransfer.Resource.DataBrowserItemsEncoding6,
            DataTransfer.Resource.DataBrowserItemsEncoding7});
            comboBoxEncoding.Location = new System.Drawing.Point(323, 90);
            comboBoxEncoding.Name = "comboBoxEncoding";
            comboBoxEncoding.Size = new System.Drawing.Size(149, 21);
            comboBoxEncoding.TabIndex = 5;
            comboBoxEncoding.SelectedValueChanged += new System.EventHandler(this.comboBoxEncoding_SelectedValueChanged);
            // 
            // labelFirst10String
            // 
            labelFirst10String.AutoSize = true;
            labelFirst10String.Location = new System.Drawing.Point(9, 167);
            labelFirst10String.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            labelFirst10String.Name = "labelFirst10String";
            labelFirst10String.Size = new System.Drawing.Size(187, 13);
            labelFirst10String.TabIndex = 6;
            labelFirst10String.Text = DataTransfer.Resource.DataBrowserLabelFirst10String;
            // 
            // richTextBoxTextFile10Lines
            // 
            richTextBoxTextFile10Lines.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            richTextBoxTextFile10Lines.Location = new System.Drawing.Point(13, 183);
            richTextBoxTextFile10Lines.Name = "richTextBoxTextFile10Lines";
            richTextBoxTextFile10Lines.ReadOnly = true;
            richTextBoxTextFile10Lines.Size = new System.Drawing.Size(492, 96);
            richTextBoxTextFile10Lines.TabIndex = 7;
            richTextBoxTextFile10Lines.Text = "";
            // 
            // groupBoxColumnSeparate
            // 
            groupBoxColumnSeparate.Controls.Add(this.additionalChar);
            groupBoxColumnSeparate.Controls.Add(this.columnSeparateVariants);
            groupBoxColumnSeparate.Location = new System.Drawing.Point(12, 13);
            groupBoxColumnSeparate.Name = "groupBoxColumnSeparate";
            groupBoxColumnSeparate.Size = new System.Drawing.Size(207, 104);
            groupBoxColumnSeparate.TabIndex = 8;
            groupBoxColumnSeparate.TabStop = false;
            groupBoxColumnSeparate.Text = DataTransfer.Resource.DataBrowserGroupBox;
            groupBoxColumnSeparate.Leave += new System.EventHandler(this.groupBoxColumnSeparate_Leave);
            // 
            // additionalChar
            // 
            additionalChar.Location = new System.Drawing.Point(114, 77);
            additionalChar.Name = "additionalChar";
            additionalChar.Size = new System.Drawing.Size(34, 20);
            additionalChar.TabIndex = 3;
            // 
            // columnSeparateVariants
            // 
            columnSeparateVariants.BackColor = System.Drawing.SystemColors.Control;
            columnSeparateVariants.BorderStyle = System.Windows.Forms.BorderStyle.None;
            columnSeparateVariants.CheckOnClick = true;
            columnSeparateVariants.FormattingEnabled = true;
            columnSeparateVariants.Items.AddRange(new object[] {
            DataTransfer.Resource.DataBrowserCheckedItem1,
            DataTransfer.Resource.DataBrowserCheckedItem2,
            DataTransfer.Resource.DataBrowserCheckedItem3,
            DataTransfer.Resource.DataBrowserCheckedItem4,
            DataTransfer.Resource.DataBrowserCheckedItem5});
            columnSeparateVariants.Location = new System.Drawing.Point(6, 19);
            columnSeparateVariants.Name = "columnSeparateVariants";
            columnSeparateVariants.Size = new System.Drawing.Size(99, 75);
            columnSeparateVariants.TabIndex = 2;
            columnSeparateVariants.SelectedIndexChanged += new System.EventHandler(this.columnSeparateVariants_SelectedIndexChanged);
            // 
            // checkBoxFirstRecordRows
            // 
            checkBoxFirstRecordRows.AutoSize = true;
            checkBoxFirstRecordRows.Location = new System.Drawing.Point(235, 20);
            checkBoxFirstRecordRows.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            checkBoxFirstRecordRows.Name = "checkBoxFirstRecordRows";
            checkBoxFirstRecordRows.Size = new System.Drawing.Size(269, 17);
            checkBoxFirstRecordRows.TabIndex = 11;
            checkBoxFirstRecordRows.Text = DataTransfer.Resource.DataBrowserChecBox;
            checkBoxFirstRecordRows.UseVisualStyleBackColor = true;
            // 
            // labelStringSeparate
            // 
            labelStringSeparate.AutoSize = true;
            labelStringSeparate.Location = new System.Drawing.Point(232, 56);
            labelStringSeparate.Name = "labelStringSeparate";
            labelStringSeparate.Size = new System.Drawing.Size(113, 13);
            labelStringSeparate.TabIndex = 10;
            labelStringSeparate.Text = DataTransfer.Resource.DataBrowserLabelSeparate;
            // 
            // comboBoxEOL
            // 
            comboBoxEOL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            comboBoxEOL.FormattingEnabled = true;
            comboBoxEOL.Items.AddRange(new object[] {
            DataTransfer.Resource.DataBrowserItemsCombolBox1,
            DataTransfer.Resource.DataBrowserItemsCombolBox2});
            comboBoxEOL.Location = new System.Drawing.Point(351, 52);
            comboBoxEOL.Name = "comboBoxEOL";
            comboBoxEOL.Size = new System.Drawing.Size(121, 21);
            comboBoxEOL.TabIndex = 9;
            // 
            // FileViewer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(checkBoxFirstRecordRows);
            this.Controls.Add(labelStringSeparate);
            this.Controls.Add(comboBoxEOL);
            this.Controls.Add(groupBoxColumnSeparate);
            this.Controls.Add(richTextBoxTextFile10Lines);
            this.Controls.Add(labelFirst10String);
            this.Controls.Add(comboBoxEncoding);
            this.Controls.Add(labelEncoding);
            this.Controls.Add(labelCountString);
            this.Controls.Add(numericUpDownCountString);
            this.Name = DataTransfer.Resource.DataBrowserName;
            this.Padding = new System.Windows.Forms.Padding(10);
            this.Size = new System.Drawing.Size(517, 293);
            this.Load += new System.EventHandler(this.FileViewer_Load);
            ((System.ComponentModel.ISupportInitialize)(numericUpDownCountString)).EndInit();
            groupBoxColumnSeparate.ResumeLayout(false);
            groupBoxColumnSeparate.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
