using System;
using System.Windows.Forms;
using App.Bridge;
using App.Resources;

namespace App.Browser
{
    /// <summary>
    /// Диалог настроек экспозиции
    /// </summary>
    public class ExposureSettingsForm : Form, IExposureNotifier
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label captionLabel;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.WebBrowser webBrowser;

        /// <summary>
        /// These settings are read by the page through ExposureSettingsBridge.GetSettingsJson.
        /// </summary>
        public gartaro.datamart.Exposure_settings settings = new gartaro.datamart.Exposure_settings();
        /// <summary>
        /// Holds the working copy of the recipients. It is replaced wholesale by the page's JSON
        /// when the dialog closes.
        /// </summary>
        internal gartaro.datamart.ExposureRecipients recipients = new gartaro.datamart.ExposureRecipients();


        public ExposureSettingsForm()
        {
            InitializeComponent();
            // Bottom and Right are added to the designer's anchor so the browser grows along with
            // the dialog.
            webBrowser.Anchor |= AnchorStyles.Bottom | AnchorStyles.Right;
        }


        private void ExposureSettingsForm_Load(object sender, EventArgs e)
        {
            // The bridge is exposed to the page's script so that it can read the settings and
            // recipients.
            gartaro.datamart.StaticHtmlControl.Start(webBrowser, StringTable.dTh(), new ExposureSettingsBridge(this));
        }

        /// <summary>
        /// Copies into this form's own instance, so edits in the dialog do not reach the caller
        /// until SaveRecipients is called.
        /// </summary>
        public void LoadRecipients(gartaro.datamart.ExposureRecipients source)
        {
            gartaro.datamart.ExposureRecipients.CopyFromTo(source, recipients);
        }

        public void SaveRecipients(gartaro.datamart.ExposureRecipients target)
        {
            gartaro.datamart.ExposureRecipients.CopyFromTo(recipients, target);
        }

        void IExposureNotifier.Notify(gartaro.datamart.ExposureRecipients source)
        {
            LoadRecipients(source);
        }

        void IExposureNotifier.NotifyBatch(gartaro.datamart.ExposureRecipients target)
        {
            SaveRecipients(target);
        }

        /// <summary>
        /// Runs for OK and for Cancel alike, so the recipients are reread from the page whichever
        /// button closed the dialog.
        /// </summary>
        private void ExposureSettingsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!e.Cancel)
            {
                // A null result from the script leaves the previous recipients in place.
                object result = webBrowser.Document.InvokeScript(StringTable.dTI());
                if (result != null)
                {
                    string json = result.ToString();
                    System.Web.Script.Serialization.JavaScriptSerializer serializer = new
                        System.Web.Script.Serialization.JavaScriptSerializer();
                    // Replaces the object, not its contents, so any reference taken to recipients
                    // before closing goes stale.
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
            captionLabel = new System.Windows.Forms.Label();
            cancelButton = new System.Windows.Forms.Button();
            okButton = new System.Windows.Forms.Button();
            webBrowser = new System.Windows.Forms.WebBrowser();
            SuspendLayout();
            // 
            // captionLabel
            // 
            captionLabel.AutoSize = true;
            captionLabel.Location = new System.Drawing.Point(12, 9);
            captionLabel.Name = StringTable.dTi();
            captionLabel.Size = new System.Drawing.Size(592, 13);
            captionLabel.TabIndex = 3;
            captionLabel.Text = StringTable.dTJ();
            // 
            // cancelButton
            // 
            cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            cancelButton.Location = new System.Drawing.Point(577, 278);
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
            okButton.Location = new System.Drawing.Point(496, 278);
            okButton.Name = StringTable.lH();
            okButton.Size = new System.Drawing.Size(75, 23);
            okButton.TabIndex = 8;
            okButton.Text = StringTable.Byw();
            okButton.UseVisualStyleBackColor = true;
            // 
            // webBrowser
            webBrowser.Location = new System.Drawing.Point(20, 32);
            webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            webBrowser.Name = StringTable.ByL();
            webBrowser.Size = new System.Drawing.Size(632, 240);
            webBrowser.TabIndex = 10;
            // 
            // ExposureSettingsForm
            AcceptButton = okButton;
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = cancelButton;
            ClientSize = new System.Drawing.Size(664, 311);
            Controls.Add(webBrowser);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Controls.Add(captionLabel);
            Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular,
                System.Drawing.GraphicsUnit.Point, (byte)204);
            MinimumSize = new System.Drawing.Size(680, 350);
            Name = StringTable.dTj();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = StringTable.dTK();
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ExposureSettingsForm_FormClosing);
            Load += new System.EventHandler(this.ExposureSettingsForm_Load);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
