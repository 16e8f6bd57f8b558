using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Dialogs
{
    partial class AboutDialog
    {
        /// <summary>
        /// Требуется переменная конструктора.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Код, автоматически созданный конструктором форм Windows

        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(AboutDialog));
            this.bottomPanel = new Panel();
            this.closeButton = new Button();
            this.filesHeaderLabel = new Label();
            this.filesLabel = new Label();
            this.commentTextLabel = new Label();
            this.commentHeaderLabel = new Label();
            this.projectHeaderLabel = new Label();
            this.documentsHeaderLabel = new Label();
            this.messagesHeaderLabel = new Label();
            this.projectTextLabel = new Label();
            this.documentsTextLabel = new Label();
            this.messagesTextLabel = new Label();
            this.bottomPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // gaa
            // 
            this.bottomPanel.Controls.Add(this.closeButton);
            this.bottomPanel.Dock = DockStyle.Bottom;
            this.bottomPanel.Location = new Point(0, 414);
            this.bottomPanel.Name = "gaa";
            this.bottomPanel.Size = new Size(685, 36);
            this.bottomPanel.TabIndex = 2;
            // 
            // Gaa
            // 
            this.closeButton.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.closeButton.Location = new Point(583, 6);
            this.closeButton.Name = "Gaa";
            this.closeButton.Size = new Size(96, 24);
            this.closeButton.TabIndex = 0;
            this.closeButton.Text = "Закрыть";
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new EventHandler(this.OnCloseClick);
            // 
            // Gab
            // 
            this.filesHeaderLabel.AutoSize = true;
            this.filesHeaderLabel.Font = new Font(@"Courier New", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(204)));
            this.filesHeaderLabel.Location = new Point(15, 240);
            this.filesHeaderLabel.Name = "Gab";
            this.filesHeaderLabel.Size = new Size(40, 13);
            this.filesHeaderLabel.TabIndex = 3;
            this.filesHeaderLabel.Text = "Файлы";
            // 
            // Gac
            // 
            this.filesLabel.Location = new Point(12, 261);
            this.filesLabel.Name = "Gac";
            this.filesLabel.Size = new Size(661, 24);
            this.filesLabel.TabIndex = 4;
            this.filesLabel.Text = "EfrsbTrackFormat_v1.2";
            // 
            // Gad
            // 
            this.commentTextLabel.Location = new Point(12, 175);
            this.commentTextLabel.Name = "Gad";
            this.commentTextLabel.Size = new Size(661, 58);
            this.commentTextLabel.TabIndex = 6;
            this.commentTextLabel.Text = resources.GetString("Gad.Text");
            // 
            // Gae
            // 
            this.commentHeaderLabel.AutoSize = true;
            this.commentHeaderLabel.Font = new Font(@"Courier New", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(204)));
            this.commentHeaderLabel.Location = new Point(15, 155);
            this.commentHeaderLabel.Name = "Gae";
            this.commentHeaderLabel.Size = new Size(71, 13);
            this.commentHeaderLabel.TabIndex = 5;
            this.commentHeaderLabel.Text = "Комментарий";
            // 
            // Gaf
            // 
            this.projectHeaderLabel.AutoSize = true;
            this.projectHeaderLabel.Font = new Font(@"Courier New", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(204)));
            this.projectHeaderLabel.Location = new Point(12, 56);
            this.projectHeaderLabel.Name = "Gaf";
            this.projectHeaderLabel.Size = new Size(92, 13);
            this.projectHeaderLabel.TabIndex = 7;
            this.projectHeaderLabel.Text = "Загрузка проекта";
            // 
            // Gag
            // 
            this.documentsHeaderLabel.AutoSize = true;
            this.documentsHeaderLabel.Font = new Font(@"Courier New", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(204)));
            this.documentsHeaderLabel.Location = new Point(12, 9);
            this.documentsHeaderLabel.Name = "Gag";
            this.documentsHeaderLabel.Size = new Size(125, 13);
            this.documentsHeaderLabel.TabIndex = 8;
            this.documentsHeaderLabel.Text = "Загрузка документов";
            // 
            // Gah
            // 
            this.messagesHeaderLabel.AutoSize = true;
            this.messagesHeaderLabel.Font = new Font(@"Courier New", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(204)));
            this.messagesHeaderLabel.Location = new Point(15, 294);
            this.messagesHeaderLabel.Name = "Gah";
            this.messagesHeaderLabel.Size = new Size(112, 13);
            this.messagesHeaderLabel.TabIndex = 9;
            this.messagesHeaderLabel.Text = "Загрузка сообщений";
            // 
            // Gai
            // 
            this.projectTextLabel.Location = new Point(12, 76);
            this.projectTextLabel.Name = "Gai";
            this.projectTextLabel.Size = new Size(661, 69);
            this.projectTextLabel.TabIndex = 10;
            this.projectTextLabel.Text = resources.GetString("Gai.Text");
            // 
            // Gaj
            // 
            this.documentsTextLabel.Location = new Point(12, 29);
            this.documentsTextLabel.Name = "Gaj";
            this.documentsTextLabel.Size = new Size(661, 27);
            this.documentsTextLabel.TabIndex = 11;
            this.documentsTextLabel.Text = resources.GetString("Gaj.Text");
            // 
            // Gak
            // 
            this.messagesTextLabel.Location = new Point(12, 314);
            this.messagesTextLabel.Name = "Gak";
            this.messagesTextLabel.Size = new Size(661, 27);
            this.messagesTextLabel.TabIndex = 12;
            this.messagesTextLabel.Text = resources.GetString("Gak.Text");
            // 
            // Gal
            // 
            this.AcceptButton = this.closeButton;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(685, 450);
            this.Controls.Add(this.messagesTextLabel);
            this.Controls.Add(this.documentsTextLabel);
            this.Controls.Add(this.projectTextLabel);
            this.Controls.Add(this.messagesHeaderLabel);
            this.Controls.Add(this.documentsHeaderLabel);
            this.Controls.Add(this.projectHeaderLabel);
            this.Controls.Add(this.commentTextLabel);
            this.Controls.Add(this.commentHeaderLabel);
            this.Controls.Add(this.filesLabel);
            this.Controls.Add(this.filesHeaderLabel);
            this.Controls.Add(this.bottomPanel);
            this.Font = new Font(@"Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Gal";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Важно";
            this.Load += new EventHandler(this.OnFormLoad);
            this.bottomPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Panel bottomPanel;
        private Button closeButton;
        private Label filesHeaderLabel;
        private Label filesLabel;
        private Label commentTextLabel;
        private Label commentHeaderLabel;
        private Label projectHeaderLabel;
        private Label documentsHeaderLabel;
        private Label messagesHeaderLabel;
        private Label projectTextLabel;
        private Label documentsTextLabel;
        private Label messagesTextLabel;

        #endregion
    }
}
