/*
 * Window that hosts the WebBrowser driven by ArbitrActionController, with a read-only text box
 * above it for messages. The constructor builds the controls and attaches the supplied handler to
 * DocumentCompleted. It clears the text box on each navigation and publishes the browser and box
 * as public fields for the controller to use.
 */
using System;
using System.Windows.Forms;

namespace Interop.Arbitr
{
    public class FormPostArbitrMessages : Form
    {
        public Interop.Arbitr.ArbitrActionController m_Controller;

        public WebBrowser m_browser;

        public TextBox m_infoBox;

        private Label loadingMessage_label;

        private TextBox infoBox;

        private WebBrowser Browser_;

        /// <summary>
        /// The handler is adapted through Invoke to the DocumentCompleted delegate type. m_browser
        /// and m_infoBox are assigned here, so the controller can use them as soon as the form
        /// exists. Script errors are suppressed until the controller turns that off.
        /// </summary>
        public FormPostArbitrMessages(Action<object, EventArgs> DocumentCompltHandlr)
        {
            this.components = null;
            InitializeComponents();
            Browser_.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(DocumentCompltHandlr.Invoke);
            Browser_.Navigating += new WebBrowserNavigatingEventHandler(this.webBrowser1_Navigating);
            this.m_infoBox = infoBox;
            this.Browser_.ScriptErrorsSuppressed = true;
            this.infoBox.ReadOnly = true;
            this.m_browser = Browser_;
        }

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Only clears the info box. The argument is ignored.
        /// </summary>
        public void ExecuteAction(object aAction)
        {
            infoBox.Text = "";
        }

        /// <summary>
        /// Clearing on Navigating means each new page starts with an empty message line.
        /// </summary>
        private void webBrowser1_Navigating(object sender, EventArgs e)
        {
            infoBox.Text = "";
        }

        public bool CheckUrl()
        {
            if (!string.IsNullOrEmpty(this.m_Controller.CurrentActionChain.CurrentAction.CheckUrl))
            {
                if (!String.Equals(this.m_Controller.CurrentActionChain.CurrentAction.CheckUrl, this.m_browser.Url.ToString()))
                {
                    return false;
                }
            }
            return true;
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The info box sits on top and the browser below it. Both are anchored on all four sides,
        /// so they resize with the window. The loading label starts hidden.
        /// </summary>
        private void InitializeComponents()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPostArbitrMessages));
            this.loadingMessage_label = new System.Windows.Forms.Label();
            this.infoBox = new System.Windows.Forms.TextBox();
            this.Browser_ = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // loadingMessage_label
            // 
            this.loadingMessage_label.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.loadingMessage_label.AutoSize = true;
            this.loadingMessage_label.BackColor = System.Drawing.Color.White;
            this.loadingMessage_label.Font = new System.Drawing.Font("Segoe UI", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.loadingMessage_label.Location = new System.Drawing.Point(326, 361);
            this.loadingMessage_label.Name = "loadingMessage_label";
            this.loadingMessage_label.Size = new System.Drawing.Size(391, 30);
            this.loadingMessage_label.TabIndex = 7;
            this.loadingMessage_label.Text = "Идет загрузка. Пожалуйста, подождите";
            this.loadingMessage_label.Visible = false;
            // 
            // infoBox
            // 
            this.infoBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.infoBox.Location = new System.Drawing.Point(12, 9);
            this.infoBox.Name = "infoBox";
            this.infoBox.Size = new System.Drawing.Size(1018, 20);
            this.infoBox.TabIndex = 10;
            // 
            // Browser_
            // 
            this.Browser_.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Browser_.Location = new System.Drawing.Point(12, 35);
            this.Browser_.MinimumSize = new System.Drawing.Size(20, 20);
            this.Browser_.Name = "Browser_";
            this.Browser_.Size = new System.Drawing.Size(1018, 706);
            this.Browser_.TabIndex = 11;
            // 
            // FormPostArbitrMessages
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.MediumSeaGreen;
            this.ClientSize = new System.Drawing.Size(1042, 753);
            this.Controls.Add(this.Browser_);
            this.Controls.Add(this.infoBox);
            this.Controls.Add(this.loadingMessage_label);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(1050, 780);
            this.Name = "BrowserForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Заполнение полей на сайтах данными из программы LORDATEC";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
