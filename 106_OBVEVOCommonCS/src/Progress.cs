/*
 * Runs one shared progress window for the process. Start closes any earlier window, builds a new
 * one, logs the first message and can start a one-second elapsed-time timer. The form, its owner,
 * the stopwatch and the timer are static, so every static method acts on the window Start created
 * last. ShowMessage and UpdateActivityInfo marshal to the UI thread when called from another
 * thread. ShowError turns the window into a modal dialog with a link to the exception. CloseP, the
 * close button or closing the window clears the shared form and reactivates the owner.
 */
using log4net;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Timers;
using System.Windows.Forms;

namespace OBVEVO.Common.CS
{
    public class Progress : Form
    {
        protected static ILog log = LogManager.GetLogger(typeof(Progress));

        /// <summary>
        /// The single current window. It is null before Start, after CloseP and after the user
        /// closes it; while it is null, ShowMessage and UpdateActivityInfo do nothing.
        /// </summary>
        private static Progress progressForm = null;
        /// <summary>
        /// Owner passed to Start, activated again whenever the window goes away.
        /// </summary>
        private static IWin32Window parentForm;
        /// <summary>
        /// Created by StartTimer only when Start asks for activity; CloseP stops and disposes them.
        /// </summary>
        private static Stopwatch sw;
        private static System.Timers.Timer timer;
        /// <summary>
        /// Exception passed to ShowError, opened when the error link is clicked.
        /// </summary>
        private Exception exception;

        private System.ComponentModel.IContainer components = null;
        private TextBox txtLog;
        private Button btnClose;
        private LinkLabel linkLabelError;
        private Panel pnlProgress;
        private Label label1;
        private Label label2;
        private Label lblTimeLeft;
        private Label lblTimePass;
        private Label label3;
        private Label lblTimeEnd;
        private ProgressBar pbProcess;

        public Progress()
        {
            InitializeComponent();
        }

        private delegate void ShowMessageHandler(Progress pForm, string message);

        /// <summary>
        /// Appends a line as time, four spaces and text, for example "14:03:07    Loading", using
        /// the local long-time format. Every line after the first is preceded by a line break. A
        /// call from a worker thread uses a synchronous Invoke, so the caller waits until the text
        /// is shown.
        /// </summary>
        public static void ShowMessage(string text)
        {
            log.Debug("ShowMessage " + text);
            if (progressForm != null && !progressForm.IsDisposed)
            {
                if (progressForm.InvokeRequired)
                {
                    ShowMessageHandler method = delegate (Progress pForm, string message)
                    {
                        if (pForm == null || pForm.IsDisposed)
                            return;
                        if (pForm.txtLog.TextLength != 0)
                            pForm.txtLog.AppendText("\r\n");
                        pForm.txtLog.AppendText(DateTime.Now.ToLongTimeString());
                        pForm.txtLog.AppendText("    ");
                        pForm.txtLog.AppendText(message);
                        pForm.txtLog.ScrollToCaret();
                    };
                    try
                    {
                        // The form can be disposed between the check above and Invoke; that case
                        // is only logged.
                        progressForm?.Invoke(method, new object[] { progressForm, text });
                    }
                    catch (ObjectDisposedException error)
                    {
                        log.DebugFormat("Возникла ошибка при попытке отобразить сообщение: {0}", error);
                    }
                }
                else
                {
                    ShowMessageHandler method = delegate (Progress pForm, string message)
                    {
                        if (pForm == null || pForm.IsDisposed)
                            return;
                        if (pForm.txtLog.TextLength != 0)
                            pForm.txtLog.AppendText("\r\n");
                        pForm.txtLog.AppendText(DateTime.Now.ToLongTimeString());
                        pForm.txtLog.AppendText("    ");
                        pForm.txtLog.AppendText(message);
                        pForm.txtLog.ScrollToCaret();
                    };

                    method(progressForm, text);
                }
            }
        }

