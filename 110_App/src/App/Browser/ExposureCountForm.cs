using System;
using System.Windows.Forms;
using App.Bridge;
using App.Resources;

namespace App.Browser
{
    /// <summary>
    /// Dialog for choosing who sees an item: everyone, or a counted set of selected professionals.
    /// </summary>
    public class ExposureCountForm : Form, IExposureNotifier
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label headerLabel;
        private System.Windows.Forms.RadioButton toAllRadioButton;
        private System.Windows.Forms.RadioButton toProRadioButton;
        private System.Windows.Forms.Label noteLabel;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Label countLabel;
        private System.Windows.Forms.WebBrowser webBrowser;

        public gartaro.datamart.Exposure_settings settings = new gartaro.datamart.Exposure_settings();
        internal gartaro.datamart.ExposureRecipients recipients = new gartaro.datamart.ExposureRecipients();
        private string titleFormat;
        private string title;
        private int count;

        public ExposureCountForm()
        {
            InitializeComponent();
            // Set before the page loads, so the page receives for_start as true.
            settings.for_start = true;
            // The designer caption is a format string, and {0} is filled by MigrateSection. It
            // must be saved before MigrateSection overwrites Text.
            titleFormat = Text;
            MigrateSection(StringTable.ao());
            // Starting with zero selected checks "to all".
            Count(0);
            UpdateRadioFonts();
            webBrowser.Anchor |= AnchorStyles.Bottom | AnchorStyles.Right;
        }

        private void ExposureCountForm_Load(object sender, EventArgs e)
        {
            WebBrowserHelper.NavigateLocal(webBrowser, StringTable.dTh(), new ScriptBridge3(this));
        }

        public string GetExposureRecipients()
        {
            return title;
        }

        public void MigrateSection(string value)
        {
            title = value;
            Text = string.Format(titleFormat, title);
        }

        /// <summary>
        /// Picks the Russian plural form. Examples: 1 and 21 give one; 2 to 4 and 22 give few; 5,
        /// 11 to 14 and 0 give many. Negative numbers yield negative remainders and fall through to
        /// many.
        /// </summary>
        private string SelectPluralForm(int number, string one, string few, string many)
        {
            if (number % 10 != 1 || number % 100 == 11)
            {
                if (number % 10 < 2 || number % 10 > 4 || ((number % 100 >= 10) && (number % 100 < 20)))
                {
                    return many;
                }

                return few;
            }

            return one;
        }

        public void Count(int value)
        {
            count = value;
            // The few and many forms passed here are the same string.
            string participants = SelectPluralForm(count, StringTable.dTk(), StringTable.dTL(), StringTable.dTL());
            string selected = SelectPluralForm(count, StringTable.CachedString984(), StringTable.CachedString985(), StringTable.CachedString986());
            countLabel.Text = string.Format(StringTable.dTl(), count, selected, participants);
            // The radio state follows the count: zero means everyone, otherwise the selected
            // professionals. This overrides any choice the user made.
            if (count == 0)
            {
                toProRadioButton.Checked = false;
                toAllRadioButton.Checked = true;
            }
            else
            {
                toProRadioButton.Checked = true;
                toAllRadioButton.Checked = false;
            }
        }

        /// <summary>
        /// True when "to all" is the checked option.
        /// </summary>
        public bool ReadLastSequence()
        {
            return toAllRadioButton.Checked;
        }

