namespace GARTARO.Data.CS.FA.Controls
{
    partial class UCResultsOfFA
    {
        /// <summary> Требуется переменная конструктора. </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> Освободить все используемые ресурсы.</summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private System.Windows.Forms.LinkLabel linkLabelResults;



        #region Код, автоматически созданный конструктором компонентов

        /// <summary> 
        /// Обязательный метод для поддержки конструктора - не изменяйте 
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.linkLabelResults = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // linkLabelResults
            // 
            this.linkLabelResults.AutoSize = true;
            this.linkLabelResults.Location = new System.Drawing.Point(0, 0);
            this.linkLabelResults.MaximumSize = new System.Drawing.Size(150, 0);
            this.linkLabelResults.Name = "linkLabelResults";
            this.linkLabelResults.Size = new System.Drawing.Size(143, 26);
            this.linkLabelResults.TabIndex = 0;
            this.linkLabelResults.TabStop = true;
            this.linkLabelResults.Text = "Выводы не сделаны! Кликните, чтобы указать ..";
            this.linkLabelResults.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.resultsLinkClicked);
            // 
            // ResultsOfFAUserControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.linkLabelResults);
            this.Name = "ResultsOfFAUserControl";
            this.Resize += new System.EventHandler(this.UCResultsOfFA_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