        /// <summary>
        /// Expects Start to have created the window. This break plus ShowMessage's own break leave
        /// a blank line before the error text. The window is hidden first because ShowDialog cannot
        /// open a form that is already visible, and the call then blocks until the dialog closes.
        /// </summary>
        public static void ShowError(IWin32Window owner, string text, Exception ex)
        {
            progressForm.txtLog.AppendText("\r\n");
            ShowMessage(text);
            HideP();
            progressForm.linkLabelError.Visible = true;
            progressForm.btnClose.Visible = true;
            progressForm.exception = ex;
            progressForm.ShowDialog(owner);

        }

        /// <summary>
        /// Sets remaining time, end time and bar value on the UI thread. progressBarValue must lie
        /// in the bar's range, which is 0 to 100 because InitializeComponent sets no other.
        /// </summary>
        public static void UpdateActivityInfo(string timeLeft, string timeEnd, int progressBarValue)
        {
            if (progressForm != null && !progressForm.IsDisposed)
            {
                if (progressForm.InvokeRequired)
                {
                    ShowActivityInfoHandler method = delegate (Progress pForm, string tLeft, string tEnd, int pBarVal)
                    {
                        if (pForm == null || pForm.IsDisposed)
                            return;
                        pForm.lblTimeLeft.Text = tLeft;
                        pForm.lblTimeEnd.Text = tEnd;
                        pForm.pbProcess.Value = pBarVal;
                    };
                    try
                    {
                        progressForm?.Invoke(method, new object[] { progressForm, timeLeft, timeEnd, progressBarValue });
                    }
                    catch (ObjectDisposedException error)
                    {
                        log.DebugFormat("Возникла ошибка при попытке отобразить временной прогресс: {0}", error);
                    }

                }
                else
                {
                    ShowActivityInfoHandler method = delegate (Progress pForm, string tLeft, string tEnd, int pbVal)
                    {
                        if (pForm == null || pForm.IsDisposed)
                            return;
                        pForm.lblTimeLeft.Text = tLeft;
                        pForm.lblTimeEnd.Text = tEnd;
                        pForm.pbProcess.Value = pbVal;
                    };

                    method(progressForm, timeLeft, timeEnd, progressBarValue);
                }
            }
        }

        private delegate void ShowActivityInfoHandler(Progress pForm, String timeLeft, String timeEnd, int progressBarValue);

        public static Progress Instance => progressForm;

        /// <summary>
        /// Returns the new window; cancellable enables both the close button and the title-bar box.
        /// </summary>
        public static Progress Start(IWin32Window owner, string title, string message,
                                     bool cancellable = true, bool showActivity = false)
        {
            // Closes any earlier window and its timer before the new one is made, so only one
            // exists at a time.
            CloseP();
            progressForm = new Progress();
            progressForm.txtLog.Clear();
            progressForm.Text = title;
            ShowP(owner);
            ShowMessage(message);
            progressForm.btnClose.Enabled = cancellable;
            progressForm.ControlBox = cancellable;
            parentForm = owner;

            ShowActivity(showActivity);

            return progressForm;
        }

        private static void ShowActivity(bool showActivity)
        {
            if (progressForm == null)
                return;
            progressForm.pbProcess.Visible = showActivity;
            progressForm.pnlProgress.Visible = showActivity;
            if (showActivity)
            {
                StartTimer();
            }
            else
            {
                // The log grows by 35 pixels, the span from the panel's top (294) to the bar's
                // bottom (314 + 15 = 329), so it fills the space the hidden controls leave.
                progressForm.txtLog.Height += 35;
            }
        }

        /// <summary>
        /// Each call makes a new stopwatch and a one-second timer whose ticks run OnTimedEvent.
        /// </summary>
        private static void StartTimer()
        {
            sw = new Stopwatch();
            timer = new System.Timers.Timer(1000);
            timer.Elapsed += OnTimedEvent;
            sw.Start();
            timer.Start();
        }

