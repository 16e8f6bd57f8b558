/*
 * Runs or follows a data exchange in a window, turning the transfer's text messages into a
 * coloured log, a progress bar and time labels. On Load it either builds and starts a DataTransfer
 * from its settings or, given an IAutoDataTransfer, subscribes to it and then starts it or joins a
 * run already going. Each message is split into source and text, logged, and fed to one
 * IProgressEstimate per planned operation. Percents and remaining times sit in arrays that share
 * the estimates' indices, and they are averaged or summed for display. Status strings set Result,
 * which the finish and closing handlers turn into closing and a DialogResult.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Linq;
using log4net;
using OBVEVO.Data.BO;
using ProgressReporting;
using MeetingEstimates;
using EmailAndPropertyEstimates;

namespace OBVEVO.DataExchange.DataTransferForm
{
    /// <summary>
    /// The form moves through Load, StartDataExchange, event-driven updates, a finish handler, then
    /// FormClosing and FormClosed. iCheker and iCheker4 together track which planned operation the
    /// incoming lines belong to.
    /// </summary>
    public class DataTransferForm : Form
    {
        #region События

        /// <summary>
        /// Окончание процесса обмена данных: 
        /// - остановка системы, 
        /// - закрытие программы,
        /// - закрытие программы по завершении передачи данных.
        /// </summary>
        private const string FINISHED = "Закончили обновление данных.";

        /// <summary>
        /// Окончание процесса остановки передачи данных: 
        /// - успешная остановка обмена данных,
        /// - форма закрывается после этого.
        /// </summary>
        private const string DT_CANCEL = ".. обмен данными успешно остановлен.";

        /// <summary>
        /// Начало процесса остановки передачи данных: 
        /// - кнопка "Отмена" становится недоступной,
        /// - запрос на прерывание обмена данных.
        /// </summary>
        private const string CANCELLING = "Начало процесса остановки обмена данными (это может занять некоторое время)..";

        /// <summary>
        /// Произошла непредвиденная ошибка во время передачи данных.
        /// </summary>
        private const string DT_ERROR = "Произошла непредвиденная ошибка во время обмена данными.";

        /// <summary>
        /// Начало передачи данных на Витрину.
        /// </summary>
        private const string UPLOAD_TO_D = "Передаём данные на Витрину:";

        /// <summary>
        /// Начало передачи данных с Datamart.
        /// </summary>
        private const string DOWNLOAD_FROM_D = "Получаем данные от Bankro.TECH:";

        /// <summary>
        /// Начало синхронизации с Google календарём.
        /// </summary>
        private const string GOOGLE_CALENDAR_SYNC = "Синхронизация с Google календарём:";

        /// <summary>
        /// Начало загрузки новых сообщений с сайта ЕФРСБ.
        /// </summary>
        private const string EFRSB_MES_OPERATION = "Получение новых сообщений с сайта ЕФРСБ:";

        /// <summary>
        /// Начало учёта расходов с объявлений ЕФРСБ.
        /// </summary>
        private const string ELROLOR_OUTCOMES_OPERATION = "Учёт расходов на объявления ЕФРСБ";

        /// <summary>
        /// Отправка карточек должников, залогового имущества и РТК на витрину.
        /// </summary>
        private const string TO_D_BA = "Отправка объектов на витрину данных с целью подготовки к торгам:";

        /// <summary>
        /// Загрузка контрольно-диспетчерских лиц
        /// </summary>
        private const string CONTROLLER_DATA = "Загрузка информации о КДЛ:";

        /// <summary>
        /// Массив названий операций, при которых увеличивается суммарная шкала прогресса.
        /// </summary>
        private readonly string[] Operations;

        /// <summary>
        /// Массив количества прогресса операции
        /// </summary>
        private int[] ArrayProgress;

        /// <summary>
        /// Массив затраченого времени на 1 операцию
        /// </summary>
        private long[] arrayTime;

        /// <summary>
        /// Интерфейс для рассчёта прогресса выполнения каждой операции
        /// </summary>
        private IProgressEstimate[] estimates;
        #endregion

        #region components
        /// <summary>
        /// Read-only log box; every write goes through AddInfoMessageToBox or AddErrorMessageToBox.
        /// </summary>
        private System.Windows.Forms.RichTextBox DownloadingLogBox;
        private System.Windows.Forms.ProgressBar DownloadingProgressBar;
        /// <summary>
        /// Shares its position with btnClose; the start and finish handlers swap the Visible flags
        /// of the two buttons so only one of them shows.
        /// </summary>
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Panel DefaultPanel;
        private System.Windows.Forms.Label lblTimeLeftValue;
        private System.Windows.Forms.Label lblTimeLeft;
        private System.Windows.Forms.Label lblTimeOfBeginValue;
        private System.Windows.Forms.Label lblTimeOfBegin;
        private System.Windows.Forms.Label lblDataTransferTimeValue;
        private System.Windows.Forms.Label lblDataTransferTime;
        /// <summary>
        /// Ticks once a second (Interval 1000) to advance the elapsed-time label. It is started
        /// when the exchange starts and stopped on cancel or finish.
        /// </summary>
        private System.Windows.Forms.Timer timer1;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Made visible only in automatic mode, by DataTransferForm_Load.
        /// </summary>
        private System.Windows.Forms.Button btnContinue;
        #endregion

        #region Properties

        /// <summary>
        /// Показывает, является ли выполнение Обмена данными автоматическим
        /// </summary>
        bool IsAutomatic { get { return autoDataTransfer != null; } }

        /// <summary>
        /// Свойство для возвращения результата завершения формы
        /// </summary>
        public DataTransferResult Result { get; private set; }

        #endregion

        #region Private fields & inner variables
        private static readonly ILog log = LogManager.GetLogger(typeof(DataTransferForm));

        /// <summary>
        /// Затраченное время в секундах
        /// </summary>
        private long secondsAverage = 0;

        /// <summary>
        /// Затраченное время в формате [DateTime]
        /// </summary>
        private DateTime AverageDateTime = DateTime.Now;

        /// <summary>
        /// Настройки данного обмена данными
        /// </summary>
        private DataTransferSettings dataTransferSettings = null;

        /// <summary>
        /// связанный обект автоматической передачи данных (если не null - передача данных автоматической)
        /// </summary>
        private IAutoDataTransfer autoDataTransfer = null;

        /// <summary>
        /// связанный обект ручной передачи данных (если не null - передача данных ручной)
        /// </summary>
        private DataTransfer manualDataTransfer = null;

        /// <summary>
        /// Индекс выполняемой операции
        /// </summary>
        private int iCheker = 0;

        /// <summary>
        /// Напоминает, какая операция выполняется на данный момент
        /// нужна для учёта затраченного времени между запусками операций
        /// </summary>
        private int iCheker4 = 0;

        /// <summary>
        /// С целью синхронизации потоков для ArrayProgress,
        /// который вычисляет суммарный прогресс для прогрессБара
        /// </summary>
        private object obj_sync = new object();

        /// <summary>
        /// С целью синхронизации потоков
        /// для arrayTime,
        /// который вычисляет суммарное затраченное время на выполнение всех операций
        /// </summary>
        private object obj_time = new object();

        /// <summary>
        /// Закрывать форму по завершении обмена данными без ошибок
        /// </summary>
        private bool autoCloseIfNoError = false;
        #endregion

        #region Constructor

        /// <summary>
        /// Управляемая передача данных
        /// </summary>
        /// <param name="dtSettings"></param>
        public DataTransferForm(DataTransferSettings dtSettings)
        {
            InitializeComponent();

            // The settings may be null; if they are, neither the manual nor the automatic start
            // path does anything.
            this.dataTransferSettings = dtSettings;

            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;

            // A log line that contains any of these substrings counts as the start of a new
            // operation in AddMessage. Only membership matters there, not the order of this array.
            Operations = new string[]
            {
                UPLOAD_TO_D,
                DOWNLOAD_FROM_D,
                GOOGLE_CALENDAR_SYNC,
                EFRSB_MES_OPERATION,
                ELROLOR_OUTCOMES_OPERATION,
                "Проверка объявлений ЕФРСБ о введении процедуры",
                "Проверка объявлений ЕФРСБ о собраниях",
                "Проверка объявлений ЕФРСБ о получении требований кредитора",
                "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр",
                TO_D_BA,
                CONTROLLER_DATA,
            };

            secondsAverage = 0;
        }

        /// <summary>
        /// Управляемая передача данных с возможностью автозакрытия формы по завершению обмена данными без ошибок
        /// </summary>
        /// <param name="dtSettings"></param>
        /// <param name="autoCloseIfNoError"></param>
        public DataTransferForm(DataTransferSettings dtSettings, bool autoCloseIfNoError) : this(dtSettings)
        {
            // Read only by the DataExchangeFinishedAsync overload that receives a result; the
            // parameterless overload ignores it.
            this.autoCloseIfNoError = autoCloseIfNoError;
        }

        /// <summary>
        /// Автоматическая передача данных
        /// </summary>
        /// <param name="autoDataTransfer"></param>
        public DataTransferForm(IAutoDataTransfer autoDataTransfer, DataTransferSettings dtSettings) : this(dtSettings)
        {
            // Assigning this field is what makes IsAutomatic true for the rest of the form's life.
            // With the Result preset below, FormClosing reports OK unless AddError later sees
            // DT_CANCEL or DT_ERROR.
            this.autoDataTransfer = autoDataTransfer;
            // установка заглушки
            this.Result = DataTransferResult.OK;
        }

        #endregion

        #region Methods

        #region Вывод сообщения в DataTransferForm

        /// <summary>
        /// Writes the grey source prefix of a log line. A non-empty source becomes "source - ", and
        /// the colour is switched back to black for the text that follows. An empty source becomes
        /// 22 spaces, so continuation lines line up with prefixed ones. For example, the
        /// "dd.MM.yyyy HH:mm:ss" prefix built in the start-up catch blocks is 19 characters, and
        /// with " - " it is exactly 22.
        /// </summary>
        private void AddInfoMessage(string s)
        {
            if (!string.IsNullOrEmpty(s))
            {
                // The colour set here applies to the prefix appended on the next line.
                this.DownloadingLogBox.SelectionColor = System.Drawing.Color.DimGray;
                this.DownloadingLogBox.AppendText(string.Format("{0} - ", s));
                this.DownloadingLogBox.SelectionColor = System.Drawing.Color.Black;

            }
            else
            {
                this.DownloadingLogBox.AppendText(string.Format("{0}", " ".PadLeft(22)));

            }
        }

        /// <summary>
        /// Обработка информационного сообщения обмена данными
        /// </summary>
        /// <param name="message"></param>
        private void AddMessage(string message)
        {
            // A null message is treated as empty, so IndexOf and the comparisons below need no
            // null checks.
            if (string.IsNullOrEmpty(message))
                message = string.Empty;

            // Only the first tab separates source from text: for "A\tB\tC" the source is "A" and
            // the text is "B\tC". Without a tab the source stays empty, and the log line is
            // indented instead of prefixed.
            int tabIndex = message.IndexOf("\t");
            string partName = string.Empty;

            string line = string.Empty;
            if (tabIndex > -1)
            {
                partName = message.Substring(0, tabIndex);
                line = message.Substring(tabIndex + 1);
            }
            else
            {
                line = message;
            }

            // This only queues the text through BeginInvoke; the progress bookkeeping below does
            // not wait for it.
            this.AddInfoMessageToBox(partName, line);

            // iCheker is -1 only when AutoDataTransfer attached to a run that was already going,
            // so the current operation is not yet known. Each line is tried as a header until one
            // maps to a planned estimate.
            if (iCheker == -1)
            {
                this.CheckOperationsNum(line);
                if (iCheker != -1)
                {
                    // Operations before the identified one are treated as finished, with percent
                    // 100 and remaining time 0. For example, if the header maps to estimate index
                    // 3, entries 0, 1 and 2 are closed out.
                    for (int counter = 0; counter < iCheker; counter++)
                    {
                        this.OperationProgress(counter, 100);
                        this.CalculateTimeForProcess(counter, 0);
                    }
                    // The bar now reflects the operations just marked complete.
                    OverallProgress();//прогрессбар
                }
                // iCheker4 is the operation whose estimate receives the log lines. While no header
                // has been matched it is 0, and the estimate block below is skipped because
                // iCheker is still -1.
                iCheker4 = Math.Max(iCheker - 1, 0);
            }
            // The whole text must match exactly, so FINISHED with extra characters does not set
            // Result. Because of the else, a FINISHED line is never counted as a header.
            if (line == FINISHED)
            {
                // Apart from the automatic constructor's preset, this is the only place that sets
                // Result to OK.
                Result = DataTransferResult.OK;
            }

            else if (Operations.Any(op => line.Contains(op)))
            {
                // Any line containing an Operations substring advances the counter by one,
                // whichever operation it names. The index therefore follows the estimates list
                // only if headers arrive in the order UpdateProcessState built it. The counter
                // stops at the number of estimates, and nothing is counted while iCheker is -1.
                if (iCheker != -1 && iCheker < ArrayProgress.Length)
                {
                    iCheker++;

                    // The first header only starts operation 0. From the second header on, the
                    // current operation is closed out (100 percent, 0 time) and iCheker4 moves on.
                    // Headers 1, 2 and 3 give iCheker 1, 2, 3 and iCheker4 0, 1, 2. For a joined
                    // run whose header maps to index 2, the block above leaves iCheker 2 and
                    // iCheker4 1, and this block then makes them 3 and 2.
                    if (iCheker > 1)
                    {
                        this.OperationProgress(iCheker4, 100);
                        this.CalculateTimeForProcess(iCheker4, 0);
                        iCheker4++;
                    }
                }
                OverallProgress();//прогрессбар
            }
            //вычислении прогресса для каждой операции
            if ((estimates != null) && estimates.Length > 0 && iCheker != -1)
            {
                // Every line, header or not, is handed to the current operation's estimate. The
                // old values are kept so the arrays and labels change only when the estimate
                // changed. Lines that arrive before the first header go to estimate 0.
                int OldProgress = estimates[iCheker4].Progress;
                long OldTime = estimates[iCheker4].RemainTime;

                estimates[iCheker4].EstimateProgress(line);

                if (OldProgress != estimates[iCheker4].Progress)
                {
                    // OperationProgress ignores values outside 0..100 and entries already at 100,
                    // so an estimate cannot reopen a finished operation.
                    this.OperationProgress(iCheker4, estimates[iCheker4].Progress);
                    OverallProgress();//прогрессбар
                }
                if (OldTime != estimates[iCheker4].RemainTime)
                {
                    // The new remaining time replaces the stored one only while that stored value
                    // is not 0. The total label is then recomputed as the sum over all operations.
                    this.CalculateTimeForProcess(
                        iCheker4,
                        estimates[iCheker4].RemainTime);
                    this.ExecutedTimeForProcess();
                }
            }
        }

        /// <summary>
        /// Вывод информационного сообщения в метод класса [DataTransferForm]
        /// </summary>
        /// <param name="source"></param>
        /// <param name="message"></param>
        private void AddInfoMessageToBox(string source, string message)
        {
            // Appends the prefix, the text and a newline if one is missing, then scrolls to the
            // end. All of it runs later on the form's thread and is dropped if the handle is gone.
            ExecuteOperationWhenHandleIsCreated(() =>
            {
                AddInfoMessage(source);
                DownloadingLogBox.AppendText(message);
                if (!message.EndsWith("\n"))
                    DownloadingLogBox.AppendText("\n");
                DownloadingLogBox.ScrollToCaret();
            });
        }

        /// <summary>
        /// Вывод сообщения об ошибке в метод класса [DataTransferForm]
        /// </summary>
        /// <param name="message"></param>
        /// <param name="source"></param>
        private void AddErrorMessageToBox(string source, string message)
        {
            // Same layout as AddInfoMessageToBox, but the text is switched to red and back to
            // black, so the next message is not coloured.
            ExecuteOperationWhenHandleIsCreated(() =>
            {
                AddInfoMessage(source);
                DownloadingLogBox.SelectionColor = System.Drawing.Color.Red;
                DownloadingLogBox.AppendText(message);
                DownloadingLogBox.SelectionColor = System.Drawing.Color.Black;
                if (!message.EndsWith("\n"))
                    DownloadingLogBox.AppendText("\n");
                DownloadingLogBox.ScrollToCaret();
            });
        }
        #endregion

        #region Обновление общего прогресса выполнения обмена данными

        /// <summary>
        /// Shows the mean of the per-operation percents, truncated by integer division and clamped
        /// to 0..100; with no operations planned the bar shows 100. Example: percents {100, 50, 0,
        /// 0} sum to 150, and 150 / 4 gives 37.
        /// </summary>
        private void OverallProgress()
        {
            if (ArrayProgress.Length != 0)
            {
                int overall = ArrayProgress.Sum();
                overall /= ArrayProgress.Length;
                if (overall < 0)
                    overall = 0;
                else if (overall > 100)
                    overall = 100;
                this.OverallProcess(overall);
            }
            else
            {
                this.OverallProcess(100);
            }
        }

        /// <summary>
        /// Обновление общего прогресса выполнения обмена данными с помощью рассчитанного прогресса
        /// </summary>
        /// <param name="i"></param>
        private void OverallProcess(int i)
        {
            // The bar keeps the default 0..100 range, which is why OverallProgress clamps before
            // calling here. The lambda captures i, so each queued update uses its own value.
            Action action = () => DownloadingProgressBar.Value = i;
            ExecuteOperationWhenHandleIsCreated(action);
        }
        #endregion

        #region Учёт прогресса каждой операции

        /// <summary>
        /// Прогресс выполнения текущей операции
        /// </summary>
        /// <param name="counter"></param>
        /// <param name="progress"></param>
        private void OperationProgress(int counter, int progress)
        {
            // Writes to ArrayProgress happen under obj_sync. An entry changes only if progress is
            // within 0..100 and the entry is not already 100, so 100 is final for an operation.
            lock (obj_sync)
            {
                if (ArrayProgress.Length != 0)
                    if ((counter >= 0) && counter <= ArrayProgress.Length
                    && ArrayProgress[counter] != 100
                    && (progress >= 0)
                    && !(progress > 100))
                    {
                        ArrayProgress[counter] = progress;
                    }
            }
        }

        #endregion

        #region Учёт затраченного времени каждой операции

        /// <summary>
        /// Подсчёт затраченного времени
        /// </summary>
        private void ExecutedTimeForProcess()
        {
            // The remaining-time label shows the sum of the per-operation remaining times, clamped
            // to zero, or 0 when nothing is planned.
            if (arrayTime.Length != 0)
            {
                long amountTimeRemained = arrayTime.Sum();
                if (amountTimeRemained < 0)
                    amountTimeRemained = 0;
                this.EndWorkTime(amountTimeRemained);

            }
            else
            {
                this.EndWorkTime(0);

            }
        }

        /// <summary>
        /// Просчёт остаточного времени выполнения задачи
        /// </summary>
        /// <param name="counter"></param>
        /// <param name="remain"></param>
        private void CalculateTimeForProcess(int counter, long remain)
        {
            // Writes to arrayTime happen under obj_time. A stored 0 is final: once an operation is
            // closed out with 0, it ignores later estimates. Negative values are never stored.
            lock (obj_time)
            {
                if (arrayTime.Length != 0)
                    if ((counter >= 0) && counter <= arrayTime.Length
                    && arrayTime[counter] != 0
                    && remain >= 0)
                    {
                        arrayTime[counter] = remain;
                    }
            }
        }

        /// <summary>
        /// Вывод общего оставшегося времени выполнения обмена данными
        /// </summary>
        /// <param name="time"></param>
        private void EndWorkTime(long time)
        {
            Action action = () =>
            {
                // The TimeSpan constructor takes the total as ticks, and only Hours, Minutes and
                // Seconds are shown, so whole days are not part of the text. Example:
                // 36,000,000,000 ticks is one hour and shows as 01:00:00.
                TimeSpan span = new TimeSpan(time);
                lblTimeLeftValue.Text = string.Format("{0:00}:{1:00}:{2:00}", span.Hours, span.Minutes, span.Seconds);
            };
            ExecuteOperationWhenHandleIsCreated(action);
        }
        #endregion 

        #region Окончание передачи данных

        /// <summary>
        /// Окончание передачи данных
        /// </summary>
        private void DataExchangeFinishedAsync()
        {
            // Queues the UI reset and closes only when Result is Cancel, which AddError sets after
            // seeing DT_CANCEL. On success or error the window stays open with the Close button.
            this.DataExchangeFinished();

            if (Result == DataTransferResult.Cancel) { 
                Close();
            }
        }

        /// <summary>
        /// Decides by the result passed with the finish event: it closes on Cancel, and on OK only
        /// if the form was built with autoCloseIfNoError. &amp;&amp; binds tighter than ||, so
        /// Error never closes. Result itself is not changed here.
        /// </summary>
        private void DataExchangeFinishedAsync(DataTransferResult eResult)
        {
            this.DataExchangeFinished();

            if (eResult == DataTransferResult.OK && autoCloseIfNoError ||
                eResult == DataTransferResult.Cancel)
                Close();
        }

        /// <summary>
        /// Handlers are detached first, so no further messages are queued onto a closing form. In
        /// manual mode with a created transfer, closing always calls CancelStart and reports
        /// Cancel, whatever Result says. In automatic mode the transfer is left running, and Result
        /// alone decides between OK and Cancel.
        /// </summary>
        private void DataTransferForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // закрытие окна до закрытия формы
            DetachAutoEvents();
            if (!IsAutomatic)
            {
                if (manualDataTransfer != null)
                {
                    manualDataTransfer.CancelStart();
                    this.DialogResult = DialogResult.Cancel;
                    return;
                }
            }

            if (Result == DataTransferResult.OK)
            {
                this.DialogResult = DialogResult.OK;
            }
            else 
                this.DialogResult = DialogResult.Cancel;

        }
        #endregion

        #region Изменения кнопок со статусом обмена данными

        /// <summary>
        /// Запрос на остановку передачи данных
        /// </summary>
        private void CancelDataExchange()
        {
            // Called from AddError when the transfer reports CANCELLING; the state change is
            // queued.
            ExecuteOperationWhenHandleIsCreated(CancellingAsync);
        }

        /// <summary>
        /// Запрос на начало работы передачи данных
        /// </summary>
        private void StartDataExchangeAsync()
        {
            ExecuteOperationWhenHandleIsCreated(StartDataExchangeWoAsync);
        }

        /// <summary>
        /// Окончание передачи данных
        /// </summary>
        private void DataExchangeFinished()
        {
            ExecuteOperationWhenHandleIsCreated(DataExchangeFinishedWoAsync);
        }


        /// <summary>
        /// Трансляция асинхронного метода остановки передачи данных
        /// </summary>
        private void CancellingAsync()
        {
            // Cancelling state: the bar drops to 0, Cancel and Continue are disabled and the
            // elapsed timer stops. The form then waits for DT_CANCEL and the finish event.
            DownloadingProgressBar.Value = 0;
            btnCancel.Enabled = false;
            btnContinue.Enabled = false;
            timer1.Stop();
        }

        /// <summary>
        /// Трансляция асинхронного метода начала передачи данных
        /// </summary>
        private void StartDataExchangeWoAsync()
        {
            // btnClose and btnCancel share one position. Their Visible flags are swapped here and
            // swapped back in DataExchangeFinishedWoAsync, so exactly one of them shows.
            btnClose.Enabled = false;
            btnClose.Visible = false;

            btnCancel.Enabled = true;
            btnCancel.Visible = true;

            DownloadingProgressBar.Value = 0;

            // AverageDateTime is the construction time in manual mode. In automatic mode
            // AutoDataTransfer replaces it with the user's stored data_exchange_finish before this
            // queued action runs.
            lblTimeOfBeginValue.Text = $"{AverageDateTime.Hour:00}:{AverageDateTime.Minute:00}:{AverageDateTime.Second:00}";
            timer1.Start();
        }

        /// <summary>
        /// Трансляция асинхронного метода окончания передачи данных
        /// </summary>
        private void DataExchangeFinishedWoAsync()
        {
            // Final UI state, reached even after a cancel or error: timer stopped, only Close
            // shown, remaining time 00:00:00 and the bar full. The start-up catch blocks also call
            // this directly.
            timer1.Stop();
            btnClose.Enabled = true;
            btnClose.Visible = true;
            btnCancel.Enabled = false;
            btnCancel.Visible = false;
            btnContinue.Visible = false;
            btnContinue.Enabled = false;
            
            ChangeTimeLeftAsync(0, 0, 0);

            DownloadingProgressBar.Value = 100;

            // Message and error handlers are removed here. The finish handler stays attached until
            // DetachAutoEvents runs on closing or disposal.
            if (IsAutomatic)
            {
                if (autoDataTransfer != null)
                {
                    autoDataTransfer.ErrorSent -= AddError;
                    autoDataTransfer.MessageSent -= AddMessage;
                }
            }
            else // Если обмен данными был запущен вручную
            {
                if (manualDataTransfer != null)
                {
                    manualDataTransfer.ErrorSent -= AddError;
                    manualDataTransfer.MessageSent -= AddMessage;
                }
            }
        }

        /// <summary>
        /// Removes the message, error and finish handlers from whichever transfer objects exist;
        /// FormClosing and Dispose both call it.
        /// </summary>
        private void DetachAutoEvents()
        {
            if (manualDataTransfer != null)
            {
                manualDataTransfer.MessageSent -= AddMessage;
                manualDataTransfer.ErrorSent -= AddError;
                manualDataTransfer.DataTransferFinished -= DataExchangeFinishedAsync;
            }
            if (autoDataTransfer != null)
            {
                autoDataTransfer.MessageSent -= AddMessage;
                autoDataTransfer.ErrorSent -= AddError;
                autoDataTransfer.DataExchangeFinished -= DataExchangeFinishedAsync;
            }
        }
        #endregion

        #region Старт обмена данными

        /// <summary>
        /// Запуск процесса обмена данных
        /// </summary>
        private void StartDataExchange()
        {
            // IsAutomatic depends only on which constructor was used.
            if (IsAutomatic)
            {
                AutoDataTransfer();
            }
            else
            {
                DataTransfer();
            }
        }

        /// <summary>
        /// Запуск ручной передачи данных
        /// </summary>
        private void DataTransfer()
        {
            // Without settings nothing starts, and none of the start or finish UI changes are
            // made.
            if (this.dataTransferSettings != null)
            {
                try
                {
                    this.manualDataTransfer = new DataTransfer(this.dataTransferSettings);
                    this.manualDataTransfer.MessageSent += AddMessage;
                    this.manualDataTransfer.ErrorSent += AddError;
                    this.manualDataTransfer.DataTransferFinished += DataExchangeFinishedAsync;

                    // UpdateProcessState must run before StartDataTransfer, because AddMessage and
                    // AddError read ArrayProgress, arrayTime and estimates as soon as messages
                    // arrive. iCheker 0 makes header counting start from the beginning. The next
                    // two calls show 0 percent (100 if nothing is planned) and the sum of the
                    // initial time estimates.
                    UpdateProcessState(this.dataTransferSettings);
                    iCheker = 0;
                    OverallProgress();
                    ExecutedTimeForProcess();

                    manualDataTransfer.StartDataTransfer();

                    StartDataExchangeAsync();
                }
                catch (Exception ex)
                {
                    // Undoes the subscriptions and drops the object, so FormClosing will not call
                    // CancelStart and will use Result instead. The two red lines carry the
                    // date-time prefix and then the exception message.
                    if (manualDataTransfer != null)
                    {
                        manualDataTransfer.MessageSent -= this.AddMessage;
                        manualDataTransfer.ErrorSent -= AddError;
                    }
                    manualDataTransfer = null;
                    AddErrorMessageToBox(string.Format("{0} {1}", DateTime.Now.ToString("dd.MM.yyyy"), DateTime.Now.ToString("HH:mm:ss")), "Произошла ошибка при подготовке к запуску обмена данных");
                    AddErrorMessageToBox(string.Format("{0} {1}", DateTime.Now.ToString("dd.MM.yyyy"), DateTime.Now.ToString("HH:mm:ss")), string.Format("Причина: {0}", ex.Message));
                    // Called directly rather than queued, because this path runs from Load on the
                    // form's own thread.
                    DataExchangeFinishedWoAsync();
                }
            }
        }

        /// <summary>
        /// Subscribes to the supplied transfer first. It then either attaches to a run already in
        /// progress (CurrentSettings set) or starts a new one with the form's settings. Nothing
        /// happens unless both the settings and the transfer object are present.
        /// </summary>
        private void AutoDataTransfer()
        {
            // старт автоматической передачи данных
            if (dataTransferSettings != null && autoDataTransfer != null)
            {
                try
                {
                    autoDataTransfer.MessageSent += AddMessage;
                    autoDataTransfer.ErrorSent += AddError;
                    autoDataTransfer.DataExchangeFinished += DataExchangeFinishedAsync;

                    // A run is already in progress, so the plan is built from that run's settings.
                    // iCheker -1 makes AddMessage recognise a header before it advances progress.
                    // The remaining time reads "вычисляется..." until an estimate reports a
                    // change.
                    if (autoDataTransfer.CurrentSettings != null)
                    {
                        UpdateProcessState(autoDataTransfer.CurrentSettings);
                        this.iCheker = -1;
                        this.lblTimeLeftValue.Text = "вычисляется...";
                    }
                    else
                    {
                        // No run yet: the preparation matches the manual path, and the plan is
                        // built before StartDataTransfer so early messages find the arrays ready.
                        UpdateProcessState(dataTransferSettings);
                        iCheker = 0;
                        OverallProgress();
                        ExecutedTimeForProcess();
                        autoDataTransfer.StartDataTransfer(this.dataTransferSettings);
                    }
                    var user = UserBO.GetById(autoDataTransfer.CurrentSettings.UserId);

                    if (user.User.Count > 0)
                    {
                        if (!user.User[0].Isdata_exchange_finishNull())
                        {
                            DateTime dt = DateTime.Now;
                            // The elapsed counter is seeded with whole seconds since the user's
                            // stored data_exchange_finish, and that moment is later shown as the
                            // start time. A value 90 seconds ago makes the elapsed label start at
                            // 00:01:30 and count on.
                            int seconds = (int)(dt - user.User[0].data_exchange_finish).TotalSeconds;
                            this.secondsAverage = seconds;
                            this.AverageDateTime = user.User[0].data_exchange_finish;
                        }
                    }
                    StartDataExchangeAsync();
                }
                catch (Exception)
                {
                    // Unlike the manual path, the transfer reference is kept and the exception
                    // text is not shown. The finish handler stays attached until DetachAutoEvents
                    // runs.
                    if (autoDataTransfer != null)
                    {
                        this.autoDataTransfer.MessageSent -= AddMessage;
                        this.autoDataTransfer.ErrorSent -= AddError;
                    }
                    AddErrorMessageToBox(string.Format("{0} {1}", DateTime.Now.ToString("dd.MM.yyyy"), DateTime.Now.ToString("HH:mm:ss")), "Произошла ошибка при подготовке к запуску обмена данных");
                    DataExchangeFinishedWoAsync();
                }
            }
        }

        /// <summary>
        /// Изменение состояния формы с учетом данных настроек
        /// </summary>
        /// <param name="str"></param>
        private void UpdateProcessState(DataTransferSettings str)
        {

            // Builds one estimate per planned operation, in a fixed order, from the flags in the
            // settings. CountProgress grows by exactly the number of estimates added, so
            // ArrayProgress, arrayTime and estimates always have the same length and share
            // indices.
            int iCounter = str.Procedures.Count();
            List<IProgressEstimate> list = new List<IProgressEstimate>();

            int CountProgress = 0;
            // The showcase and court-act operations are both planned if any procedure allows
            // sending anything to the Datamart. Each is sized by the total number of procedures.
            if (str.Procedures.Any(i =>
                i.AllowSendKmToDatamart ||
                i.AllowSendRegistryToDatamart ||
                i.AllowSendReportToDatamart ||
                i.AllowSendRttToDatamart))
            {
                CountProgress += 2;
                list.Add(new ShowcaseDataEstimate(iCounter));
                list.Add(new CourtActsEstimate(iCounter));
            }
            if (str.ShouldSyncWithGoogleCalendar)
            {
                CountProgress++;
                list.Add(new CalendarSyncEstimate());
            }
            if (str.DownloadEfrsbMessage)
            {
                CountProgress++;
                // Size is the procedure count divided by 100 with integer division, plus one: 0 to
                // 99 procedures give 1, and 250 give 3.
                int intNum = iCounter / 100 + 1;
                //Прогресс одна операция
                list.Add(new AnnouncementsEstimate(intNum));
            }
            // The same DownloadEfrsbMessage flag adds a second operation, so downloading messages
            // always counts as two entries.
            if (str.DownloadEfrsbMessage)
            {
                CountProgress++;
                //Прогресс одна операция
                list.Add(new TaskCreationEstimate(iCounter));
            }
            if (str.AddElrolorOutcomes)
            {
                CountProgress++;
                //Прогресс одна операция
               list.Add(new ProgressEstimator(iCounter));
            }
            if (str.AutomationEfrsbMessageInManagerProcedureProps)
            {
                CountProgress++;
                //Прогресс одна операция
                list.Add(new PropertiesTaskEstimate(iCounter));
            }
            if (str.AutomationEfrsbMessageInMeetingProps)
            {
                CountProgress++;
                //Прогресс одна операция
                list.Add(new MeetingTaskEstimate(iCounter));
            }
            if (str.Procedures.Any(i => i.SendKmForBidding))
            {
                // Sized by the number of procedures marked SendKmForBidding, not by the total.
                int size = str.Procedures.Where(i => i.SendKmForBidding).Count();
                CountProgress++;
                //Прогресс одна операция
                list.Add(new ProcedureSendEstimate(size));
            }

            if (str.LoadControlPersons)
            {
                CountProgress++;
                //Прогресс одна операция
                list.Add(new NullEstimate());
            }

            // Fresh arrays on each call discard any progress left from a previous plan.
            ArrayProgress = new int[CountProgress];

            for (int i = 0; i < ArrayProgress.Length; i++)
            {
                ArrayProgress[i] = 0;
            }

            estimates = list.ToArray();

            arrayTime = new long[CountProgress];

            for (int i = 0; i < arrayTime.Length; i++)
            {
                // Remaining times start at each estimate's own initial value, which
                // ExecutedTimeForProcess then sums for the label.
                arrayTime[i] = estimates[i].RemainTime;
            }
        }

        /// <summary>
        /// Перевод текущей операции в обработчик прогресса текущей операции
        /// </summary>
        /// <param name="iNum"></param>
        private void CheckOperationsNum(string iNum)
        {
            // Maps a header line to the index of the estimate that handles it; this is used only
            // while iCheker is -1. The first matching substring wins. A line matching no header,
            // or a header whose estimate is not planned, leaves iCheker unchanged. The other two
            // ЕФРСБ check names in Operations have no mapping here, and TaskCreationEstimate is
            // never selected.
            int i = -1;
            if (iNum.Contains(UPLOAD_TO_D))
            {
                i = GetIndexFromEstimates(typeof(ShowcaseDataEstimate));
            }
            else if (iNum.Contains(DOWNLOAD_FROM_D))
            {
                i = GetIndexFromEstimates(typeof(CourtActsEstimate));
            }
            else if (iNum.Contains(EFRSB_MES_OPERATION))
            {
                i = GetIndexFromEstimates(typeof(AnnouncementsEstimate));
            }
            else if (iNum.Contains(ELROLOR_OUTCOMES_OPERATION))
            {
                i = GetIndexFromEstimates(typeof(ProgressEstimator));
            }
            else if (iNum.Contains("Проверка объявлений ЕФРСБ о введении процедуры"))
            {
                i = GetIndexFromEstimates(typeof(PropertiesTaskEstimate));
            }
            else if (iNum.Contains("Проверка объявлений ЕФРСБ о собраниях"))
            {
                i = GetIndexFromEstimates(typeof(MeetingTaskEstimate));
            }
            else if (iNum.Contains(GOOGLE_CALENDAR_SYNC))
            {
                i = GetIndexFromEstimates(typeof(CalendarSyncEstimate));
            }
            else if (iNum.Contains(TO_D_BA))
            {
                i = GetIndexFromEstimates(typeof(ProcedureSendEstimate));
            }
            else if (iNum.Contains(CONTROLLER_DATA))
            {
                i = GetIndexFromEstimates(typeof(NullEstimate));
            }
            if (i == -1)
            {
                return;
            }

            iCheker = i;

        }
        
        /// <summary>
        /// Получение индекса операции согласно обработчику прогресса текущей операции
        /// </summary>
        /// <param name="wType"></param>
        /// <returns></returns>
        private int GetIndexFromEstimates(Type wType)
        {
            // Matches the exact runtime type, so a subclass of wType does not count. Returns the
            // first index found, or -1.
            for (int iCnt = 0; iCnt < this.estimates.Length; iCnt++)
            {
                IProgressEstimate est = estimates[iCnt];

                if (est.GetType().Equals(wType))
                {
                    return iCnt;
                }
            }
            return -1;
        }
        #endregion
        /// <summary>
        /// С целью очистки ресурсов
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Handlers are removed after the base disposal, so a transfer object that outlives the
            // form no longer holds its handlers.
            base.Dispose(disposing);
            this.DetachAutoEvents();
        }
        #endregion

        #region Вычисляемые параметры обмена данных 

        /// <summary>
        /// Изменение метки GUI
        /// </summary>
        public void ChangeTimeLeftAsync(int hour, int minutes, int seconds)
        {
            // Public entry for setting the remaining-time label from whole hours, minutes and
            // seconds; like the event-driven updates, it is queued on the form's thread.
            ExecuteOperationWhenHandleIsCreated(() => lblTimeLeftValue.Text = TimeFormat(hour, minutes, seconds));
        }

        #endregion
        /// <summary>
        /// Как должна быть названа метка с выводом времени
        /// </summary>
        /// <param name="hours"></param>
        /// <param name="minutes"></param>
        /// <param name="seconds"></param>
        /// <returns></returns>
        private string TimeFormat(int hours, int minutes, int seconds)
        {
            // Out-of-range parts are zeroed, not carried: (1, 75, 10) gives "01:00:10". Hours have
            // no upper bound, and more than 99 hours simply prints more digits.
            if (hours < 0)
                hours = 0;

            if (minutes < 0 || minutes >= 60)
                minutes = 0;

            if (seconds < 0 || seconds >= 60)
                seconds = 0;

            return string.Format("{0:00}:{1:00}:{2:00}", hours, minutes, seconds);

        }

        #region Form events subscribers
        private void DataTransferForm_Load(object sender, EventArgs e)
        {
            // The Continue button is offered only in automatic mode, where closing leaves the
            // transfer running.
            btnContinue.Visible = IsAutomatic;

            // A screen view named after the form title is reported before the exchange starts.
            var google_analytics = new Analytics.GoogleAnalytics();
            google_analytics.SendScreen(this.Text);

            // Starting from Load means the window handle already exists, so the BeginInvoke calls
            // made during start-up are not dropped.
            this.StartDataExchange();

        }

        /// <summary>
        /// Обработка сообщения об ошибке обмена данными
        /// </summary>
        /// <param name="message"></param>
        private void AddError(string message)
        {
            // Same source and text split as AddMessage. The text is then compared exactly with the
            // status strings: CANCELLING only switches the UI into the cancelling state, while
            // DT_CANCEL and DT_ERROR set Result for the finish and closing handlers.
            if (string.IsNullOrEmpty(message))
                message = string.Empty;

            int tabIndex = message.IndexOf("\t");
            string partName = string.Empty;
            string text = string.Empty;
            if (tabIndex > -1)
            {
                partName = message.Substring(0, tabIndex);
                text = message.Substring(tabIndex + 1);
            }
            else
            {
                text = message;
            }

            this.AddErrorMessageToBox(partName, text);

            if (text == CANCELLING)
            {
                this.CancelDataExchange();
            }
            else if (text == DT_CANCEL)
            {
                Result = DataTransferResult.Cancel;
            }
            else if (text == DT_ERROR)
            {
                Result = DataTransferResult.Error;
            }

            // Error lines also feed the current estimate, but unlike in AddMessage they are never
            // counted as operation headers.
            if ((estimates != null) && estimates.Length > 0 && iCheker != -1)
            {
                int OldProgress = estimates[iCheker4].Progress;
                long OldTime = estimates[iCheker4].RemainTime;

                estimates[iCheker4].EstimateProgress(text);

                if (OldProgress != estimates[iCheker4].Progress)
                {
                    this.OperationProgress(iCheker4, estimates[iCheker4].Progress);
                    OverallProgress();//прогрессбар
                }
                if (OldTime != estimates[iCheker4].RemainTime)
                {
                    this.CalculateTimeForProcess(
                        iCheker4,
                        estimates[iCheker4].RemainTime);
                    this.ExecutedTimeForProcess();
                }
            }
        }

        /// <summary>
        /// Просчёт затраченого времени на осуществление обмена данными
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            // Worked example: 3725 seconds gives h 1, m 2, s 5 and the label 01:02:05. The count
            // starts at 0 in manual mode, or at the seeded value in automatic mode.
            secondsAverage++;
            int h = (int)secondsAverage / 60 / 60;
            int m = (int)secondsAverage / 60 % 60;
            int s = (int)secondsAverage % 60;
            lblDataTransferTimeValue.Text = TimeFormat(h, m, s);
        }
        #endregion

        /// <summary>
        /// Обработка нажатия на кнопку ОТМЕНА - останов процесса обмена данными
        /// </summary>
        private void CancelDataExchange(object sender, EventArgs e)
        {
            // Only asks the transfer to stop. The window reacts later, when the transfer reports
            // CANCELLING and DT_CANCEL through ErrorSent.
            if (IsAutomatic)
            {
                if (autoDataTransfer != null)
                    autoDataTransfer.CancelDataTransfer();
            }
            else
            {
                if (manualDataTransfer != null)
                    manualDataTransfer.CancelStart();
            }
        }

        /// <summary>
        /// Обработка нажатия на кнопку ЗАКРЫТЬ
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            // Close is queued through BeginInvoke rather than called directly.
            ExecuteOperationWhenHandleIsCreated(Close);
        }

        /// <summary>
        /// Обработка нажатия на кнопку ПРОДОЛЖИТЬ ФОНОВО
        /// </summary>
        private void btnContinue_Click(object sender, EventArgs e)
        {
            // In automatic mode FormClosing only detaches the handlers, so the transfer goes on
            // without the window.
            Close();
        }

        /// <summary>
        /// After closing in manual mode, the form is also hidden when any procedure has AllowCTB
        /// set; otherwise nothing happens.
        /// </summary>
        private void DataTransferForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (!IsAutomatic)
            {
                if (dataTransferSettings.Procedures.Any(i => i.AllowCTB))
                    this.Hide();
                else
                    return;
            }
            else
                return;
        }

        #region Выполнение действия при наличии GUI
        /// <summary>
        /// Central route for queued UI changes: BeginInvoke queues the action on the thread that
        /// owns the window handle and returns at once. If the form is disposed or its handle does
        /// not exist yet, the exception is swallowed and the action is lost. A null action is
        /// ignored.
        /// </summary>
        private void ExecuteOperationWhenHandleIsCreated(Action action)
        {
            try
            {
                if (action != null)
                    BeginInvoke(action);
            }
            catch (ObjectDisposedException) {  }
            catch (InvalidOperationException) { }
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Designer layout: btnClose starts disabled, btnContinue starts hidden, the time-left
        /// label starts as "вычисляется..." and timer1 ticks every 1000 ms.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.DownloadingLogBox = new System.Windows.Forms.RichTextBox();
            this.DownloadingProgressBar = new System.Windows.Forms.ProgressBar();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.DefaultPanel = new System.Windows.Forms.Panel();
            this.btnContinue = new System.Windows.Forms.Button();
            this.lblDataTransferTimeValue = new System.Windows.Forms.Label();
            this.lblDataTransferTime = new System.Windows.Forms.Label();
            this.lblTimeOfBeginValue = new System.Windows.Forms.Label();
            this.lblTimeOfBegin = new System.Windows.Forms.Label();
            this.lblTimeLeftValue = new System.Windows.Forms.Label();
            this.lblTimeLeft = new System.Windows.Forms.Label();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.DefaultPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // DownloadingLogBox
            // 
            this.DownloadingLogBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.DownloadingLogBox.BackColor = System.Drawing.Color.White;
            this.DownloadingLogBox.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.DownloadingLogBox.Location = new System.Drawing.Point(9, 6);
            this.DownloadingLogBox.Margin = new System.Windows.Forms.Padding(2, 2, 2, 0);
            this.DownloadingLogBox.Name = "DownloadingLogBox";
            this.DownloadingLogBox.ReadOnly = true;
            this.DownloadingLogBox.Size = new System.Drawing.Size(602, 328);
            this.DownloadingLogBox.TabIndex = 3;
            this.DownloadingLogBox.TabStop = false;
            this.DownloadingLogBox.Text = "";
            // 
            // DownloadingProgressBar
            // 
            this.DownloadingProgressBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.DownloadingProgressBar.Location = new System.Drawing.Point(9, 361);
            this.DownloadingProgressBar.Margin = new System.Windows.Forms.Padding(2);
            this.DownloadingProgressBar.Name = "DownloadingProgressBar";
            this.DownloadingProgressBar.Size = new System.Drawing.Size(601, 18);
            this.DownloadingProgressBar.TabIndex = 2;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnCancel.Location = new System.Drawing.Point(536, 389);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(2);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.Click += new System.EventHandler(this.CancelDataExchange);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnClose.Enabled = false;
            this.btnClose.Location = new System.Drawing.Point(536, 389);
            this.btnClose.Margin = new System.Windows.Forms.Padding(2);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 2;
            this.btnClose.Text = "Закрыть";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // DefaultPanel
            // 
            this.DefaultPanel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.DefaultPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.DefaultPanel.Controls.Add(this.btnContinue);
            this.DefaultPanel.Controls.Add(this.lblDataTransferTimeValue);
            this.DefaultPanel.Controls.Add(this.lblDataTransferTime);
            this.DefaultPanel.Controls.Add(this.lblTimeOfBeginValue);
            this.DefaultPanel.Controls.Add(this.lblTimeOfBegin);
            this.DefaultPanel.Controls.Add(this.lblTimeLeftValue);
            this.DefaultPanel.Controls.Add(this.lblTimeLeft);
            this.DefaultPanel.Controls.Add(this.DownloadingLogBox);
            this.DefaultPanel.Controls.Add(this.DownloadingProgressBar);
            this.DefaultPanel.Controls.Add(this.btnClose);
            this.DefaultPanel.Controls.Add(this.btnCancel);
            this.DefaultPanel.Location = new System.Drawing.Point(0, 0);
            this.DefaultPanel.Margin = new System.Windows.Forms.Padding(2);
            this.DefaultPanel.MinimumSize = new System.Drawing.Size(623, 422);
            this.DefaultPanel.Name = "DefaultPanel";
            this.DefaultPanel.Size = new System.Drawing.Size(623, 422);
            this.DefaultPanel.TabIndex = 8;
            // 
            // btnContinue
            // 
            this.btnContinue.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnContinue.Location = new System.Drawing.Point(374, 389);
            this.btnContinue.Name = "btnContinue";
            this.btnContinue.Size = new System.Drawing.Size(144, 23);
            this.btnContinue.TabIndex = 1;
            this.btnContinue.Text = "Продолжить фоново";
            this.btnContinue.UseVisualStyleBackColor = true;
            this.btnContinue.Visible = false;
            this.btnContinue.Click += new System.EventHandler(this.btnContinue_Click);
            // 
            // lblDataTransferTimeValue
            // 
            this.lblDataTransferTimeValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblDataTransferTimeValue.AutoSize = true;
            this.lblDataTransferTimeValue.Location = new System.Drawing.Point(332, 342);
            this.lblDataTransferTimeValue.Name = "lblDataTransferTimeValue";
            this.lblDataTransferTimeValue.Size = new System.Drawing.Size(51, 13);
            this.lblDataTransferTimeValue.TabIndex = 12;
            this.lblDataTransferTimeValue.Text = "00:00:00";
            // 
            // lblDataTransferTime
            // 
            this.lblDataTransferTime.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblDataTransferTime.AutoSize = true;
            this.lblDataTransferTime.Location = new System.Drawing.Point(212, 342);
            this.lblDataTransferTime.Name = "lblDataTransferTime";
            this.lblDataTransferTime.Size = new System.Drawing.Size(113, 13);
            this.lblDataTransferTime.TabIndex = 11;
            this.lblDataTransferTime.Text = "Затраченное время: ";
            // 
            // lblTimeOfBeginValue
            // 
            this.lblTimeOfBeginValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.lblTimeOfBeginValue.AutoSize = true;
            this.lblTimeOfBeginValue.Location = new System.Drawing.Point(556, 342);
            this.lblTimeOfBeginValue.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblTimeOfBeginValue.Name = "lblTimeOfBeginValue";
            this.lblTimeOfBeginValue.Size = new System.Drawing.Size(51, 13);
            this.lblTimeOfBeginValue.TabIndex = 10;
            this.lblTimeOfBeginValue.Text = "00:00:00";
            // 
            // lblTimeOfBegin
            // 
            this.lblTimeOfBegin.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.lblTimeOfBegin.AutoSize = true;
            this.lblTimeOfBegin.Location = new System.Drawing.Point(421, 342);
            this.lblTimeOfBegin.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblTimeOfBegin.Name = "lblTimeOfBegin";
            this.lblTimeOfBegin.Size = new System.Drawing.Size(128, 13);
            this.lblTimeOfBegin.TabIndex = 9;
            this.lblTimeOfBegin.Text = "Время начала загрузки:";
            // 
            // lblTimeLeftValue
            // 
            this.lblTimeLeftValue.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblTimeLeftValue.AutoSize = true;
            this.lblTimeLeftValue.Location = new System.Drawing.Point(120, 342);
            this.lblTimeLeftValue.Name = "lblTimeLeftValue";
            this.lblTimeLeftValue.Size = new System.Drawing.Size(85, 13);
            this.lblTimeLeftValue.TabIndex = 8;
            this.lblTimeLeftValue.Text = "вычисляется...";
            // 
            // lblTimeLeft
            // 
            this.lblTimeLeft.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.lblTimeLeft.AutoSize = true;
            this.lblTimeLeft.Location = new System.Drawing.Point(9, 342);
            this.lblTimeLeft.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblTimeLeft.Name = "lblTimeLeft";
            this.lblTimeLeft.Size = new System.Drawing.Size(106, 13);
            this.lblTimeLeft.TabIndex = 7;
            this.lblTimeLeft.Text = "Оставшееся время:";
            // 
            // timer1
            // 
            this.timer1.Interval = 1000;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // DataTransferForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(621, 422);
            this.Controls.Add(this.DefaultPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(637, 460);
            this.Name = "DataTransferForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Обмен данными";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DataTransferForm_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.DataTransferForm_FormClosed);
            this.Load += new System.EventHandler(this.DataTransferForm_Load);
            this.DefaultPanel.ResumeLayout(false);
            this.DefaultPanel.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