        private void toAllRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            UpdateRadioFonts();
        }

        private void toProRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            UpdateRadioFonts();
        }

        private void UpdateRadioFonts()
        {
            UpdateRadioFont(toProRadioButton);
            UpdateRadioFont(toAllRadioButton);
        }

        /// <summary>
        /// A new Font is built every time the checked state changes. Bold marks the chosen option.
        /// </summary>
        private void UpdateRadioFont(RadioButton radioButton)
        {
            radioButton.Font = new System.Drawing.Font(radioButton.Font, radioButton.Checked ? System.Drawing.FontStyle.Bold :
                System.Drawing.FontStyle.Regular);
        }

        public void LoadRecipients(gartaro.datamart.ExposureRecipients source)
        {
            gartaro.datamart.ExposureRecipients.CopyFrom(source, recipients);
        }

        public void SaveRecipients(gartaro.datamart.ExposureRecipients target)
        {
            gartaro.datamart.ExposureRecipients.CopyFrom(recipients, target);
        }

        void IExposureNotifier.Notify(gartaro.datamart.ExposureRecipients source)
        {
            LoadRecipients(source);
        }

        void IExposureNotifier.NotifyBatch(gartaro.datamart.ExposureRecipients target)
        {
            SaveRecipients(target);
        }

        private void ExposureCountForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!e.Cancel)
            {
                // Reads the page's recipients on close, whichever button was pressed. A null
                // result from the script keeps the current recipients.
                object result = webBrowser.Document.InvokeScript(StringTable.dTI());
                if (result != null)
                {
                    string json = result.ToString();
                    System.Web.Script.Serialization.JavaScriptSerializer serializer = new
                        System.Web.Script.Serialization.JavaScriptSerializer();
                    recipients = serializer.Deserialize<gartaro.datamart.ExposureRecipients>(json);
                }
            }
        }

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
            headerLabel = new System.Windows.Forms.Label();
            toAllRadioButton = new System.Windows.Forms.RadioButton();
            toProRadioButton = new System.Windows.Forms.RadioButton();
            noteLabel = new System.Windows.Forms.Label();
            cancelButton = new System.Windows.Forms.Button();
            okButton = new System.Windows.Forms.Button();
            countLabel = new System.Windows.Forms.Label();
            webBrowser = new System.Windows.Forms.WebBrowser();
            SuspendLayout();
            // 
            // headerLabel
            // 
            headerLabel.AutoSize = true;
            headerLabel.Location = new System.Drawing.Point(12, 9);
            headerLabel.Name = StringTable.dTM();
            headerLabel.Size = new System.Drawing.Size(482, 13);
            headerLabel.TabIndex = 0;
            headerLabel.Text = StringTable.dTm();
            // 
            // toAllRadioButton
            // 
            toAllRadioButton.AutoSize = true;
            toAllRadioButton.Checked = true;
            toAllRadioButton.Location = new System.Drawing.Point(24, 29);
            toAllRadioButton.Name = StringTable.dTN();
            toAllRadioButton.Size = new System.Drawing.Size(229, 17);
            toAllRadioButton.TabIndex = 1;
            toAllRadioButton.TabStop = true;
            toAllRadioButton.Text = StringTable.dTn();
            toAllRadioButton.UseVisualStyleBackColor = true;
            toAllRadioButton.CheckedChanged += new System.EventHandler(this.toAllRadioButton_CheckedChanged);
            // 
            // toProRadioButton
            // 
            toProRadioButton.AutoSize = true;
            toProRadioButton.Font = new System.Drawing.Font(StringTable.lX(), 8.25F, System.Drawing.FontStyle.Bold,
                System.Drawing.GraphicsUnit.Point, (byte)204);
            toProRadioButton.Location = new System.Drawing.Point(24, 52);
            toProRadioButton.Name = StringTable.dTO();
            toProRadioButton.Size = new System.Drawing.Size(468, 17);
            toProRadioButton.TabIndex = 2;
            toProRadioButton.Text = StringTable.dTo();
            toProRadioButton.UseVisualStyleBackColor = true;
            toProRadioButton.CheckedChanged += new System.EventHandler(this.toProRadioButton_CheckedChanged);
            // 
            // noteLabel
            // 
            noteLabel.AutoSize = true;
            noteLabel.Location = new System.Drawing.Point(12, 88);
            noteLabel.Name = StringTable.dTi();
            noteLabel.Size = new System.Drawing.Size(622, 13);
            noteLabel.TabIndex = 3;
            noteLabel.Text = StringTable.dTP();
            // 
            // cancelButton
            // 
            cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            cancelButton.Location = new System.Drawing.Point(559, 355);
            cancelButton.Name = StringTable.Bag();
            cancelButton.Size = new System.Drawing.Size(75, 23);
            cancelButton.TabIndex = 7;
            cancelButton.Text = StringTable.CachedString792();
            cancelButton.UseVisualStyleBackColor = true;
            // 
            // okButton
            // 
            okButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            okButton.Location = new System.Drawing.Point(478, 355);
            okButton.Name = StringTable.lH();
            okButton.Size = new System.Drawing.Size(75, 23);
            okButton.TabIndex = 8;
            okButton.Text = StringTable.Byw();
            okButton.UseVisualStyleBackColor = true;
            // 
            // countLabel
            // 
            countLabel.AutoSize = true;
            countLabel.Font = new System.Drawing.Font(StringTable.lX(), 8.25F, System.Drawing.FontStyle.Underline,
                System.Drawing.GraphicsUnit.Point, (byte)204);
            countLabel.Location = new System.Drawing.Point(493, 54);
            countLabel.Name = StringTable.dTp();
            countLabel.Size = new System.Drawing.Size(119, 13);
            countLabel.TabIndex = 9;
            countLabel.Text = StringTable.dTQ();
            // 
            // webBrowser
            webBrowser.Location = new System.Drawing.Point(20, 111);
            webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            webBrowser.Name = StringTable.ByL();
            webBrowser.Size = new System.Drawing.Size(614, 238);
            webBrowser.TabIndex = 10;
            // 
            // ExposureCountForm
            // 
            AcceptButton = okButton;
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new System.Drawing.Size(646, 388);
            Controls.Add(webBrowser);
            Controls.Add(countLabel);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Controls.Add(noteLabel);
            Controls.Add(toProRadioButton);
            Controls.Add(toAllRadioButton);
            Controls.Add(headerLabel);
            Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular,
                System.Drawing.GraphicsUnit.Point, (byte)204);
            MinimumSize = new System.Drawing.Size(662, 427);
            Name = StringTable.dTq();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = StringTable.dTR();
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ExposureCountForm_FormClosing);
            Load += new System.EventHandler(this.ExposureCountForm_Load);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
