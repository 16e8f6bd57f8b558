using System.ComponentModel;
using System.Windows.Forms;

namespace GARTARO.FileStore.Forms
{
    partial class AddDocumentForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private GARTARO.WebView2Adapter.UCWebView2Container ucWebView2Container1;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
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
            this.ucWebView2Container1 = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2Container1
            // 
            this.ucWebView2Container1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2Container1.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container1.IsAvailableConsoleMessages = true;
            this.ucWebView2Container1.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container1.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2Container1.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container1.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container1.Name = "ucWebView2Container1";
            this.ucWebView2Container1.ObjectForScriptingName = "external";
            this.ucWebView2Container1.Size = new System.Drawing.Size(559, 209);
            this.ucWebView2Container1.TabIndex = 0;
            this.ucWebView2Container1.UserAgent = "";
            // 
            // AddDocumentForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(559, 209);
            this.Controls.Add(this.ucWebView2Container1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddDocumentForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Добавление документа";
            this.Load += new System.EventHandler(this.AddDocumentForm_Load);
            this.ResumeLayout(false);
        }

        #endregion

    }
}
