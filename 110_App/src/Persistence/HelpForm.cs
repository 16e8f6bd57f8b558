/*
 * A small fixed dialog with a link label above a Close button. Clicking the link asks HelpLauncher
 * to open a document for the date given to the constructor, or a folder when there is no date, and
 * then closes the dialog.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace Persistence
{
    using global::App.Resources;
    using global::App.Storage;

    public class HelpForm : Form
    {
        #region Fields and Constants

        private string date;
        private IContainer components = null;
        private LinkLabel linkLabel;
        private Button closeButton;
        private TableLayoutPanel tableLayoutPanel;

        #endregion

        #region Constructors and Destructors

        public HelpForm()
        {
            InitializeComponent();
        }

        public HelpForm(string date)
        {
            InitializeComponent();
            this.date = date;
        }

        #endregion

        #region Other Methods

        private void OnLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // A null date from the parameterless constructor and an empty string both fall back to
            // opening the folder.
            if (!string.IsNullOrEmpty(date))
            {
                HelpLauncher.OpenDocumentFile(date);
            }
            else
            {
                HelpLauncher.OpenFolder();
            }
            this.Close();
        }

        private void OnCloseClicked(object sender, EventArgs e)
        {
            this.Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// A one-column table fills the form. The label row takes all spare height and the button
        /// row sizes to its content. Only the 13 characters starting at index 123 of the label text
        /// act as the link.
        /// </summary>
        private void InitializeComponent()
        {
            this.linkLabel = new LinkLabel();
            this.closeButton = new Button();
            this.tableLayoutPanel = new TableLayoutPanel();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // linkLabel
            // 
            this.linkLabel.Anchor = AnchorStyles.None;
            this.linkLabel.AutoSize = true;
            this.linkLabel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.linkLabel.LinkArea = new LinkArea(123, 13);
            this.linkLabel.Location = new Point(29, 15);
            this.linkLabel.Name = StringTable.CXm();
            this.linkLabel.Size = new Size(317, 58);
            this.linkLabel.TabIndex = 1;
            this.linkLabel.TabStop = true;
            this.linkLabel.Text = StringTable.CXN();
            this.linkLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.linkLabel.UseCompatibleTextRendering = true;
            this.linkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnLinkClicked);
            // 
            // closeButton
            // 
            this.closeButton.Anchor = AnchorStyles.None;
            this.closeButton.Location = new Point(150, 98);
            this.closeButton.Margin = new Padding(10);
            this.closeButton.Name = StringTable.LK();
            this.closeButton.Size = new Size(75, 23);
            this.closeButton.TabIndex = 2;
            this.closeButton.Text = StringTable.Byw();
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new EventHandler(this.OnCloseClicked);
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.AutoSize = true;
            this.tableLayoutPanel.ColumnCount = 1;
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel.Controls.Add(this.closeButton, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.linkLabel, 0, 0);
            this.tableLayoutPanel.Dock = DockStyle.Fill;
            this.tableLayoutPanel.Location = new Point(0, 0);
            this.tableLayoutPanel.Name = StringTable.BHa();
            this.tableLayoutPanel.RowCount = 2;
            this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.Size = new Size(376, 131);
            this.tableLayoutPanel.TabIndex = 3;
            // 
            // HelpForm
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new Size(376, 131);
            this.Controls.Add(this.tableLayoutPanel);
            this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.CXn();
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.NJ();
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
