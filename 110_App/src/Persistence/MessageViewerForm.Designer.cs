using System.Windows.Forms;

namespace Persistence
{
    partial class MessageViewerForm
    {
        /// <summary>
        ///  Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.TabPage tabPageBody;
        private System.Windows.Forms.TextBox textBoxBody;
        private System.Windows.Forms.TextBox textBoxRevision;
        private System.Windows.Forms.TabPage tabPageProperties;
        private System.Windows.Forms.Label labelRevision;
        private System.Windows.Forms.TextBox tbType;
        private System.Windows.Forms.Label labelType;
        private System.Windows.Forms.TextBox textBoxCDBId;
        private System.Windows.Forms.Label labelId;
        private System.Windows.Forms.DateTimePicker dateTimeBoxPublishdate;
        private System.Windows.Forms.Label labelPublishdate;
        private System.Windows.Forms.Button btnOpenBrowser;
        private System.Windows.Forms.TextBox tbUrl;
        private System.Windows.Forms.Label lbUrl;
        private System.Windows.Forms.TabPage tabPageBrowser;
        private System.Windows.Forms.TabControl tcMain;
        private GARTARO.WebView2Adapter.UCWebView2Container Ucwebview;

        #region Windows Form Designer generated code

        /// <summary>
        ///  Required method for Designer support - do not modify
        ///  the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.okButton = new System.Windows.Forms.Button();
            this.tabPageBody = new System.Windows.Forms.TabPage();
            this.textBoxBody = new System.Windows.Forms.TextBox();
            this.textBoxRevision = new System.Windows.Forms.TextBox();
            this.tabPageProperties = new System.Windows.Forms.TabPage();
            this.labelRevision = new System.Windows.Forms.Label();
            this.tbType = new System.Windows.Forms.TextBox();
            this.labelType = new System.Windows.Forms.Label();
            this.textBoxCDBId = new System.Windows.Forms.TextBox();
            this.labelId = new System.Windows.Forms.Label();
            this.dateTimeBoxPublishdate = new System.Windows.Forms.DateTimePicker();
            this.labelPublishdate = new System.Windows.Forms.Label();
            this.btnOpenBrowser = new System.Windows.Forms.Button();
            this.tbUrl = new System.Windows.Forms.TextBox();
            this.lbUrl = new System.Windows.Forms.Label();
            this.tabPageBrowser = new System.Windows.Forms.TabPage();
            this.tcMain = new System.Windows.Forms.TabControl();
            this.Ucwebview = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.tabPageBody.SuspendLayout();
            this.tabPageProperties.SuspendLayout();
            this.tabPageBrowser.SuspendLayout();
            this.tcMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // okButton
            // 
            this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.okButton.Location = new System.Drawing.Point(697, 529);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 3;
            this.okButton.Text = "Закрыть";
            this.okButton.UseVisualStyleBackColor = true;
            // 
            // tabPageBody
            // 
            this.tabPageBody.Controls.Add(this.textBoxBody);
            this.tabPageBody.Location = new System.Drawing.Point(4, 22);
            this.tabPageBody.Name = "tabPageBody";
            this.tabPageBody.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageBody.Size = new System.Drawing.Size(752, 486);
            this.tabPageBody.TabIndex = 2;
            this.tabPageBody.Text = "Свойства сообщения";
            this.tabPageBody.UseVisualStyleBackColor = true;
            // 
            // textBoxBody
            // 
            this.textBoxBody.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxBody.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.textBoxBody.Location = new System.Drawing.Point(6, 6);
            this.textBoxBody.Multiline = true;
            this.textBoxBody.Name = "textBoxBody";
            this.textBoxBody.ReadOnly = true;
            this.textBoxBody.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxBody.Size = new System.Drawing.Size(740, 500);
            this.textBoxBody.TabIndex = 0;
            this.textBoxBody.WordWrap = false;
            // 
            // textBoxRevision
            // 
            this.textBoxRevision.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxRevision.Location = new System.Drawing.Point(646, 26);
            this.textBoxRevision.Name = "textBoxRevision";
            this.textBoxRevision.ReadOnly = true;
            this.textBoxRevision.Size = new System.Drawing.Size(100, 20);
            this.textBoxRevision.TabIndex = 7;
            // 
            // tabPageProperties
            // 
            this.tabPageProperties.Controls.Add(this.textBoxRevision);
            this.tabPageProperties.Controls.Add(this.labelRevision);
            this.tabPageProperties.Controls.Add(this.tbType);
            this.tabPageProperties.Controls.Add(this.labelType);
            this.tabPageProperties.Controls.Add(this.textBoxCDBId);
            this.tabPageProperties.Controls.Add(this.labelId);
            this.tabPageProperties.Controls.Add(this.dateTimeBoxPublishdate);
            this.tabPageProperties.Controls.Add(this.labelPublishdate);
            this.tabPageProperties.Location = new System.Drawing.Point(4, 22);
            this.tabPageProperties.Name = "tabPageProperties";
            this.tabPageProperties.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageProperties.Size = new System.Drawing.Size(752, 486);
            this.tabPageProperties.TabIndex = 1;
            this.tabPageProperties.Text = "Содержимое сообщения";
            this.tabPageProperties.UseVisualStyleBackColor = true;
            // 
            // labelRevision
            // 
            this.labelRevision.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.labelRevision.AutoSize = true;
            this.labelRevision.Location = new System.Drawing.Point(553, 29);
            this.labelRevision.Name = "labelRevision";
            this.labelRevision.Size = new System.Drawing.Size(87, 13);
            this.labelRevision.TabIndex = 6;
            this.labelRevision.Text = "Номер ревизии:";
            // 
            // tbType
            // 
            this.tbType.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbType.Location = new System.Drawing.Point(10, 52);
            this.tbType.Multiline = true;
            this.tbType.Name = "tbType";
            this.tbType.ReadOnly = true;
            this.tbType.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tbType.Size = new System.Drawing.Size(736, 454);
            this.tbType.TabIndex = 5;
            // 
            // labelType
            // 
            this.labelType.AutoSize = true;
            this.labelType.Location = new System.Drawing.Point(6, 29);
            this.labelType.Name = "labelType";
            this.labelType.Size = new System.Drawing.Size(104, 13);
            this.labelType.TabIndex = 4;
            this.labelType.Text = "Тип сообщения ЕФРСБ:";
            // 
            // textBoxCDBId
            // 
            this.textBoxCDBId.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxCDBId.Location = new System.Drawing.Point(409, 3);
            this.textBoxCDBId.Name = "textBoxCDBId";
            this.textBoxCDBId.ReadOnly = true;
            this.textBoxCDBId.Size = new System.Drawing.Size(337, 20);
            this.textBoxCDBId.TabIndex = 3;
            // 
            // labelId
            // 
            this.labelId.AutoSize = true;
            this.labelId.Location = new System.Drawing.Point(313, 6);
            this.labelId.Name = "labelId";
            this.labelId.Size = new System.Drawing.Size(90, 13);
            this.labelId.TabIndex = 2;
            this.labelId.Text = "Таин. сообщения:";
            // 
            // dateTimeBoxPublishdate
            // 
            this.dateTimeBoxPublishdate.Location = new System.Drawing.Point(107, 3);
            this.dateTimeBoxPublishdate.Name = "dateTimeBoxPublishdate";
            this.dateTimeBoxPublishdate.Size = new System.Drawing.Size(200, 20);
            this.dateTimeBoxPublishdate.TabIndex = 1;
            // 
            // labelPublishdate
            // 
            this.labelPublishdate.AutoSize = true;
            this.labelPublishdate.Location = new System.Drawing.Point(6, 6);
            this.labelPublishdate.Name = "labelPublishdate";
            this.labelPublishdate.Size = new System.Drawing.Size(95, 13);
            this.labelPublishdate.TabIndex = 0;
            this.labelPublishdate.Text = "Дата публикации:";
            // 
            // btnOpenBrowser
            // 
            this.btnOpenBrowser.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOpenBrowser.Location = new System.Drawing.Point(604, 6);
            this.btnOpenBrowser.Name = "btnOpenBrowser";
            this.btnOpenBrowser.Size = new System.Drawing.Size(142, 23);
            this.btnOpenBrowser.TabIndex = 3;
            this.btnOpenBrowser.Text = "Открыть в браузере";
            this.btnOpenBrowser.UseVisualStyleBackColor = true;
            this.btnOpenBrowser.Click += new System.EventHandler(this.OpenBrowserButton_Click);
            // 
            // tbUrl
            // 
            this.tbUrl.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tbUrl.Location = new System.Drawing.Point(53, 8);
            this.tbUrl.Name = "tbUrl";
            this.tbUrl.ReadOnly = true;
            this.tbUrl.Size = new System.Drawing.Size(545, 20);
            this.tbUrl.TabIndex = 2;
            // 
            // lbUrl
            // 
            this.lbUrl.AutoSize = true;
            this.lbUrl.Location = new System.Drawing.Point(6, 11);
            this.lbUrl.Name = "lbUrl";
            this.lbUrl.Size = new System.Drawing.Size(41, 13);
            this.lbUrl.TabIndex = 1;
            this.lbUrl.Text = "Адрес:";
            // 
            // tabPageBrowser
            // 
            this.tabPageBrowser.Controls.Add(this.Ucwebview);
            this.tabPageBrowser.Controls.Add(this.btnOpenBrowser);
            this.tabPageBrowser.Controls.Add(this.tbUrl);
            this.tabPageBrowser.Controls.Add(this.lbUrl);
            this.tabPageBrowser.Location = new System.Drawing.Point(4, 22);
            this.tabPageBrowser.Name = "tabPageBrowser";
            this.tabPageBrowser.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageBrowser.Size = new System.Drawing.Size(752, 486);
            this.tabPageBrowser.TabIndex = 0;
            this.tabPageBrowser.Text = "Просмотр в браузере";
            this.tabPageBrowser.UseVisualStyleBackColor = true;
            // 
            // tcMain
            // 
            this.tcMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tcMain.Controls.Add(this.tabPageBrowser);
            this.tcMain.Controls.Add(this.tabPageProperties);
            this.tcMain.Controls.Add(this.tabPageBody);
            this.tcMain.Location = new System.Drawing.Point(12, 11);
            this.tcMain.Name = "tcMain";
            this.tcMain.SelectedIndex = 0;
            this.tcMain.Size = new System.Drawing.Size(760, 512);
            this.tcMain.TabIndex = 2;
            // 
            // Ucwebview
            // 
            this.Ucwebview.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Ucwebview.IsAvailableBrowserWarnMessages = false;
            this.Ucwebview.IsAvailableConsoleMessages = true;
            this.Ucwebview.IsAvailableRuntimeErrorMessages = true;
            this.Ucwebview.IsWebBrowserContextMenuAvailable = false;
            this.Ucwebview.Location = new System.Drawing.Point(3, 34);
            this.Ucwebview.Name = "Ucwebview";
            this.Ucwebview.Size = new System.Drawing.Size(749, 449);
            this.Ucwebview.TabIndex = 4;
            this.Ucwebview.UserAgent = "Chrome/96.0.4664.45";
            // 
            // MessageDescr
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 562);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.tcMain);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(640, 480);
            this.Name = "MessageDescr";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Предпросмотр сообщения";
            this.tabPageBody.ResumeLayout(false);
            this.tabPageBody.PerformLayout();
            this.tabPageProperties.ResumeLayout(false);
            this.tabPageProperties.PerformLayout();
            this.tabPageBrowser.ResumeLayout(false);
            this.tabPageBrowser.PerformLayout();
            this.tcMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
