/*
 * Dialog for entering a project group's title and description, either blank or prefilled from an
 * existing group. On OK it validates the title, copies both texts into the public Title and
 * Description fields and closes with DialogResult.OK; callers read those fields only after that
 * result. Closing returns Cancel and does not touch the fields.
 */
using GARTARO.Domain;
using AmaCore;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Dialogs
{
    public class ProjectGroupEditDialog : Form
    {
        /// <summary>
        /// Stay null until the OK handler sets them; Title keeps any surrounding spaces, since only
        /// the check trims it.
        /// </summary>
        public String Title;
        public String Description;

        public ProjectGroupEditDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Only prefills the text boxes; group itself is not changed here, and callers copy the
        /// results back.
        /// </summary>
        public ProjectGroupEditDialog(ProjectGroup group)
        {
            this.InitializeComponent();
            titleTextBox.Text = group.Title;
            descriptionTextBox.Text = group.Description;
        }

        /// <summary>
        /// DPI
        /// </summary>
        private void OnFormLoad(Object sender, EventArgs e)
        {
            ApplyDpiScaling();
        }
        /// <summary>
        /// Scales the dialog by the screen DPI over 96. For example, 120 DPI gives 1.25.
        /// A dialog already auto-scaled by font or DPI is not scaled again.
        /// </summary>
        private void ApplyDpiScaling()
        {
            float dpiForm   = 1f;
            float dpiWindows = 96f;
            using (System.Drawing.Graphics graphics = this.CreateGraphics())
            {
                dpiForm = (graphics.DpiX / dpiWindows);
            }
            if (dpiForm == 1f) { return; } //100%
            if (this.AutoScaleMode == AutoScaleMode.Font || this.AutoScaleMode == AutoScaleMode.Dpi) { return; }

            this.AutoScaleMode = AutoScaleMode.None;
            this.Scale(new System.Drawing.SizeF(dpiForm, dpiForm));
        }

        private void OnOkClick(Object sender, EventArgs e)
        {
            FormValidation.ControlValidator validator = new FormValidation.ControlValidator(toolTip);
            // A failed required check returns without setting any field or closing the dialog.
            if (!validator.ValidateRequired(titleTextBox, -1, false))
            {
                return;
            }
            Title = titleTextBox.Text;
            // A title of only spaces, such as "   ", gets past the validator and is rejected here;
            // Title is already set by then, but the dialog stays open without an OK result.
            if (String.IsNullOrEmpty(Title.Trim()))
            {
                MessageBox.Show(this, "Введите название группы.");
                return;
            }
            Description = descriptionTextBox.Text;

            // Setting DialogResult is what makes the caller's ShowDialog return OK.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void OnCloseClick(Object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        #region Код, автоматически созданный конструктором форм Windows

        /// <summary> 
        /// Требуется переменная конструктора.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates components first, so toolTip is added to that container and released by Dispose.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProjectGroupEditDialog));
            this.bottomPanel = new Panel();
            this.okButton = new Button();
            this.closeButton = new Button();
            this.titleLabel = new Label();
            this.titleTextBox = new TextBox();
            this.descriptionLabel = new Label();
            this.descriptionTextBox = new TextBox();
            this.toolTip = new ToolTip(this.components);
            this.bottomPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // Afd87
            // 
            this.bottomPanel.Controls.Add(this.okButton);
            this.bottomPanel.Controls.Add(this.closeButton);
            this.bottomPanel.Dock = DockStyle.Bottom;
            this.bottomPanel.Location = new System.Drawing.Point(0, 250);
            this.bottomPanel.Name = "Afd87";
            this.bottomPanel.Size = new System.Drawing.Size(624, 36);
            this.bottomPanel.TabIndex = 2;
            // 
            // Afd94
            // 
            this.okButton.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.okButton.Location = new System.Drawing.Point(420, 6);
            this.okButton.Name = "Afd94";
            this.okButton.Size = new System.Drawing.Size(96, 24);
            this.okButton.TabIndex = 3;
            this.okButton.Text = "OK";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.OnOkClick);
            // 
            // Afd95
            // 
            this.closeButton.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.closeButton.Location = new System.Drawing.Point(522, 6);
            this.closeButton.Name = "Afd95";
            this.closeButton.Size = new System.Drawing.Size(96, 24);
            this.closeButton.TabIndex = 4;
            this.closeButton.Text = "Закрыть";
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new EventHandler(this.OnCloseClick);
            // 
            // Afd92
            // 
            this.titleLabel.AutoSize = true;
            this.titleLabel.Location = new System.Drawing.Point(11, 9);
            this.titleLabel.Name = "Afd92";
            this.titleLabel.Size = new System.Drawing.Size(169, 13);
            this.titleLabel.TabIndex = 3;
            this.titleLabel.Text = "Название (не более 20 символов)";
            // 
            // Afd90
            // 
            this.titleTextBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right))));
            this.titleTextBox.Location = new System.Drawing.Point(12, 30);
            this.titleTextBox.Name = "Afd90";
            this.titleTextBox.Size = new System.Drawing.Size(600, 21);
            this.titleTextBox.TabIndex = 1;
            // 
            // Afd91
            // 
            this.descriptionLabel.AutoSize = true;
            this.descriptionLabel.Location = new System.Drawing.Point(11, 62);
            this.descriptionLabel.Name = "Afd91";
            this.descriptionLabel.Size = new System.Drawing.Size(145, 13);
            this.descriptionLabel.TabIndex = 5;
            this.descriptionLabel.Text = "Примечание (необязательно)";
            // 
            // Afd89
            // 
            this.descriptionTextBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right))));
            this.descriptionTextBox.Location = new System.Drawing.Point(12, 83);
            this.descriptionTextBox.Multiline = true;
            this.descriptionTextBox.Name = "Afd89";
            this.descriptionTextBox.Size = new System.Drawing.Size(600, 81);
            this.descriptionTextBox.TabIndex = 2;
            // 
            // A
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(624, 286);
            this.Controls.Add(this.descriptionTextBox);
            this.Controls.Add(this.descriptionLabel);
            this.Controls.Add(this.titleTextBox);
            this.Controls.Add(this.titleLabel);
            this.Controls.Add(this.bottomPanel);
            this.Font = new System.Drawing.Font(@"Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "A";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Проект - группа";
            this.Load += new EventHandler(this.OnFormLoad);
            this.bottomPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Panel bottomPanel;
        private Button okButton;
        private Button closeButton;
        private Label titleLabel;
        private TextBox titleTextBox;
        private Label descriptionLabel;
        private TextBox descriptionTextBox;
        private ToolTip toolTip;

        #endregion
    }
}
