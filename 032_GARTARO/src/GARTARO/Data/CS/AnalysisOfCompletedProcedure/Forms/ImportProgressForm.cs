/*
 * Shows a progress dialog for a deposit import. On load, it runs the reporter's Start on a
 * BackgroundWorker and writes the reporter's message events to a read-only log with a timestamp,
 * showing errors in red. A close attempted while the worker is busy is postponed and recorded. For
 * the button or Escape, the shared CancellationTokenSource is also cancelled. The completion
 * handler then closes the form. Dispose releases the token source and worker and unsubscribes from
 * the reporter.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Threading;
using System.Text;

namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Forms
{

	internal sealed class ImportProgressForm : Form
    {
        private DebtorAccountsData.IProgressReporter progressReporter;
        /// <summary>
        /// Passed to the reporter through Start and cancelled by RequestClose.
        /// </summary>
        private CancellationTokenSource cancellationTokenSource;
        private BackgroundWorker worker;
        /// <summary>
        /// Set when a close is attempted while the worker runs; OnWorkerCompleted then closes the
        /// form.
        /// </summary>
        private bool closeRequested;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.RichTextBox txtLog;

        public ImportProgressForm(DebtorAccountsData.IProgressReporter controller):
            base()
        {
            progressReporter = controller;

            // These events are subscribed before the window handle exists; messages raised that
            // early are dropped by CanUpdateControls.
            progressReporter.ProgressMessage += OnProgressMessage;
            progressReporter.ProgressErrorMessage += OnProgressErrorMessage;

            cancellationTokenSource = new CancellationTokenSource();

            worker = new BackgroundWorker();
            worker.DoWork += OnDoWork;
            worker.RunWorkerCompleted += OnWorkerCompleted;

            InitializeComponent();
        }
        /// <summary>
        /// Операция закончена.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Runs on the UI thread, because RunWorkerAsync is called from Load. An exception
            // thrown by Start arrives here in e.Error and is logged in red instead of propagating.
            btnClose.Text = "Закрыть";

            if (e.Error != null)
            {
                ShowErrorMessage(e.Error.Message);
            }

            if (closeRequested)
            {
                Close();
            }
        }

        private void OnDoWork(object sender, DoWorkEventArgs e)
        {
            progressReporter.Start(cancellationTokenSource);
        }
        /// <summary>
        /// Отображение сообщения об ошибке.
        /// </summary>
        /// <param name="message"></param>
        public void OnProgressErrorMessage(string message)
        {
            if (CanUpdateControls() == false)
                return;

            // The reporter may raise events from the worker thread. Invoke runs the update on the
            // UI thread and blocks the caller until the update finishes.
            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                {
                    ShowErrorMessage(message);
                }));
                return;
            }

            ShowErrorMessage(message);
        }
        /// <summary>
        /// Отображение сообщения об ошибке.
        /// </summary>
        /// <param name="message"></param>
        private void ShowErrorMessage(string message)
        {
            if (txtLog.Text.Length > 0)
            {
                txtLog.AppendText("\r\n");
            }

            // Each entry is one line: the local time as dd.MM.yyyy HH:mm:ss, four spaces, then the
            // message. A line break is added only when the log already has text, so the log never
            // starts with a blank line.
            StringBuilder sb = new StringBuilder();
            sb.Append(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"));
            sb.Append("    ");
            sb.Append(message ?? string.Empty);

            // Setting SelectionColor at the caret before appending colours only the new text.
            // Restoring ForeColor afterwards keeps later messages in the normal colour.
            txtLog.SelectionColor = Color.Red;
            txtLog.AppendText(sb.ToString());

            txtLog.SelectionColor = txtLog.ForeColor;
            txtLog.ScrollToCaret();
        }
        /// <summary>
        /// Отображение сообщения.
        /// </summary>
        /// <param name="message"></param>
        public void OnProgressMessage(string message)
        {
            if (CanUpdateControls() == false)
                return;

            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                {
                    ShowMessage(message);
                }));
                return;
            }

            ShowMessage(message);
        }
        /// <summary>
        /// Отображение сообщения.
        /// </summary>
        /// <param name="message"></param>
        private void ShowMessage(string message)
        {
            if (txtLog.Text.Length > 0)
            {
                txtLog.AppendText("\r\n");
            }

            txtLog.AppendText(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"));
            txtLog.AppendText("    ");
            txtLog.AppendText(message ?? string.Empty);

            txtLog.ScrollToCaret();
        }
        /// <summary>
        /// Установить состояние формы, как работающая или нет.
        /// </summary>
        /// <param name="isWorking"></param>
        public void OnBusyStateChanged(bool isWorking)
        {
            if (CanUpdateControls() == false)
                return;

            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                {
                    SetBusyState(isWorking);
                }));
                return;
            }

            SetBusyState(isWorking);
        }
        /// <summary>
        /// Установить состояние формы, как работающая или нет.
        /// </summary>
        /// <param name="isWorking"></param>
        private void SetBusyState(bool isWorking)
        {
            ControlBox = isWorking;
            btnClose.Enabled = isWorking;
        }
        /// <summary>
        /// Можно ли осуществлять действия над контролом?
        /// </summary>
        /// <returns></returns>
        private bool CanUpdateControls()
        {
            // Invoke throws when there is no handle or after disposal, so updates are skipped in
            // those states.
            return Disposing == false && IsDisposed == false && IsHandleCreated == true;
        }

        private void OnCloseClick(object sender, EventArgs e)
        {
            RequestClose();
        }

        private void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            // Cancelling the close while the worker runs keeps the form open for the completion
            // handler, which closes it because closeRequested is set.
            if (worker.IsBusy)
            {
                e.Cancel = true;
                closeRequested = true; 
            }
        }

        private void OnFormLoad(object sender, EventArgs e)
        {
            btnClose.Text = "Отмена";
            worker.RunWorkerAsync();
        }

        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                RequestClose();
            }
        }

        private void RequestClose()
        {
            if (worker.IsBusy)
            {
                closeRequested = true;
                // Cancels the token and sets DialogResult. On a modal form, setting DialogResult
                // starts a close, which OnFormClosing then postpones until the worker finishes.
                cancellationTokenSource.Cancel();
                DialogResult = DialogResult.Cancel;
            }
            else
            {
                Close();
            }
        }

        protected override void Dispose(bool disposing)
        {
            cancellationTokenSource.Dispose();
            worker.Dispose();

            // Unsubscribing stops a reporter that outlives the form from calling into the disposed
            // form.
            progressReporter.ProgressMessage -= OnProgressMessage;
            progressReporter.ProgressErrorMessage -= OnProgressErrorMessage;

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the log box and the button, and wires Load, FormClosing and KeyDown. KeyPreview
        /// is on so that Escape reaches OnKeyDown even when a control has focus.
        /// </summary>
        private void InitializeComponent()
        {
            btnClose = new System.Windows.Forms.Button();
            txtLog = new System.Windows.Forms.RichTextBox();
            SuspendLayout();
            // 
            // btnClose
            // 
            btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            btnClose.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            btnClose.Location = new System.Drawing.Point(567, 337);
            btnClose.Name = "btnClose";
            btnClose.Size = new System.Drawing.Size(128, 23);
            btnClose.TabIndex = 8;
            btnClose.Text = "Закрыть";
            btnClose.UseVisualStyleBackColor = true;
            btnClose.Click += new System.EventHandler(OnCloseClick);
            // 
            // txtLog
            // 
            txtLog.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            txtLog.BackColor = System.Drawing.SystemColors.Control;
            txtLog.BorderStyle = System.Windows.Forms.BorderStyle.None;
            txtLog.DetectUrls = false;
            txtLog.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            txtLog.Location = new System.Drawing.Point(13, 13);
            txtLog.Name = "txtLog";
            txtLog.ReadOnly = true;
            txtLog.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical;
            txtLog.Size = new System.Drawing.Size(682, 318);
            txtLog.TabIndex = 9;
            txtLog.Text = "";
            // 
            // FormDepositImportProgress
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(707, 370);
            Controls.Add(txtLog);
            Controls.Add(btnClose);
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(723, 409);
            Name = "FormDepositImportProgress";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Импорт депозитов";
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(OnFormClosing);
            Load += new System.EventHandler(OnFormLoad);
            KeyDown += new System.Windows.Forms.KeyEventHandler(OnKeyDown);
            ResumeLayout(false);
        }
    }
}
