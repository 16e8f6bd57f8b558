namespace Persistence
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using App.Resources;

    public class ConfirmDialog : Form
    {
        #region Конструкторы
        public ConfirmDialog()
        {
            this.InitializeComponent();
        }
        #endregion

        #region Методы ^Form
        /// <inheritdoc/>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Initializes the component.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ConfirmDialog));
            this.mainPanel = new FlowLayoutPanel();
            this.messageLabel = new Label();
            this.okButton = new Button();
            this.cancelButton = new Button();
            this.buttonsPanel = new FlowLayoutPanel();
            this.mainPanel.SuspendLayout();
            this.buttonsPanel.SuspendLayout();
            this.SuspendLayout();
            this.mainPanel.AutoSize = true;
            this.mainPanel.Controls.Add(this.messageLabel);
            this.mainPanel.Controls.Add(this.buttonsPanel);
            this.mainPanel.Dock = DockStyle.Fill;
            this.mainPanel.FlowDirection = FlowDirection.TopDown;
            this.mainPanel.Location = new Point(0, 0);
            this.mainPanel.Name = StringTable.CNq();
            this.mainPanel.Padding = new Padding(10);
            this.mainPanel.Size = new Size(507, 211);
            this.mainPanel.TabIndex = 3;
            this.mainPanel.WrapContents = false;
            this.messageLabel.AutoSize = true;
            this.messageLabel.Font = new Font(StringTable.bs(), 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.messageLabel.Location = new Point(13, 10);
            this.messageLabel.Name = StringTable.Cwv();
            this.messageLabel.Size = new Size(476, 128);
            this.messageLabel.TabIndex = 5;
            this.messageLabel.Text = resources.GetString(StringTable.CwW());
            this.buttonsPanel.AutoSize = true;
            this.buttonsPanel.Controls.Add(this.cancelButton);
            this.buttonsPanel.Controls.Add(this.okButton);
            this.buttonsPanel.Dock = DockStyle.Fill;
            this.buttonsPanel.FlowDirection = FlowDirection.RightToLeft;
            this.buttonsPanel.Location = new Point(13, 158);
            this.buttonsPanel.Margin = new Padding(3, 20, 3, 3);
            this.buttonsPanel.Name = StringTable.CPl();
            this.buttonsPanel.Size = new Size(476, 29);
            this.buttonsPanel.TabIndex = 6;
            this.cancelButton.DialogResult = DialogResult.Cancel;
            this.cancelButton.Location = new Point(391, 3);
            this.cancelButton.Name = StringTable.bV();
            this.cancelButton.Size = new Size(82, 23);
            this.cancelButton.TabIndex = 4;
            this.cancelButton.Text = StringTable.BaH();
            this.cancelButton.UseVisualStyleBackColor = true;
            this.okButton.DialogResult = DialogResult.OK;
            this.okButton.Location = new Point(152, 3);
            this.okButton.Name = StringTable.Cww();
            this.okButton.Size = new Size(233, 23);
            this.okButton.TabIndex = 3;
            this.okButton.Text = StringTable.CwX();
            this.okButton.UseVisualStyleBackColor = true;
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new Size(507, 211);
            this.ControlBox = false;
            this.Controls.Add(this.mainPanel);
            this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.Cwx();
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.CwY();
            this.mainPanel.ResumeLayout(false);
            this.mainPanel.PerformLayout();
            this.buttonsPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Declare Designer variables.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Панель расположения компонент.
        /// </summary>
        private FlowLayoutPanel mainPanel;

        /// <summary>
        /// Лейбл формы.
        /// </summary>
        private Label messageLabel;

        /// <summary>
        /// Панель кнопок диалога.
        /// </summary>
        private FlowLayoutPanel buttonsPanel;

        /// <summary>
        /// Кнопка отмены.
        /// </summary>
        private Button cancelButton;

        /// <summary>
        /// Кнопка 'Ок'.
        /// </summary>
        private Button okButton;
    }
}