        private static void OnTimedEvent(object pSource, EventArgs pEvent)
        {
            // System.Timers.Timer raises Elapsed on a thread-pool thread, so the label is set
            // through BeginInvoke on the form that is current at the tick.
            Progress form = progressForm;
            if (form == null || form.IsDisposed)
                return;
            // Formatted on the timer thread; for example, 75 seconds gives 00:01:15.
            string elapsed = sw.Elapsed.ToString(@"hh\:mm\:ss");
            try
            {
                form.BeginInvoke((MethodInvoker)delegate
                {
                    if (!form.IsDisposed)
                        form.lblTimePass.Text = elapsed;
                });
            }
            catch (InvalidOperationException error)
            {
                log.DebugFormat("Elapsed time was not shown: {0}", error);
            }
        }

        /// <summary>
        /// Enables or disables only the close button and leaves the title-bar box as is, unlike
        /// Start. Returns the current window, or null when none is open.
        /// </summary>
        public static Progress SetCancellable(bool cancellable = true)
        {
            if (progressForm != null)
                progressForm.btnClose.Enabled = cancellable;
            return progressForm;
        }

        /// <summary>
        /// Закрывает прогресс
        /// </summary>
        public static void CloseP()
        {
            // Disposing the timer stops further ticks before the form goes away.
            timer?.Dispose();
            sw?.Stop();
            if (progressForm != null)
                progressForm.Close();
            // Close raises FormClosed, whose handler sets progressForm to null, so the field is
            // checked again before Dispose.
            if (progressForm != null)
                progressForm.Dispose();
            progressForm = null;
            if (parentForm != null && parentForm is Form form)
                form.Activate();
        }

        /// <summary>
        /// HideP and ShowP act on the current window and need Start to have created it.
        /// </summary>
        public static void HideP()
        {
            progressForm.Hide();
        }
        public static void ShowP(IWin32Window owner)
        {
            progressForm.Show(owner);
        }

        private void LinkLabelError_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            AlertCS.ShowErrorBox(this, exception);
        }

        private void progress_FormClosed(object sender, FormClosedEventArgs e)
        {
            CloseProgressFormEvents();
        }

