/*
 * Runs a LongProcess on a worker thread and shows its progress: a percentage bar, begin, finish
 * and remaining times, and a timestamped log that can be saved to a text file. StartProcess starts
 * ThreadProc, which raises the start event on the UI thread, runs process.Do on the worker thread
 * and then finishes on the UI thread. The process reports through OnProgress, which copies the
 * pause and stop requests set by the buttons into the event args and moves display work onto the
 * UI thread. Every log write goes through loggingMutex, and closing takes the same mutex before it
 * sets isClosed, so no write is cut off halfway.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Runtime;
using System.Threading;
using System.Windows.Forms;

using OBVEVO.Common.CS.Common;
using System.Drawing;

namespace OBVEVO.Common.CS
{
    public class UCProgress : UserControl
    {
        #region Форма

        private CheckBox cBoxShowInfo;
        private TextBox textBoxTimeToFinish;
        private TextBox textBoxFinishDate;
        private TextBox textBoxBeginDate;
        private TextBox textBoxLog;
        private Label lblTimeToFinish;
        private Label lblFinish;
        private Label lblBegin;
        private Label lblPercents;
        private ProgressBar progressBar;

        private bool pauseWanted;
        private bool stopWanted;
        private bool isClosed;
        public bool ShowInfoMessages;

        /// <summary>
        /// Handler bound to OnProgress. It is created in the constructor in eager mode, or on each
        /// SetProcess call in lazy mode, and is used both to subscribe to and to unsubscribe from
        /// the process.
        /// </summary>
        private ProgressHandler PHandler;
        private Thread thread;
        private LongProcess process = null;

        private TimeEstimator myTimeEstimator;

        private Button btnSave;
        private Button btnFinish;
        private Button btnPause;
        private Button btnClose;

        /// <summary>
        /// Distance from the Finish button's left edge to the control's right edge, measured before
        /// the constructor shifts the buttons; ShowCloseButton uses it to move Finish back.
        /// </summary>
        private int widthRightOffset;
        /// <summary>
        /// In lazy mode the process starts as soon as SetProcess is called; otherwise it starts
        /// when the control loads.
        /// </summary>
        private bool isLazyProcess;

        /// <summary>
        /// Count of lines written to the text box; every hundredth line triggers a full reload from
        /// m_sb.
        /// </summary>
        private int log_messages_displayed;

        private StopHandler stopEvent;
        public event StopHandler m_StopEvent
        {
            add
            {
                // Lock-free subscription: read the current delegate, build the combined one, and
                // swap it in only if the field still holds what was read. If another thread
                // changed it in the meantime, retry with the newer value.
                StopHandler prevHandler;
                StopHandler currHandler = stopEvent;
                do
                {
                    prevHandler = currHandler;
                    StopHandler newHandler = (StopHandler)Delegate.Combine(prevHandler, value);
                    currHandler = System.Threading.Interlocked.CompareExchange(ref stopEvent, newHandler, prevHandler);
                }
                while (currHandler != prevHandler);
            }
            remove
            {
                // Same compare-and-swap retry as in add, using Delegate.Remove.
                StopHandler prevHandler;
                StopHandler currHandler = stopEvent;
                do
                {
                    prevHandler = currHandler;
                    StopHandler newHandler = (StopHandler)Delegate.Remove(prevHandler, value);
                    currHandler = System.Threading.Interlocked.CompareExchange(ref stopEvent, newHandler, prevHandler);
                }
                while (currHandler != prevHandler);
            }
        }

        private StartHandler startEvent;
        public event StartHandler m_StartEvent
        {
            add
            {
                StartHandler prevHandler;
                StartHandler currHandler = startEvent;
                do
                {
                    prevHandler = currHandler;
                    StartHandler newHandler = (StartHandler)Delegate.Combine(prevHandler, value);
                    currHandler = System.Threading.Interlocked.CompareExchange(ref startEvent, newHandler, prevHandler);
                }
                while (currHandler != prevHandler);
            }
            remove
            {
                StartHandler prevHandler;
                StartHandler currHandler = startEvent;
                do
                {
                    prevHandler = currHandler;
                    StartHandler newHandler = (StartHandler)Delegate.Remove(prevHandler, value);
                    currHandler = System.Threading.Interlocked.CompareExchange(ref startEvent, newHandler, prevHandler);
                }
                while (currHandler != prevHandler);
            }
        }

        public void ShowCloseButton()
        {
            this.btnClose.Visible = true;
            // With the designer width 502 and offset 206, deltaBtnClose is 296 and deltaBtnFinish
            // is 396 - 296 = 100. So Pause moves from 296 back to 196, Finish from 396 back to
            // 296, and the slot Close occupies is free again.
            int deltaBtnClose = this.Size.Width - widthRightOffset;
            int deltaBtnFinish = btnClose.Location.X - deltaBtnClose;

            btnPause.Location = new System.Drawing.Point(btnPause.Location.X - deltaBtnFinish, btnPause.Location.Y);
            btnFinish.Location = new System.Drawing.Point(deltaBtnClose, btnFinish.Location.Y);
        }
        #endregion
        #region Конструкторы

        public UCProgress() : this(false) {}
        #endregion

        /// <summary>
        /// Serialises log writes across threads and against closing; m_sb holds the full log text
        /// so the box can be reloaded from it.
        /// </summary>
        private Mutex loggingMutex = new Mutex();
        private StringBuilder m_sb = new StringBuilder();

        public UCProgress(bool isLazyProcess)
        {
            this.isLazyProcess = isLazyProcess;
            InitializeComponent();
            DateTime timeStart = DateTime.Now;
            textBoxBeginDate.Text = timeStart.ToLongTimeString();
            myTimeEstimator = new TimeEstimator(timeStart);
            if (!isLazyProcess)
                this.PHandler = new ProgressHandler(OnProgress);
            btnClose.Visible = false;
            // Measured before the shift below: 502 - 296 = 206.
            this.widthRightOffset=this.Size.Width-this.btnFinish.Location.X;
            // Close starts hidden, so Pause and Finish each move right by the Close-Finish gap
            // (396 - 296 = 100) to fill its place.
            int as_it_was = this.btnClose.Location.X-this.btnFinish.Location.X;
            this.btnPause.Location = new System.Drawing.Point(btnPause.Location.X + as_it_was, btnPause.Location.Y);
            this.btnFinish.Location = new System.Drawing.Point(btnFinish.Location.X + as_it_was, btnFinish.Location.Y);
        }

        public void SetEnabledControl(bool isEnabled)
        {
            btnFinish.Enabled = btnPause.Enabled = cBoxShowInfo.Enabled = this.progressBar.Enabled = isEnabled;
        }

        public void SetEnabledCloseButton(bool isEnabled)
        {
            btnClose.Enabled = isEnabled;
        }

        public void SetProcess(LongProcess process)
        {
            // Resets the request flags and the Pause button so a control reused for a new process
            // starts unpaused.
            this.pauseWanted = false;
            this.stopWanted = false;
            this.isClosed = false;
            this.btnPause.Text = "Приостановить";
            this.btnPause.Enabled = true;
            //=== перерегистрация событий ====
            if (isLazyProcess)
                this.PHandler = new ProgressHandler(OnProgress);
            // In eager mode this must happen before the control loads, because loading starts the
            // thread that calls process.Do.
            this.process = process;
            // Removing before adding keeps the handler from being registered twice when the same
            // process is set again.
            this.process.ProgressEvent -= this.PHandler;
            this.process.ProgressEvent += this.PHandler;
            //=== автоматический запуск процесса для lazyprocess
            if (isLazyProcess)
                StartProcess();
        }

        public static UCProgress CreateWithCloseButton()
        {
            // ShowCloseButton also moves Pause and Finish back from the shifted positions the
            // constructor gave them.
            UCProgress ucProgress = new UCProgress();
            ucProgress.ShowCloseButton();
            return ucProgress;
        }

        /// <summary>
        /// Updates the finish-time and time-left boxes from the estimator; OnProgress calls it on
        /// the UI thread.
        /// </summary>
        private void FillEstimatedTime(long items_processed, long items_willprocess)
        {
            myTimeEstimator.Estimate(items_processed, items_willprocess);
            textBoxFinishDate.Text = myTimeEstimator.timeFinished.ToLongTimeString();
            textBoxTimeToFinish.Text = myTimeEstimator.timeLeft.ToLongTimeString();
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }


        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.textBoxLog = new System.Windows.Forms.TextBox();
            this.lblPercents = new System.Windows.Forms.Label();
            this.btnPause = new System.Windows.Forms.Button();
            this.btnFinish = new System.Windows.Forms.Button();
            this.textBoxBeginDate = new System.Windows.Forms.TextBox();
            this.lblBegin = new System.Windows.Forms.Label();
            this.lblFinish = new System.Windows.Forms.Label();
            this.textBoxFinishDate = new System.Windows.Forms.TextBox();
            this.textBoxTimeToFinish = new System.Windows.Forms.TextBox();
            this.lblTimeToFinish = new System.Windows.Forms.Label();
            this.cBoxShowInfo = new System.Windows.Forms.CheckBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.SuspendLayout();

            // progressBar
            this.progressBar.Anchor = ((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right);
            this.progressBar.Location = new System.Drawing.Point(16, 42);
            this.progressBar.Name = "progressBar";
            this.progressBar.Size = new System.Drawing.Size(432, 23);
            this.progressBar.TabIndex = 0;

            // txtLogText
            this.textBoxLog.Anchor = ((((AnchorStyles.Top | AnchorStyles.Bottom)
                | AnchorStyles.Left)
                | AnchorStyles.Right));
            this.textBoxLog.Location = new System.Drawing.Point(16, 77);
            this.textBoxLog.Multiline = true;
            this.textBoxLog.Name = "txtLogText";
            this.textBoxLog.ReadOnly = true;
            this.textBoxLog.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxLog.Size = new System.Drawing.Size(472, 42);
            this.textBoxLog.TabIndex = 1;
            this.textBoxLog.Text = "";
            this.textBoxLog.WordWrap = false;

            // lblPercents
            this.lblPercents.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.lblPercents.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblPercents.Location = new System.Drawing.Point(456, 46);
            this.lblPercents.Name = "lblPercents";
            this.lblPercents.Size = new System.Drawing.Size(32, 16);
            this.lblPercents.TabIndex = 4;
            this.lblPercents.Text = "0 %";
            this.lblPercents.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;

            // btnPause
            this.btnPause.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Right));
            this.btnPause.Location = new System.Drawing.Point(196, 160);
            this.btnPause.Name = "btnPause";
            this.btnPause.Size = new System.Drawing.Size(92, 23);
            this.btnPause.TabIndex = 5;
            this.btnPause.Text = "Приостановить";
            this.btnPause.Click += new System.EventHandler(btnPause_Click);

            // btnFinish
            this.btnFinish.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Right));
            this.btnFinish.Enabled = false;
            this.btnFinish.Location = new System.Drawing.Point(296, 160);
            this.btnFinish.Name = "btnFinish";
            this.btnFinish.Size = new System.Drawing.Size(92, 23);
            this.btnFinish.TabIndex = 7;
            this.btnFinish.Text = "Завершить";
            this.btnFinish.Click += new System.EventHandler(btnFinish_Click);

            // textBoxBeginDate
            this.textBoxBeginDate.Location = new System.Drawing.Point(64, 12);
            this.textBoxBeginDate.Name = "textBoxBeginDate";
            this.textBoxBeginDate.ReadOnly = true;
            this.textBoxBeginDate.Size = new System.Drawing.Size(88, 20);
            this.textBoxBeginDate.TabIndex = 9;
            this.textBoxBeginDate.Text = "";

            // lblBegin
            this.lblBegin.Location = new System.Drawing.Point(16, 12);
            this.lblBegin.Name = "lblBegin";
            this.lblBegin.Size = new System.Drawing.Size(52, 20);
            this.lblBegin.TabIndex = 16;
            this.lblBegin.Text = "Начало:";
            this.lblBegin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            // lblFinish
            this.lblFinish.Location = new System.Drawing.Point(163, 12);
            this.lblFinish.Name = "lblFinish";
            this.lblFinish.Size = new System.Drawing.Size(72, 20);
            this.lblFinish.TabIndex = 17;
            this.lblFinish.Text = "Окончание:";
            this.lblFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            // textBoxFinishDate
            this.textBoxFinishDate.Location = new System.Drawing.Point(228, 12);
            this.textBoxFinishDate.Name = "textBoxFinishDate";
            this.textBoxFinishDate.ReadOnly = true;
            this.textBoxFinishDate.Size = new System.Drawing.Size(88, 20);
            this.textBoxFinishDate.TabIndex = 18;
            this.textBoxFinishDate.Text = "";

            // textBoxTimeToFinish
            this.textBoxTimeToFinish.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.textBoxTimeToFinish.Location = new System.Drawing.Point(400, 12);
            this.textBoxTimeToFinish.Name = "textBoxTimeToFinish";
            this.textBoxTimeToFinish.ReadOnly = true;
            this.textBoxTimeToFinish.Size = new System.Drawing.Size(88, 20);
            this.textBoxTimeToFinish.TabIndex = 19;
            this.textBoxTimeToFinish.Text = "";

            // lblTimeToFinish
            this.lblTimeToFinish.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
            this.lblTimeToFinish.Location = new System.Drawing.Point(341, 12);
            this.lblTimeToFinish.Name = "lblTimeToFinish";
            this.lblTimeToFinish.Size = new System.Drawing.Size(61, 20);
            this.lblTimeToFinish.TabIndex = 20;
            this.lblTimeToFinish.Text = "Осталось:";
            this.lblTimeToFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            // cBoxShowInfo
            this.cBoxShowInfo.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Left));
            this.cBoxShowInfo.Checked = true;
            this.cBoxShowInfo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cBoxShowInfo.Location = new System.Drawing.Point(16, 128);
            this.cBoxShowInfo.Name = "cBoxShowInfo";
            this.cBoxShowInfo.Size = new System.Drawing.Size(340, 24);
            this.cBoxShowInfo.TabIndex = 21;
            this.cBoxShowInfo.Text = "Показывать подробную информацию на каждый элемент";
            this.cBoxShowInfo.CheckedChanged += new System.EventHandler(cBoxShowInfo_CheckedChanged);

            // btnSave
            this.btnSave.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Left));
            this.btnSave.Location = new System.Drawing.Point(16, 160);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(120, 23);
            this.btnSave.TabIndex = 22;
            this.btnSave.Text = "Сохранить журнал ..";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click_2);

            // btnClose
            this.btnClose.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Right));
            this.btnClose.Enabled = false;
            this.btnClose.Location = new System.Drawing.Point(396, 160);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(92, 23);
            this.btnClose.TabIndex = 23;
            this.btnClose.Text = "Закрыть";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);

            // UCProgress
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(502, 192);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.cBoxShowInfo);
            this.Controls.Add(this.textBoxTimeToFinish);
            this.Controls.Add(this.textBoxFinishDate);
            this.Controls.Add(this.textBoxBeginDate);
            this.Controls.Add(this.textBoxLog);
            this.Controls.Add(this.lblTimeToFinish);
            this.Controls.Add(this.lblFinish);
            this.Controls.Add(this.lblBegin);
            this.Controls.Add(this.btnFinish);
            this.Controls.Add(this.btnPause);
            this.Controls.Add(this.lblPercents);
            this.Controls.Add(this.progressBar);
            this.Name = "UCProgress";
            this.Size = new System.Drawing.Size(502, 192);
            this.Load += new System.EventHandler(this.FormCopy_Load);
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Signature used to re-enter OnProgress through Invoke on the UI thread.
        /// </summary>
        private delegate void ProgressHandlerPause(ProgressStopPauseEventArgs e);

        public void OnProgress(ProgressStopPauseEventArgs e)
        {
            // The flags are written into the args before marshalling. Invoke is synchronous, so
            // the worker thread that raised the event reads the user's pause and stop requests
            // once this returns.
            e.m_Pause = pauseWanted;
            e.m_Stop = stopWanted;
            if (this.InvokeRequired)
            {
                this.Invoke(new ProgressHandlerPause(OnProgress), e);
                return;
            }

            ProgressEventArgs pea = e as ProgressEventArgs;
            if (pea != null && !isClosed)
            {
                int percentage = pea.Percent;
                // Setting the bar only when the value changes avoids a redraw for every item.
                if (percentage != this.progressBar.Value)
                {
                    progressBar.Value = percentage;
                    lblPercents.Text = String.Format("{0}%", percentage);
                }

                // Info messages are logged only in verbose mode. Start messages are marked with an
                // opening brace, finish messages with a closing brace, and any other kind with
                // exclamation marks.
                if (pea is InfoProgressEventArgs)
                {
                    if (ShowInfoMessages)
                        Log(pea.MessageText, "   ");
                }
                else
                {
                    string prefix;
                    if (pea is StartProgressEventArgs)
                        prefix = " { ";
                    else if (pea is FinishProgressEventArgs)
                        prefix = " } ";
                    else
                        prefix = " !!! ";
                    Log(pea.MessageText, prefix);
                }

                // Example: item index 9 of 100 gives 10 processed and 91 remaining; after 20
                // seconds the estimate is 91 × 20 / 10 = 182 seconds left.
                FillEstimatedTime(pea.m_CurrentItem + 1, pea.m_CountItems - pea.m_CurrentItem);
            }
        }

        public delegate void StartHandler();
        public delegate void StopHandler();

        private delegate void FillDelegate(long items_processed, long items_willprocess);
        private delegate void LogWriteDelegate(TextBox txtLog, string message, string prefix, bool force_refresh);

        /// <summary>
        /// Лог для одной формы копирования
        /// </summary>
        private void Log(TextBox output, String text, String prefix, bool force_refresh)
        {
            // Once closing has set isClosed, messages are dropped from both the buffer and the
            // box.
            if(!isClosed)
            {
                DateTime now = DateTime.Now;
                // The buffer receives every line, even between reloads, so it always holds the
                // complete log.
                m_sb.Append(now.ToString());
                m_sb.Append(" -");
                m_sb.Append(prefix);
                m_sb.Append(" ");
                m_sb.Append(text);
                m_sb.Append("\r\n");
                try
                {
                    output.AppendText(now.ToString());
                    output.AppendText(" -");
                    output.AppendText(prefix);
                    output.AppendText(" ");
                    output.AppendText(text);
                    output.AppendText("\r\n");
                    log_messages_displayed++;
                    // Every hundredth message, or on a forced refresh, the box is reloaded from
                    // the full buffer so its contents match m_sb again.
                    if ((this.log_messages_displayed % 100 == 0) || (force_refresh))
                        output.Text = m_sb.ToString();
                    output.Refresh();
                    // Moving the caret to the end and scrolling keeps the newest line visible.
                    output.Select(output.TextLength, 0);
                    output.ScrollToCaret();
                }
                catch (ObjectDisposedException ex)
                {
                    // A disposed TextBox after a stop request is expected when the control closes
                    // while the worker is still logging. Any other disposed object is rethrown.
                    if (!(ex.ObjectName == "TextBox" && this.stopWanted))
                        throw ex;
                }
            }
        }

        private void Log(TextBox txtLog, String message, String prefix)
        {
            log(txtLog, message, prefix, false);
        }

        /// <summary>
        /// Every other overload reaches the four-argument Log through this mutex-guarded entry.
        /// </summary>
        private void log(TextBox txtLog, String message, String prefix, bool force_refresh)
        {
            if (loggingMutex != null)
            {
                loggingMutex.WaitOne();// спим до получения доступа в многопотоке
                Log(txtLog, message, prefix, force_refresh);
                loggingMutex.ReleaseMutex();// разрешаем доступ
            }
        }

        /// <summary>
        /// Сообщение в лог без префикса.
        /// </summary>
        /// <param name="txtLog"></param>
        /// <param name="message"></param>
        /// <param name="force_refresh"></param>
        private void Log(TextBox txtLog, String message, bool force_refresh)
        {
            log(txtLog, message, "", force_refresh); 
        }

        private void Log(TextBox txtLog, String message)
        {
            Log(txtLog, message, false);; 
        }

        /// <summary>
        /// Overloads named log force a full reload of the box from the buffer; those named Log do
        /// not, unless force_refresh is passed as true.
        /// </summary>
        private void log(TextBox txtLog, String message)
        {
            Log(txtLog, message, true);
        }

        private void Log(String message) { Log(textBoxLog, message); }
        private void Log(String message, String prefix) { Log(textBoxLog, message, prefix); }
        private void log(String message) { Log(textBoxLog, message, true); }
        private void log(String message, String prefix) { log(textBoxLog, message, prefix, true); }

        #region Обработчики кнопок и элементов управления формы

        /// <summary>
        /// Toggles pause. Finish is enabled only while paused, so stopping early requires pausing
        /// first. The process sees the flag on its next progress report.
        /// </summary>
        private void btnPause_Click(object sender, EventArgs e)
        {
            if (!pauseWanted)
            {
                log(String.Format("Приостановлено (выполнено {0}%)", progressBar.Value));
                this.pauseWanted = true;
                this.btnPause.Text = "Возобновить";
                this.btnFinish.Enabled = true;
            }
            else
            {
                log("Возобновлено");
                this.pauseWanted = false;
                this.btnPause.Text = "Приостановить";
                this.btnFinish.Enabled = false;
            }
        }

        /// <summary>
        /// Requests a stop and closes the host form; ParentForm must exist, so the control has to
        /// sit on a form.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            log(String.Format("Закрыто (выполнено {0}%)", progressBar.Value));
            this.stopWanted = true;
            this.btnPause.Enabled = false;
            this.btnFinish.Enabled = false;
            this.btnClose.Enabled = false;
            this.ParentForm.Close();
        }
        /// <summary>
        /// Re-enables Close and notifies stop subscribers; it runs on the UI thread, called from
        /// the Finish handler or at the end of the process.
        /// </summary>
        private void StopEvent()
        {
            btnClose.Enabled = true;
            if (stopEvent != null)
                stopEvent();
        }
        private void StartEvent()
        {
            btnClose.Enabled = false;
            if (startEvent != null)
                startEvent();
        }

        /// <summary>
        /// After the user confirms, sets the stop flag that OnProgress passes to the process on its
        /// next report.
        /// </summary>
        private void btnFinish_Click(object sender, EventArgs e)
        {
            int percent = progressBar.Value;
            string message = String.Format("Вы действительно желаете остановить процесс досрочно\r\n" +
                " (выполнено только {0}% и после завершения процесс нельзя будет продолжить с того же места)", percent);
            if (AlertCS.YesNo(this, message))
            {
                log("Остановлено");
                this.stopWanted = true;
                this.btnPause.Enabled = false;
                this.btnFinish.Enabled = false;
                StopEvent();
            }
        }
        private delegate void SynchInvokeFinish();
        /// <summary>
        /// Called on the worker thread after process.Do returns. It moves to the UI thread, then
        /// disables Pause and Finish, raises stop, logs the end and sets the bar to 100% whether or
        /// not the process reported it.
        /// </summary>
        private void LongProcess_Finish()
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new SynchInvokeFinish(LongProcess_Finish));
            }
            else
            {
                this.btnPause.Enabled = false; // кнопка "Приостановить"
                this.btnFinish.Enabled = false; // кнопка "Завершить"
                this.StopEvent();
                log("Конец", " }}");
                this.progressBar.Value = 100;
                this.lblPercents.Text = "100%";
            }
        }


        /// <summary>
        /// Запуск процесса в отдельном потоке
        /// </summary>
        public void ThreadProc()
        {
            // The start event and the first log line run synchronously on the UI thread before the
            // process begins, so Close is disabled before any work happens.
            this.Invoke((MethodInvoker)delegate
            {
                StartEvent();
                log("Запуск", " {{");
            });
            // Runs on the worker thread; progress reaches the UI only through OnProgress.
            this.process.Do();
            LongProcess_Finish();
        }

        public void StartProcess()
        {
            this.thread = new Thread(new ThreadStart(this.ThreadProc));
            this.thread.Start();
        }

        /// <summary>
        /// Copies ShowInfoMessages into the checkbox. When the value differs from the designer's
        /// checked default, this raises CheckedChanged, which logs the mode.
        /// </summary>
        private void FormCopy_Load(object sender, EventArgs e)
        {
            this.cBoxShowInfo.Checked = this.ShowInfoMessages;
            if(!isLazyProcess)
                    StartProcess();
        }

        /// <summary>
        /// Meant to handle the host form's Closing event. Setting stopWanted first makes the next
        /// progress report ask the process to stop. Taking the mutex waits for any log write in
        /// progress before isClosed blocks further writes, and then the handler is detached.
        /// </summary>
        public void FormProgress_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (loggingMutex != null)
            {
                stopWanted = true;
                loggingMutex.WaitOne();
                this.isClosed = true;
                loggingMutex.ReleaseMutex();
                this.process.ProgressEvent -= this.PHandler;
            }
        }

        private void cBoxShowInfo_CheckedChanged(object sender, EventArgs e)
        {
            ShowInfoMessages = cBoxShowInfo.Checked;
            String log = ShowInfoMessages ? "Включен многословный режим." : "Выключен многословный режим.";
            this.log(log, " !    ");
        }
        #endregion

        private void btnSave_Click_2(object sender, EventArgs e)
        {
            SaveFileDialog objSFDialog = new SaveFileDialog();
            objSFDialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*";
            // The default name is built from the current time as
            // day-month-year.hour.minute.second.
            String filename = String.Format("log-{0}.txt", DateTime.Now.ToString("dd-MM-yy.HH.mm.ss"));
            objSFDialog.FileName = filename;
            objSFDialog.RestoreDirectory = true;

            if(objSFDialog.ShowDialog(this) == DialogResult.OK) 
            {
                // Overwrites the chosen file with the box's text in the system's default ANSI code
                // page.
                using (StreamWriter sw = new StreamWriter(objSFDialog.FileName, false,Encoding.Default))
                    sw.Write(textBoxLog.Text);
            }
        }

        /// <summary>
        /// Extrapolates the remaining time linearly from the average time per processed item so
        /// far.
        /// </summary>
        private class TimeEstimator
        {
            public DateTime timeStart;
            public DateTime timeFinished;
            public DateTime timeLeft;

            public TimeEstimator(DateTime TimeStarted)
            {
                timeStart = TimeStarted;
            }

            public void Estimate(long items_processed, long items_willprocess)
            {
                DateTime currentTime = DateTime.Now;
                TimeSpan elapsedTime = (currentTime - timeStart);
                // Remaining time = remaining items × elapsed seconds ÷ processed items.
                double leftTime = items_willprocess * elapsedTime.TotalSeconds / items_processed;
                // An estimate too large for DateTime makes AddSeconds throw. The exception is
                // swallowed and the fields keep their earlier values, except that timeFinished can
                // update alone if only the second call throws.
                try
                {
                    timeFinished = currentTime.AddSeconds(leftTime);
                    // The remaining duration is stored as an offset from DateTime.MinValue so it
                    // can be shown with ToLongTimeString; that display drops whole days.
                    timeLeft = DateTime.MinValue.AddSeconds(leftTime);
                }
                catch (Exception)
                {
                    //цифры неадекватные
                }
            }
        }
    }
}
