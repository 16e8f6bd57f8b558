/*
 * Shows a modal note dialog labelled with a number and keeps the typed text once OK is pressed.
 */
namespace App.Mail.Tracking
{
	using global::App.Resources;
	using System;
    using System.Windows.Forms;

    public partial class NoteDialog : Form
    {
        private string _alert;

        /// <summary>
        /// Returns null unless OK was clicked, because only the OK click handler copies the text
        /// box into _alert; Cancel leaves it unchanged.
        /// </summary>
        public string GetNote()
        {
            return _alert;
        }

        public NoteDialog(int rpss)
        {
            InitializeComponent();
            numberLabel.Text = rpss.ToString();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void btn_Apply_Click(object sender, EventArgs e)
        {
            _alert = txt_alert.Text;
        }

        private void InitializeComponent()
        {
            this.mainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.contentLayout = new System.Windows.Forms.TableLayoutPanel();
            this.lbl_Title = new System.Windows.Forms.Label();
            this.lbl_rpss = new System.Windows.Forms.Label();
            this.txt_alert = new System.Windows.Forms.RichTextBox();
            this.numberLabel = new System.Windows.Forms.Label();
            this.buttonLayoutPanel = new System.Windows.Forms.Panel();
            this.btn_cancel = new System.Windows.Forms.Button();
            this.okButton = new System.Windows.Forms.Button();
            this.mainLayout.SuspendLayout();
            this.contentLayout.SuspendLayout();
            this.buttonLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainLayout
            // 
            this.mainLayout.ColumnCount = 1;
            this.mainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.Controls.Add(this.contentLayout, 0, 0);
            this.mainLayout.Controls.Add(this.buttonLayoutPanel, 0, 1);
            this.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainLayout.Location = new System.Drawing.Point(0, 0);
            this.mainLayout.Name = StringTable.BHa();
            this.mainLayout.RowCount = 2;
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 85F));
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15F));
            this.mainLayout.Size = new System.Drawing.Size(524, 269);
            this.mainLayout.TabIndex = 1;
            // 
            // contentLayout
            // 
            this.contentLayout.ColumnCount = 2;
            this.contentLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30F));
            this.contentLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70F));
            this.contentLayout.Controls.Add(this.lbl_Title, 0, 0);
            this.contentLayout.Controls.Add(this.lbl_rpss, 0, 1);
            this.contentLayout.Controls.Add(this.txt_alert, 0, 2);
            this.contentLayout.Controls.Add(this.numberLabel, 1, 1);
            this.contentLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.contentLayout.Location = new System.Drawing.Point(3, 3);
            this.contentLayout.Name = StringTable.nD();
            this.contentLayout.RowCount = 3;
            this.contentLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15F));
            this.contentLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15F));
            this.contentLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70F));
            this.contentLayout.Size = new System.Drawing.Size(518, 222);
            this.contentLayout.TabIndex = 0;
            // 
            // lbl_Title
            // 
            this.lbl_Title.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.lbl_Title.AutoSize = true;
            this.contentLayout.SetColumnSpan(this.lbl_Title, 2);
            this.lbl_Title.Location = new System.Drawing.Point(3, 3);
            this.lbl_Title.Name = StringTable.Crz();
            this.lbl_Title.Size = new System.Drawing.Size(512, 26);
            this.lbl_Title.TabIndex = 0;
            this.lbl_Title.Text = StringTable.CSA();
            // 
            // lbl_rpss
            // 
            this.lbl_rpss.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lbl_rpss.AutoSize = true;
            this.lbl_rpss.Location = new System.Drawing.Point(3, 43);
            this.lbl_rpss.Name = StringTable.CachedString854();
            this.lbl_rpss.Size = new System.Drawing.Size(147, 13);
            this.lbl_rpss.TabIndex = 1;
            this.lbl_rpss.Text = StringTable.CSa();
            // 
            // txt_alert
            // 
            this.contentLayout.SetColumnSpan(this.txt_alert, 2);
            this.txt_alert.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txt_alert.Location = new System.Drawing.Point(3, 69);
            this.txt_alert.Name = StringTable.CSB();
            this.txt_alert.Size = new System.Drawing.Size(512, 150);
            this.txt_alert.TabIndex = 3;
            this.txt_alert.Text = StringTable.ao();
            // 
            // numberLabel
            // 
            this.numberLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.numberLabel.AutoSize = true;
            this.numberLabel.Location = new System.Drawing.Point(155, 43);
            this.numberLabel.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.numberLabel.Name = StringTable.CSb();
            this.numberLabel.Size = new System.Drawing.Size(99, 13);
            this.numberLabel.TabIndex = 2;
            this.numberLabel.Text = StringTable.CSC();
            // 
            // buttonLayoutPanel
            // 
            this.buttonLayoutPanel.Controls.Add(this.btn_cancel);
            this.buttonLayoutPanel.Controls.Add(this.okButton);
            this.buttonLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonLayoutPanel.Location = new System.Drawing.Point(3, 231);
            this.buttonLayoutPanel.Name = StringTable.CachedString863();
            this.buttonLayoutPanel.Size = new System.Drawing.Size(518, 35);
            this.buttonLayoutPanel.TabIndex = 1;
            // 
            // btn_cancel
            // 
            this.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_cancel.Location = new System.Drawing.Point(410, 3);
            this.btn_cancel.Name = StringTable.bV();
            this.btn_cancel.Size = new System.Drawing.Size(105, 29);
            this.btn_cancel.TabIndex = 1;
            this.btn_cancel.Text = StringTable.CachedString792();
            this.btn_cancel.UseVisualStyleBackColor = true;
            // 
            // okButton
            // 
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(299, 3);
            this.okButton.Name = StringTable.CachedString864();
            this.okButton.Size = new System.Drawing.Size(105, 29);
            this.okButton.TabIndex = 0;
            this.okButton.Text = StringTable.BHy();
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.btn_Apply_Click);
            // 
            // NoteDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(524, 269);
            this.Controls.Add(this.mainLayout);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 204);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.CSc();
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.CSD();
            this.mainLayout.ResumeLayout(false);
            this.contentLayout.ResumeLayout(false);
            this.contentLayout.PerformLayout();
            this.buttonLayoutPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
