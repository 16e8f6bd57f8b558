/*
 * Shows a read-only log of maintenance progress that other threads fill through WriteLogLine, and
 * lets callers allow or block closing with SetCloseEnabled. Both public methods ignore calls once
 * the form is disposed or has no handle, and marshal to the UI thread when needed. Every close
 * attempt, whether by button, Escape or the window box, raises FormMaintenanceClosing so a
 * subscriber can cancel it.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using GARTARO.Data.CS.Maintenance.BO;

namespace GARTARO.Data.CS.Maintenance.Forms
{
    /// <summary>
    /// Форма с отображением процесса оптимизации БД.
    /// </summary>
    internal sealed class MaintenanceForm : Form
    {
        /// <summary>
        /// Raised on each close attempt; a handler sets Cancel to keep the form open, for example
        /// while maintenance is still running.
        /// </summary>
        public event EventHandler<CancelEventArgs> FormMaintenanceClosing;  
        
        /// <summary>
        /// Конструктор формы отображения процесса оптимизации.
        /// </summary>
        /// <param name="formTitle">Заголовок формы.</param>
        /// <param name="isCancellable">Возможность отмены процесса оптимизации.</param>
        public MaintenanceForm(string formTitle, bool isCancellable)
        {
            this.InitializeComponent();
            this.Text = formTitle;
            SetIsCancelableInternal(isCancellable);
        }
        
        /// <summary>
        ///  Добавить информацию в таблицу с процессом оптимизации.
        /// </summary>
        /// <param name="message">Сообщение с информацией о процессе оптимизации.</param>
        public void WriteLogLine(string message)
        {
            // Skips calls after disposal or before a handle exists, when Invoke would fail.
            if (!IsActualForm())
            {
                return;
            }
            if (InvokeRequired)
            {
                Invoke(new Action<string>(AddRowInternal), message);
                return;
            }
            AddRowInternal(message);
        }

        private void AddRowInternal(string message)
        {
            // A line break is added only between entries, so the log has no leading blank line.
            if (txtLog.Text.Length > 0)
            {
                txtLog.AppendText("\r\n");
            }
            // Each entry reads as the local time, four spaces, then the message, with null written
            // as empty text.
            txtLog.AppendText(DateTime.Now.ToLongTimeString());
            txtLog.AppendText("    ");
            txtLog.AppendText(message??string.Empty);
            // Scrolls so the newest entry stays visible.
            txtLog.ScrollToCaret();
        }

        /// <summary>
        ///  Сделать возможной отмену процесса оптимизации БД.
        /// </summary>
        /// <param name="isCancellable">Необходимо сделать возможной отмену процесса.</param>
        public void SetCloseEnabled(bool isCancellable)
        {
            if (!IsActualForm())
            {
                return;
            }
            if (InvokeRequired)
            {
                Invoke(new Action<bool>(SetIsCancelableInternal), isCancellable);
                return;
            }
            SetIsCancelableInternal(isCancellable);
        }

        private void SetIsCancelableInternal(bool isCancellable)
        {
            // Hides the window's control box and disables Close together. Escape still calls
            // Close, and whether the form then closes is left to FormMaintenanceClosing handlers.
            ControlBox = isCancellable;
            btnClose.Enabled = isCancellable;
        }

        private bool IsActualForm()
        {
            return !Disposing && !IsDisposed && IsHandleCreated;
        }
        //--- при закрытии формы посылаем соответствующее событие на закрытие
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void FormCleanerProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            var cancelEvent = new CancelEventArgs();
            if (FormMaintenanceClosing != null)
            {
                FormMaintenanceClosing(sender, cancelEvent);
            }
            // With no subscriber, Cancel stays false and the form closes.
            e.Cancel = cancelEvent.Cancel;
        }

        private void FormCleanerProgress_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                this.Close();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Code generate by designer

        /// <summary>
        ///  Переменная конструктора формы.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        ///  Инициализация компонентов формы.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnClose = new System.Windows.Forms.Button();
            this.txtLog = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // btnClose
            // 
            this.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnClose.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnClose.Location = new System.Drawing.Point(500, 337);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(195, 23);
            this.btnClose.TabIndex = 8;
            this.btnClose.Text = "Закрыть";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // txtLog
            // 
            this.txtLog.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtLog.BackColor = System.Drawing.SystemColors.Control;
            this.txtLog.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtLog.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.txtLog.Location = new System.Drawing.Point(13, 13);
            this.txtLog.Name = "txtLog";
            this.txtLog.ReadOnly = true;
            this.txtLog.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical;
            this.txtLog.Size = new System.Drawing.Size(682, 318);
            this.txtLog.TabIndex = 9;
            this.txtLog.Text = "";
            // 
            // FormMaintenanceProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(707, 370);
            this.Controls.Add(this.txtLog);
            this.Controls.Add(this.btnClose);
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMaintenanceProgress";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Оптимизация базы данных";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormCleanerProgress_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormCleanerProgress_KeyDown);
            this.ResumeLayout(false);
        }

        #endregion
        
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.RichTextBox txtLog;
    }
}
