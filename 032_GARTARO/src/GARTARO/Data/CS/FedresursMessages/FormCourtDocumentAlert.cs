/*
 * Alert dialog for a court document missing from file storage, offering a link to the arbitration
 * site. The link opens the case page when a case number was supplied, otherwise the site's main
 * page, and then closes the dialog.
 */
namespace GARTARO.Data.CS.FedresursMessages
{
    using System;
    using System.Windows.Forms;

    public class FormCourtDocumentAlert : Form
    {
        private System.ComponentModel.IContainer components;
        private LinkLabel lnkOpenKadArbitr;
        private Button btnOK;
        private TableLayoutPanel tlpMain;
        private string _caseNumber;

        public FormCourtDocumentAlert()
        {
            InitializeComponent();
        }

        public FormCourtDocumentAlert(string caseNumber)
        {
            InitializeComponent();
            _caseNumber = caseNumber;
        }

        private void LnkOpenKadArbitr_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // A null or empty case number falls back to the general site page.
            if (!string.IsNullOrEmpty(_caseNumber))
            {
                OBVEVO.Interop.Arbitr.OpenPageOfActOnArbitr(_caseNumber);
            }
            else
            {
                OBVEVO.Interop.Arbitr.OpenArbitr();
            }
            // Both the link and the OK button end the dialog.
            this.Close();
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            this.Close();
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
        /// LinkArea starts at character 123 and spans 13 characters, the site name at the end of
        /// Text. If Text changes, the LinkArea start index must change with it.
        /// </summary>
        private void InitializeComponent()
        {
            this.lnkOpenKadArbitr = new LinkLabel();
            this.btnOK = new Button();
            this.tlpMain = new TableLayoutPanel();
            this.tlpMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // lnkOpenKadArbitr
            // 
            this.lnkOpenKadArbitr.Anchor = AnchorStyles.None;
            this.lnkOpenKadArbitr.AutoSize = true;
            this.lnkOpenKadArbitr.Font = new System.Drawing.Font(
                "Tahoma",
                8.25F,
                System.Drawing.FontStyle.Regular,
                System.Drawing.GraphicsUnit.Point,
                ((byte)(204)));
            this.lnkOpenKadArbitr.LinkArea = new LinkArea(123, 13);
            this.lnkOpenKadArbitr.Location = new System.Drawing.Point(29, 15);
            this.lnkOpenKadArbitr.Name = "lnkOpenKadArbitr";
            this.lnkOpenKadArbitr.Size = new System.Drawing.Size(317, 58);
            this.lnkOpenKadArbitr.TabIndex = 1;
            this.lnkOpenKadArbitr.TabStop = true;
            this.lnkOpenKadArbitr.Text =
                "В файловом хранилище нет такого документа.\r\nВозможно, он был удален, переимено" +
                "ван или перемещен.\r\n\r\nВы можете найти его на kad.arbitr.ru";
            this.lnkOpenKadArbitr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lnkOpenKadArbitr.UseCompatibleTextRendering = true;
            this.lnkOpenKadArbitr.LinkClicked += this.LnkOpenKadArbitr_LinkClicked;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = AnchorStyles.None;
            this.btnOK.Location = new System.Drawing.Point(150, 98);
            this.btnOK.Margin = new Padding(10);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += this.BtnOK_Click;
            // 
            // tlpMain
            // 
            this.tlpMain.AutoSize = true;
            this.tlpMain.ColumnCount = 1;
            this.tlpMain.ColumnStyles.Add(new ColumnStyle());
            this.tlpMain.Controls.Add(this.btnOK, 0, 1);
            this.tlpMain.Controls.Add(this.lnkOpenKadArbitr, 0, 0);
            this.tlpMain.Dock = DockStyle.Fill;
            this.tlpMain.Location = new System.Drawing.Point(0, 0);
            this.tlpMain.Name = "tlpMain";
            this.tlpMain.RowCount = 2;
            this.tlpMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tlpMain.RowStyles.Add(new RowStyle());
            this.tlpMain.Size = new System.Drawing.Size(376, 131);
            this.tlpMain.TabIndex = 3;
            // 
            // FormCourtDocumentAlert
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(376, 131);
            this.Controls.Add(this.tlpMain);
            this.Font = new System.Drawing.Font(
                "Tahoma",
                8.25F,
                System.Drawing.FontStyle.Regular,
                System.Drawing.GraphicsUnit.Point,
                ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormCourtDocumentAlert";
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Помощник арбитражного управляющего";
            this.tlpMain.ResumeLayout(false);
            this.tlpMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
