/*
 * A dialog for entering one or more custom field names separated by commas. Every edit
 * re-validates the text against UCCustomFields.CustomFieldNamePattern and rejects repeated names,
 * tinting the box Wheat and disabling OK when either check fails. After the dialog closes, callers
 * read either the raw text through CustomFieldName or the comma-split list through
 * CustomFieldCollection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class SetCustomFieldForm: Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblCustomFieldName;
        private System.Windows.Forms.TextBox txtCustomFieldName;
        private System.Windows.Forms.Label lblHelp;
        private System.Windows.Forms.Label label2;

        public SetCustomFieldForm()
        {
            InitializeComponent();
            // Focus starts in the text box, so the user can type as soon as the dialog opens.
            ActiveControl = txtCustomFieldName;
        }

        public IList<string> CustomFieldCollection
        {
            // Empty text yields an empty list rather than a list holding one empty name; otherwise
            // the text is split at every comma, so "a,b" gives two items.
            get
            {
                if (!String.IsNullOrEmpty(txtCustomFieldName.Text))
                    return txtCustomFieldName.Text.Split(',');
                return new List<string>();
            }
        }

        public string CustomFieldName
        {
            get { return txtCustomFieldName.Text; }
            set { txtCustomFieldName.Text = value; }
        }

        public override string ToString()
        {
            return CustomFieldName;
        }

        /// <summary>
        /// OK stays enabled only while the text is empty, or while it both matches the pattern and
        /// has no repeated names.
        /// </summary>
        private void txtCustomFieldName_TextChanged(object sender, EventArgs e)
        {
            string str = txtCustomFieldName.Text;
            if (!String.IsNullOrEmpty(str))
            {
                if (Regex.IsMatch(str, UCCustomFields.CustomFieldNamePattern))
                {
                    txtCustomFieldName.BackColor = Color.White;
                    btnOk.Enabled = true;
                }
                else
                {
                    txtCustomFieldName.BackColor = Color.Wheat;
                    btnOk.Enabled = false;
                }
                // The duplicate check runs after the pattern check, so it can only disable OK and
                // never re-enable it. Empty entries are dropped before comparing, so "a,a" is
                // flagged but "a,,b" is not. The comparison is case-sensitive, so "A,a" passes.
                var collection = str.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < collection.Length; i++)
                    for (int j = 0; j < collection.Length; j++)
                        if (collection[i] == collection[j] && i != j)
                        {
                            txtCustomFieldName.BackColor = Color.Wheat;
                            btnOk.Enabled = false;
                        }
            }
            else
            {
                txtCustomFieldName.BackColor = Color.White;
                btnOk.Enabled = true;
            }
        }

        /// <summary>
        /// Releases designer components only on an explicit dispose, then lets the base form clean
        /// up.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblCustomFieldName = new System.Windows.Forms.Label();
            this.txtCustomFieldName = new System.Windows.Forms.TextBox();
            this.lblHelp = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(297, 71);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(378, 71);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // lblCustomFieldName
            // 
            this.lblCustomFieldName.AutoSize = true;
            this.lblCustomFieldName.Location = new System.Drawing.Point(12, 18);
            this.lblCustomFieldName.Name = "lblCustomFieldName";
            this.lblCustomFieldName.Size = new System.Drawing.Size(60, 13);
            this.lblCustomFieldName.TabIndex = 2;
            this.lblCustomFieldName.Text = "Название:";
            // 
            // txtCustomFieldName
            // 
            this.txtCustomFieldName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCustomFieldName.Location = new System.Drawing.Point(78, 15);
            this.txtCustomFieldName.Name = "txtCustomFieldName";
            this.txtCustomFieldName.Size = new System.Drawing.Size(375, 20);
            this.txtCustomFieldName.TabIndex = 3;
            this.txtCustomFieldName.TextChanged += new System.EventHandler(this.txtCustomFieldName_TextChanged);
            // 
            // lblHelp
            // 
            this.lblHelp.AutoSize = true;
            this.lblHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblHelp.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblHelp.Location = new System.Drawing.Point(12, 38);
            this.lblHelp.Name = "lblHelp";
            this.lblHelp.Size = new System.Drawing.Size(434, 13);
            this.lblHelp.TabIndex = 4;
            this.lblHelp.Text = "Для того чтобы ввести несколько названий Вы должны их записать через запятую";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.label2.Location = new System.Drawing.Point(12, 51);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(343, 13);
            this.label2.TabIndex = 29;
            this.label2.Text = "Разрешенными для ввода символами являются буквы и пробелы";
            // 
            // SetCustomFieldForm
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(465, 106);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblHelp);
            this.Controls.Add(this.txtCustomFieldName);
            this.Controls.Add(this.lblCustomFieldName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Name = "SetCustomFieldForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Ввести пользовательское поле";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
