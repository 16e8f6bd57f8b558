/*
 * Modal dialog for editing a free-text description tied to a debtor. The constructor fills the
 * text box with the current text; OK copies the box into the public Description field, calls
 * ProcessById on ControlPersonCache.A() with the shared connection, the debtor id and
 * DocumentCode.cl, and then sets DialogResult to OK. Cancel closes through the button's own
 * DialogResult without touching Description, so callers should read it only after OK.
 */
#region System
using System;
using System.Drawing;
using System.Windows.Forms;
#endregion

#region GALRIRIX
using App.Calendar2;
using App.Data4;
using App.Resources;
#endregion

namespace App.Audit
{
    /// <summary>
    /// Класс формы описания объекта недвижимости вручную
    /// </summary>
    public class ItemDescriptionDialog : Form
    {
        #region Fields
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Stays an empty string until OK is pressed.
        /// </summary>
        public string Description = string.Empty;
        private Guid debtorId = Guid.Empty;
        private TableLayoutPanel layoutPanel;
        private Button okButton;
        private Button cancelButton;
        private TextBox descriptionTextBox;
        #endregion
        /// <summary>
        /// Конструктор формы описания объекта недвижимости вручную
        /// </summary>
        /// <param name="text">Текущий текст описания</param>
        /// <param name="debtorId">ИД должника</param>
        public ItemDescriptionDialog(string text, Guid debtorId)
        {
            // InitializeComponent must run first because it creates descriptionTextBox.
            this.InitializeComponent();
            descriptionTextBox.Text = text;
            this.debtorId = debtorId;
        }

        /// <summary>
        /// Нажатие кнопки Сохранить
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OkButton_Click(object sender, EventArgs e)
        {
            Description = descriptionTextBox.Text;
            // DialogResult is set only after this call returns, so the dialog closes after the
            // processing step finishes.
            ControlPersonCache.A().ProcessById(DbConnectionManager.Connection, debtorId, DocumentCode.cl, null);
            DialogResult = DialogResult.OK;
        }
        /// <summary>
        /// Очистка используемых ресурсов
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }
        #region Код, автоматически созданный конструктором форм Windows
        /// <summary>
        /// Обязательный метод для поддержки конструктора - не изменяйте
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            layoutPanel = new TableLayoutPanel();
            okButton = new Button();
            this.cancelButton = new Button();
            descriptionTextBox = new TextBox();
            this.layoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // exTableLayoutPanel
            // 
            this.layoutPanel.ColumnCount = 3;
            this.layoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 76.28571F));
            this.layoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 23.71428F));
            this.layoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 77F));
            this.layoutPanel.Controls.Add(this.okButton, 1, 1);
            this.layoutPanel.Controls.Add(this.cancelButton, 2, 1);
            this.layoutPanel.Controls.Add(this.descriptionTextBox, 0, 0);
            this.layoutPanel.Dock = DockStyle.Fill;
            this.layoutPanel.Location = new Point(0, 0);
            this.layoutPanel.Name = StringTable.BHa();
            this.layoutPanel.RowCount = 2;
            this.layoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 84.39024F));
            this.layoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 15.60976F));
            this.layoutPanel.Size = new Size(433, 205);
            this.layoutPanel.TabIndex = 0;
            // 
            // btnOk
            // 
            this.okButton.CausesValidation = false;
            this.okButton.Dock = DockStyle.Fill;
            this.okButton.Location = new Point(274, 175);
            this.okButton.Name = StringTable.CachedString898();
            this.okButton.Size = new Size(78, 27);
            this.okButton.TabIndex = 0;
            this.okButton.Text = StringTable.BHy();
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.OkButton_Click);
            // 
            // btnCancel
            // 
            this.cancelButton.DialogResult = DialogResult.Cancel;
            this.cancelButton.Dock = DockStyle.Fill;
            this.cancelButton.Location = new Point(358, 175);
            this.cancelButton.Name = StringTable.bV();
            this.cancelButton.Size = new Size(72, 27);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = StringTable.CachedString792();
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // tbAddress
            // 
            this.layoutPanel.SetColumnSpan(this.descriptionTextBox, 3);
            this.descriptionTextBox.Dock = DockStyle.Fill;
            this.descriptionTextBox.Location = new Point(5, 5);
            this.descriptionTextBox.Margin = new Padding(5);
            this.descriptionTextBox.Multiline = true;
            this.descriptionTextBox.Name = StringTable.cFZ();
            this.descriptionTextBox.Size = new Size(423, 162);
            this.descriptionTextBox.TabIndex = 2;
            // 
            // DebtorCollRealtyDescForm
            // 
            this.AcceptButton = this.okButton;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoValidate = AutoValidate.Disable;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new Size(433, 205);
            this.Controls.Add(this.layoutPanel);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.cFz();
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.cfA();
            this.layoutPanel.ResumeLayout(false);
            this.layoutPanel.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