        /// <summary>
        /// Goes through CloseP so the timer is stopped and the shared state cleared, not only this
        /// form closed.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            CloseP();
        }

        /// <summary>
        /// Runs on FormClosed however the window was closed, so later static calls see no window
        /// and the owner regains focus.
        /// </summary>
        private void CloseProgressFormEvents()
        {
            if (progressForm != null)
                progressForm = null;
            if (parentForm != null && parentForm is Form form)
                form.Activate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the log box, the close button, the hidden error link, and the time panel with its
        /// bar. The close button's DialogResult OK also ends the dialog opened by ShowError.
        /// </summary>
        private void InitializeComponent()
        {
            txtLog = new TextBox();
            btnClose = new Button();
            linkLabelError = new LinkLabel();
            pnlProgress = new Panel();
            lblTimeEnd = new Label();
            label3 = new Label();
            lblTimeLeft = new Label();
            lblTimePass = new Label();
            label2 = new Label();
            label1 = new Label();
            pbProcess = new ProgressBar();
            pnlProgress.SuspendLayout();
            SuspendLayout();
            // 
            // txtLog
            // 
            txtLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            txtLog.BorderStyle = BorderStyle.None;
            txtLog.Font = new Font("Tahoma", 11.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            txtLog.Location = new Point(12, 12);
            txtLog.Multiline = true;
            txtLog.Name = "txtLog";
            txtLog.ReadOnly = true;
            txtLog.ScrollBars = ScrollBars.Vertical;
            txtLog.Size = new Size(683, 276);
            txtLog.TabIndex = 0;
            // 
            // btnClose
            // 
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.DialogResult = DialogResult.OK;
            btnClose.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            btnClose.Location = new Point(500, 335);
            btnClose.Name = "btnClose";
            btnClose.Size = new Size(195, 23);
            btnClose.TabIndex = 1;
            btnClose.Text = "Закрыть";
            btnClose.UseVisualStyleBackColor = true;
            btnClose.Click += new EventHandler(btnClose_Click);
            // 
            // linkLabelError
            // 
            linkLabelError.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            linkLabelError.AutoSize = true;
            linkLabelError.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            linkLabelError.Location = new Point(12, 345);
            linkLabelError.Name = "linkLabelError";
            linkLabelError.Size = new Size(174, 13);
            linkLabelError.TabIndex = 2;
            linkLabelError.TabStop = true;
            linkLabelError.Text = "Посмотреть ошибку подробнее..";
            linkLabelError.Visible = false;
            linkLabelError.LinkClicked += new LinkLabelLinkClickedEventHandler(LinkLabelError_LinkClicked);
            // 
            // pnlProgress
            // 
            pnlProgress.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            pnlProgress.Controls.Add(lblTimeEnd);
            pnlProgress.Controls.Add(label3);
            pnlProgress.Controls.Add(lblTimeLeft);
            pnlProgress.Controls.Add(lblTimePass);
            pnlProgress.Controls.Add(label2);
            pnlProgress.Controls.Add(label1);
            pnlProgress.Location = new Point(12, 294);
            pnlProgress.Name = "pnlProgress";
            pnlProgress.Size = new Size(683, 19);
            pnlProgress.TabIndex = 5;
            // 
            // lblTimeEnd
            // 
            lblTimeEnd.AutoSize = true;
            lblTimeEnd.Location = new Point(600, 0);
            lblTimeEnd.Name = "lblTimeEnd";
            lblTimeEnd.Size = new Size(75, 13);
            lblTimeEnd.TabIndex = 5;
            lblTimeEnd.Text = "Идет подсчет";
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Location = new Point(485, 0);
            label3.Name = "label3";
            label3.Size = new Size(108, 13);
            label3.TabIndex = 4;
            label3.Text = "Время завершения:";
            // 
            // lblTimeLeft
            // 
            lblTimeLeft.AutoSize = true;
            lblTimeLeft.Location = new Point(355, 0);
            lblTimeLeft.Name = "lblTimeLeft";
            lblTimeLeft.Size = new Size(75, 13);
            lblTimeLeft.TabIndex = 3;
            lblTimeLeft.Text = "Идет подсчет";
            // 
            // lblTimePass
            // 
            lblTimePass.AutoSize = true;
            lblTimePass.Location = new Point(106, 0);
            lblTimePass.Name = "lblTimePass";
            lblTimePass.Size = new Size(75, 13);
            lblTimePass.TabIndex = 2;
            lblTimePass.Text = "Идет подсчет";
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(243, 0);
            label2.Name = "label2";
            label2.Size = new Size(106, 13);
            label2.TabIndex = 1;
            label2.Text = "Осталось времени:";
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new Point(3, 0);
            label1.Name = "label1";
            label1.Size = new Size(97, 13);
            label1.TabIndex = 0;
            label1.Text = "Прошло времени:";
            // 
            // pbProcess
            // 
            pbProcess.Location = new Point(12, 314);
            pbProcess.Name = "pbProcess";
            pbProcess.Size = new Size(683, 15);
            pbProcess.TabIndex = 6;
            // 
            // Progress
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(707, 370);
            Controls.Add(pbProcess);
            Controls.Add(pnlProgress);
            Controls.Add(linkLabelError);
            Controls.Add(btnClose);
            Controls.Add(txtLog);
            Cursor = Cursors.Arrow;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "Progress";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Progress";
            FormClosed += new FormClosedEventHandler(progress_FormClosed);
            pnlProgress.ResumeLayout(false);
            pnlProgress.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
