/*
 * Modal dialog that shows how many outgoing letters are selected and collects one comment for
 * them; the caller reads Comment after the dialog returns.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Mail
{
    public class FormMailOutComment : Form
    {
        #region Algorithm

        /// <summary>
        /// Stays null unless the OK button was clicked, so a cancelled dialog yields null rather
        /// than an empty string.
        /// </summary>
        private string comment;
        public string Comment
        {
            get { return comment; }
        }

        #endregion

        #region Forms
        internal TableLayoutPanel mainLayout;
        internal TableLayoutPanel contentLayout;
        internal Label tipLabel;
        internal Label selectedMailLabel;
        internal Label mailCountLabel;
        internal RichTextBox commentBox;
        internal Panel buttonPanel;
        internal Button cancelButton;
        internal Button okButton;
        #endregion

        public FormMailOutComment(int mailCount)
        {
            InitializeComponent();

            // Replaces the designer's placeholder text with the count.
            mailCountLabel.Text = mailCount.ToString();
        }

        #region Handles

        /// <summary>
        /// Copies the text on OK; the button's DialogResult then closes the dialog, while Cancel
        /// closes it without this step.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs eventArgs)
        {
            comment = commentBox.Text;
        }

        #endregion


        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }
        private System.ComponentModel.IContainer components;

        //Требуется для конструктора форм Windows Forms
        //Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
        //Для ее изменения используйте конструктор форм Windows Form.  
        //Не изменяйте ее в редакторе исходного кода.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.mainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.contentLayout = new System.Windows.Forms.TableLayoutPanel();
            this.tipLabel = new System.Windows.Forms.Label();
            this.selectedMailLabel = new System.Windows.Forms.Label();
            this.commentBox = new System.Windows.Forms.RichTextBox();
            this.mailCountLabel = new System.Windows.Forms.Label();
            this.buttonPanel = new System.Windows.Forms.Panel();
            this.cancelButton = new System.Windows.Forms.Button();
            this.okButton = new System.Windows.Forms.Button();
            this.mainLayout.SuspendLayout();
            this.contentLayout.SuspendLayout();
            this.buttonPanel.SuspendLayout();
            this.SuspendLayout();
            //
            //tlpMain
            //
            this.mainLayout.ColumnCount = 1;
            this.mainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0f));
            this.mainLayout.Controls.Add(this.contentLayout, 0, 0);
            this.mainLayout.Controls.Add(this.buttonPanel, 0, 1);
            this.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainLayout.Location = new System.Drawing.Point(0, 0);
            this.mainLayout.Name = "tlpMain";
            this.mainLayout.RowCount = 2;
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 85.0f));
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0f));
            this.mainLayout.Size = new System.Drawing.Size(524, 269);
            this.mainLayout.TabIndex = 1;
            //
            //TableLayoutPanel1
            //
            this.contentLayout.ColumnCount = 2;
            this.contentLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0f));
            this.contentLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 70.0f));
            this.contentLayout.Controls.Add(this.tipLabel, 0, 0);
            this.contentLayout.Controls.Add(this.selectedMailLabel, 0, 1);
            this.contentLayout.Controls.Add(this.commentBox, 0, 2);
            this.contentLayout.Controls.Add(this.mailCountLabel, 1, 1);
            this.contentLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.contentLayout.Location = new System.Drawing.Point(3, 3);
            this.contentLayout.Name = "TableLayoutPanel1";
            this.contentLayout.RowCount = 3;
            this.contentLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0f));
            this.contentLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0f));
            this.contentLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.0f));
            this.contentLayout.Size = new System.Drawing.Size(518, 222);
            this.contentLayout.TabIndex = 0;
            //
            //lblTip
            //
            this.tipLabel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
            this.tipLabel.AutoSize = true;
            this.contentLayout.SetColumnSpan(this.tipLabel, 2);
            this.tipLabel.Location = new System.Drawing.Point(3, 3);
            this.tipLabel.Name = "lblTip";
            this.tipLabel.Size = new System.Drawing.Size(512, 26);
            this.tipLabel.TabIndex = 0;
            this.tipLabel.Text = "Введённый текст будет отображен как комментарий к отправлению на сайте Почты Рос" +
        "сии во всех выбранных исходящих письмах.";
            //
            //Label2
            //
            this.selectedMailLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.selectedMailLabel.AutoSize = true;
            this.selectedMailLabel.Location = new System.Drawing.Point(3, 43);
            this.selectedMailLabel.Name = "Label2";
            this.selectedMailLabel.Size = new System.Drawing.Size(147, 13);
            this.selectedMailLabel.TabIndex = 1;
            this.selectedMailLabel.Text = "Выбрано исходящих писем:";
            //
            //rtbComment
            //
            this.contentLayout.SetColumnSpan(this.commentBox, 2);
            this.commentBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.commentBox.Location = new System.Drawing.Point(3, 69);
            this.commentBox.Name = "rtbComment";
            this.commentBox.Size = new System.Drawing.Size(512, 150);
            this.commentBox.TabIndex = 3;
            this.commentBox.Text = "";
            //
            //lblMailCount
            //
            this.mailCountLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mailCountLabel.AutoSize = true;
            this.mailCountLabel.Location = new System.Drawing.Point(155, 43);
            this.mailCountLabel.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
            this.mailCountLabel.Name = "lblMailCount";
            this.mailCountLabel.Size = new System.Drawing.Size(99, 13);
            this.mailCountLabel.TabIndex = 2;
            this.mailCountLabel.Text = "Количество писем";
            //
            //Panel1
            //
            this.buttonPanel.Controls.Add(this.cancelButton);
            this.buttonPanel.Controls.Add(this.okButton);
            this.buttonPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonPanel.Location = new System.Drawing.Point(3, 231);
            this.buttonPanel.Name = "Panel1";
            this.buttonPanel.Size = new System.Drawing.Size(518, 35);
            this.buttonPanel.TabIndex = 1;
            //
            //btnCancel
            //
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(410, 3);
            this.cancelButton.Name = "btnCancel";
            this.cancelButton.Size = new System.Drawing.Size(105, 29);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = "Отмена";
            this.cancelButton.UseVisualStyleBackColor = true;
            //
            //btnOk
            //
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(299, 3);
            this.okButton.Name = "btnOk";
            this.okButton.Size = new System.Drawing.Size(105, 29);
            this.okButton.TabIndex = 0;
            this.okButton.Text = "Сохранить";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.btnOk_Click);
            //
            //FormMailOutComment
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96.0f, 96.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(524, 269);
            this.Controls.Add(this.mainLayout);
            this.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMailOutComment";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Добавление комментария к исходящему";
            this.mainLayout.ResumeLayout(false);
            this.contentLayout.ResumeLayout(false);
            this.contentLayout.PerformLayout();
            this.buttonPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
