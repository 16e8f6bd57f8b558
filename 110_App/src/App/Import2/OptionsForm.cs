/*
 * Dialog that edits import options through the csv_control panel. ApplyOptions copies a
 * ReaderOptions value and file path into the panel, and ReadOptions copies the edited values back.
 * The third button stops and then starts the owner given to SetOwner.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using App.Resources;

namespace App.Import2
{
    public class OptionsForm : Form
    {
        private IStartable owner;

        private IContainer components;

        private DelimiterOptionsPanel csv_control;

        private DelimiterOptionsPanel excel_file_control;

        private DelimiterOptionsPanel excel_url_control;

        private Button ok_button;

        private Button cancel_button;

        private Panel middle_panel;

        private Panel panel1;

        private Label caption_label;

        private Label sub_caption_label;

        private Button button1;

        public int PreviewRowCount => csv_control.MaxRows;

        public void SetPreviewRowCount(int value)
        {
            csv_control.MaxRows = value;
        }

        public OptionsForm()
        {
            InitializeComponent();
        }

        public void SetOwner(IStartable parent)
        {
            owner = parent;
        }

        /// <summary>
        /// RowCount maps to StartRow and CollapseDelimiters to FirstRowIsHeader; FixedWidth and
        /// Trimmed are not copied either way.
        /// </summary>
        public void ApplyOptions(ref ReaderOptions options, string file_name)
        {
            csv_control.StartRow = options.RowCount;
            csv_control.EncodingName = options.EncodingName;
            csv_control.FirstRowIsHeader = options.CollapseDelimiters;
            csv_control.Delimiter = options.Delimiter;
            csv_control.TextQualifier = options.Quote;
            csv_control.FilePath = file_name;
        }

        /// <summary>
        /// Needs ref because ReaderOptions is a struct, so the edited values reach the caller's
        /// variable.
        /// </summary>
        public void ReadOptions(ref ReaderOptions options)
        {
            options.RowCount = csv_control.StartRow;
            options.EncodingName = csv_control.EncodingName;
            options.Delimiter = csv_control.Delimiter;
            options.Quote = csv_control.TextQualifier;
            options.CollapseDelimiters = csv_control.FirstRowIsHeader;
        }

        /// <summary>
        /// SetOwner must have been called first, or owner is null.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            owner.Stop();
            owner.Start();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Panel defaults are a comma delimiter, a double-quote qualifier, start row 2 and 100
        /// preview rows; of the three panels, csv_control is the one added to the form.
        /// </summary>
        private void InitializeComponent()
        {
            ok_button = new System.Windows.Forms.Button();
            cancel_button = new System.Windows.Forms.Button();
            middle_panel = new System.Windows.Forms.Panel();
            panel1 = new System.Windows.Forms.Panel();
            sub_caption_label = new System.Windows.Forms.Label();
            caption_label = new System.Windows.Forms.Label();
            button1 = new System.Windows.Forms.Button();
            csv_control = new DelimiterOptionsPanel();
            excel_file_control = new DelimiterOptionsPanel();
            excel_url_control = new DelimiterOptionsPanel();
            middle_panel.SuspendLayout();
            panel1.SuspendLayout();
            SuspendLayout();
            ok_button.Anchor = System.Windows.Forms.AnchorStyles.Right;
            ok_button.DialogResult = System.Windows.Forms.DialogResult.OK;
            ok_button.Location = new System.Drawing.Point(263, 3);
            ok_button.Name = StringTable.BTQ();
            ok_button.Size = new System.Drawing.Size(75, 23);
            ok_button.TabIndex = 1;
            ok_button.Text = StringTable.CachedString865();
            ok_button.UseVisualStyleBackColor = true;
            cancel_button.Anchor = System.Windows.Forms.AnchorStyles.Right;
            cancel_button.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            cancel_button.Location = new System.Drawing.Point(344, 3);
            cancel_button.Name = StringTable.BTq();
            cancel_button.Size = new System.Drawing.Size(75, 23);
            cancel_button.TabIndex = 2;
            cancel_button.Text = StringTable.CachedString792();
            cancel_button.UseVisualStyleBackColor = true;
            middle_panel.Controls.Add(button1);
            middle_panel.Controls.Add(ok_button);
            middle_panel.Controls.Add(cancel_button);
            middle_panel.Dock = System.Windows.Forms.DockStyle.Bottom;
            middle_panel.Location = new System.Drawing.Point(0, 344);
            middle_panel.Name = StringTable.BTR();
            middle_panel.Size = new System.Drawing.Size(511, 33);
            middle_panel.TabIndex = 3;
            panel1.BackColor = System.Drawing.SystemColors.ButtonHighlight;
            panel1.Controls.Add(sub_caption_label);
            panel1.Controls.Add(caption_label);
            panel1.Dock = System.Windows.Forms.DockStyle.Top;
            panel1.Location = new System.Drawing.Point(0, 0);
            panel1.Name = StringTable.kI();
            panel1.Size = new System.Drawing.Size(511, 56);
            panel1.TabIndex = 4;
            sub_caption_label.AutoSize = true;
            sub_caption_label.Location = new System.Drawing.Point(47, 28);
            sub_caption_label.Margin = new System.Windows.Forms.Padding(3);
            sub_caption_label.Name = StringTable.CachedString938();
            sub_caption_label.Size = new System.Drawing.Size(436, 13);
            sub_caption_label.TabIndex = 1;
            sub_caption_label.Text = StringTable.BTr();
            caption_label.AutoSize = true;
            caption_label.Font = new System.Drawing.Font(StringTable.lX(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 204);
            caption_label.Location = new System.Drawing.Point(12, 9);
            caption_label.Margin = new System.Windows.Forms.Padding(3);
            caption_label.Name = StringTable.bT();
            caption_label.Size = new System.Drawing.Size(285, 13);
            caption_label.TabIndex = 0;
            caption_label.Text = StringTable.BTS();
            button1.Anchor = System.Windows.Forms.AnchorStyles.Right;
            button1.Location = new System.Drawing.Point(425, 3);
            button1.Name = StringTable.BTs();
            button1.Size = new System.Drawing.Size(75, 23);
            button1.TabIndex = 5;
            button1.Text = StringTable.Bax();
            button1.UseVisualStyleBackColor = true;
            button1.Click += new System.EventHandler(button1_Click);
            csv_control.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            csv_control.MaxRows = 100;
            csv_control.StartRow = 2;
            csv_control.Delimiter = ',';
            csv_control.EncodingName = StringTable.BTT();
            csv_control.FirstRowIsHeader = false;
            csv_control.TextQualifier = '"';
            csv_control.Location = new System.Drawing.Point(0, 53);
            csv_control.Name = StringTable.BTt();
            csv_control.Padding = new System.Windows.Forms.Padding(10);
            csv_control.PreviewText = StringTable.ao();
            csv_control.Size = new System.Drawing.Size(511, 289);
            csv_control.TabIndex = 0;
            excel_file_control.MaxRows = 100;
            excel_file_control.StartRow = 2;
            excel_file_control.Delimiter = ',';
            excel_file_control.EncodingName = StringTable.BTT();
            excel_file_control.FirstRowIsHeader = false;
            excel_file_control.TextQualifier = '"';
            excel_file_control.Location = new System.Drawing.Point(3, 3);
            excel_file_control.Name = StringTable.BTU();
            excel_file_control.Padding = new System.Windows.Forms.Padding(10);
            excel_file_control.PreviewText = StringTable.ao();
            excel_file_control.Size = new System.Drawing.Size(490, 326);
            excel_file_control.TabIndex = 0;
            excel_url_control.MaxRows = 100;
            excel_url_control.StartRow = 2;
            excel_url_control.Delimiter = ',';
            excel_url_control.EncodingName = StringTable.BTT();
            excel_url_control.FirstRowIsHeader = false;
            excel_url_control.TextQualifier = '"';
            excel_url_control.Location = new System.Drawing.Point(3, 3);
            excel_url_control.Name = StringTable.BTu();
            excel_url_control.Padding = new System.Windows.Forms.Padding(10);
            excel_url_control.PreviewText = StringTable.ao();
            excel_url_control.Size = new System.Drawing.Size(490, 326);
            excel_url_control.TabIndex = 0;
            base.AcceptButton = ok_button;
            base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            base.CancelButton = cancel_button;
            base.ClientSize = new System.Drawing.Size(511, 377);
            Controls.Add(panel1);
            Controls.Add(middle_panel);
            Controls.Add(csv_control);
            MinimizeBox = false;
            base.MinimumSize = new System.Drawing.Size(527, 414);
            Name = StringTable.BTV();
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = StringTable.BTv();
            middle_panel.ResumeLayout(false);
            panel1.ResumeLayout(false);
            panel1.PerformLayout();
            ResumeLayout(false);
        }
    }
}
