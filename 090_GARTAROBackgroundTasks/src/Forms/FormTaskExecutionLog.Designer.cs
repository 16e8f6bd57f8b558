namespace GARTARO.BackgroundTasks.Forms
{
    partial class FormTaskExecutionLog
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.textTaskExecutionLog = new System.Windows.Forms.TextBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.pnlTaskExecutionLog = new System.Windows.Forms.Panel();
            this.btnSave = new System.Windows.Forms.Button();
            this.pnlTaskExecutionLog.SuspendLayout();
            this.SuspendLayout();
            // 
            // textTaskExecutionLog
            // 
            this.textTaskExecutionLog.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textTaskExecutionLog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textTaskExecutionLog.Location = new System.Drawing.Point(3, 3);
            this.textTaskExecutionLog.Multiline = true;
            this.textTaskExecutionLog.Name = "textTaskExecutionLog";
            this.textTaskExecutionLog.ReadOnly = true;
            this.textTaskExecutionLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.textTaskExecutionLog.Size = new System.Drawing.Size(602, 378);
            this.textTaskExecutionLog.TabIndex = 0;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(547, 415);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Закрыть";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // pnlTaskExecutionLog
            // 
            this.pnlTaskExecutionLog.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlTaskExecutionLog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlTaskExecutionLog.Controls.Add(this.textTaskExecutionLog);
            this.pnlTaskExecutionLog.Location = new System.Drawing.Point(12, 12);
            this.pnlTaskExecutionLog.Name = "pnlTaskExecutionLog";
            this.pnlTaskExecutionLog.Padding = new System.Windows.Forms.Padding(3);
            this.pnlTaskExecutionLog.Size = new System.Drawing.Size(610, 386);
            this.pnlTaskExecutionLog.TabIndex = 2;
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(12, 415);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(165, 23);
            this.btnSave.TabIndex = 3;
            this.btnSave.Text = "Копировать в буфер обмена";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // FormTaskExecutionLog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(634, 450);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.pnlTaskExecutionLog);
            this.Controls.Add(this.btnClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormTaskExecutionLog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Журнал выполнения по задаче";
            this.Load += new System.EventHandler(this.FormTaskExecutionLog_Load);
            this.pnlTaskExecutionLog.ResumeLayout(false);
            this.pnlTaskExecutionLog.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TextBox textTaskExecutionLog;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Panel pnlTaskExecutionLog;
        private System.Windows.Forms.Button btnSave;
    }
}
