/*
 * Shows the progress of a data exchange in a dialog and lets the user cancel it, close the dialog,
 * or leave an automatic exchange running in the background. In manual mode the form creates and
 * starts a DataTransfer itself; in automatic mode it attaches to an IAutoDataTransfer, which may
 * already be running. Text lines from the exchange's MessageSent and ErrorSent events are printed
 * to the log box and matched against known section titles, which moves a section index and feeds
 * per-section progress estimates. Those estimates drive the overall progress bar and the
 * remaining-time label. All UI updates are posted through BeginInvokeSafe, because the exchange
 * raises its events off the UI thread.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using OBVEVO.Analytics;
using OBVEVO.Analytics.Events;
using OBVEVO.CaseBook.DataTransferForm.Trades;
using OBVEVO.CaseBook.DataTransferForm.Efrsb.Outcomes;
using OBVEVO.CaseBook.DataTransferForm.Efrsb.Outcomes.SentToEfrsb;
using OBVEVO.DBHelpers;
using OBVEVO.Data.BO;
using log4net;
using OBVEVO.CaseBook.DataTransferForm.GoogleCalendar;
using OBVEVO.CaseBook.DataTransferForm.Automation;
using OBVEVO.CaseBook.DataTransferForm.Efrsb.PartPropsChecker;

namespace OBVEVO.CaseBook.DataTransferForm
{
    /// <summary>
    /// Форма обмена данными.
    /// </summary>
    public class DataTransferForm : Form
    {
        #region Константы

        /// <summary>
        /// Sentinel for sectionCounter and GetEstimateId meaning "section not yet known". In
        /// automatic mode it tells OnMessageSent to detect the current section from the next
        /// message.
        /// </summary>
        private const int NotInit = -1;

        /// <summary>
        /// Exchange log texts that this form compares exactly, or searches for as substrings, to
        /// find section boundaries and final results. If the exchange's wording changes, section
        /// detection and Result stop working.
        /// </summary>
        private const string MsgDataUpdateFinished = "Закончили обновление данных.";
        private const string MsgDataTransferStopped = ".. обмен данными успешно остановлен.";
        private const string MsgStoppingDataTransfer = "Начало процесса остановки обмена данными (это может занять некоторое время)..";
        private const string MsgUnexpectedError = "Произошла непредвиденная ошибка во время обмена данными.";
        private const string MsgSendingToDatamart = "Передаём данные на Витрину:";
        private const string MsgReceivingTradeData = "Получаем данные от Bankro.TECH:";
        private const string MsgGoogleCalendarSync = "Синхронизация с Google календарём:";
        private const string MsgGettingEfrsbMessages = "Получение новых сообщений с сайта ЕФРСБ:";
        private const string MsgEfrsbExpenses = "Учёт расходов на объявления ЕФРСБ";
        private const string MsgSendingTradesForBidding = "Отправка объектов на витрину данных с целью подготовки к торгам:";
        private const string MsgLoadingControlPersons = "Загрузка информации о КДЛ:";

        #endregion

        #region Поля данных

        /// <summary>
        /// Logger for this form.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(DataTransferForm));

        /// <summary>
        /// Seconds shown in the "Затраченное время" label, incremented once per timer tick. In
        /// automatic mode it can be preset from the user's stored exchange time, so the clock
        /// continues from there instead of from zero.
        /// </summary>
        private long elapsedSeconds = 0;              //прошло секунд с начала таймера
        /// <summary>
        /// Start time shown once ShowRunning runs. In automatic mode it may be replaced by the time
        /// stored for the user.
        /// </summary>
        private DateTime startTime = DateTime.Now;  //дата и время начала выгрузки
        /// <summary>
        /// Settings the form was created with. Manual mode needs them to start the exchange;
        /// FormClosed reads their procedures.
        /// </summary>
        private DataTransferSettings transferSettings = null;
        /// <summary>
        /// Non-null only when the form was built with the automatic constructor, and this is what
        /// IsAutomatic tests.
        /// </summary>
        private IAutoDataTransfer autoTransfer = null;
        /// <summary>
        /// Manual exchange in progress. OnDataTransferFinished sets it back to null, so a non-null
        /// value during FormClosing means the exchange is still running.
        /// </summary>
        private DataTransfer dataTransfer = null;

        private bool IsAutomatic { get { return autoTransfer != null; } }

        /// <summary>
        /// Number of section-title messages seen so far, capped at the section count. NotInit while
        /// an attached automatic exchange has not yet shown which section it is in.
        /// </summary>
        private int sectionCounter = 0;
        /// <summary>
        /// Index into estimates, sectionProgress and sectionRemainTime of the section currently
        /// reported.
        /// </summary>
        private int currentSection = 0;

        /// <summary>
        /// Percent done per section, 0–100. Once a slot reaches 100, SetSectionProgress leaves it
        /// there.
        /// </summary>
        private int[] sectionProgress;
        private object sectionProgressLock = new object();
        /// <summary>
        /// Remaining time per section, seeded from each estimate. SetSectionRemainTime never
        /// changes a slot that has reached zero.
        /// </summary>
        private long[] sectionRemainTime;
        private object sectionRemainTimeLock = new object();
        /// <summary>
        /// Hides the backing field from debugger variable windows, so only the Result property is
        /// shown.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DataTransferResult result;

        /// <summary>
        /// Titles in the log that each mark the start of a new section. Any message containing one
        /// advances currentSection by one.
        /// </summary>
        private readonly string[] sectionTitles;

        //флаг для закрытия после успешной работы автозагрузки
        private bool closeOnSuccess = false;

        /// <summary>
        /// One progress estimator per enabled section, built by InitEstimates in the same order as
        /// the sections. Their array index is the section index.
        /// </summary>
        private IProgressEstimate[] estimates;

        #endregion

        #region Элементы управления

        /// <summary>
        /// Read-only rich text log. Prefixes are gray, errors red, and everything else black.
        /// </summary>
        private RichTextBox DownloadingLogBox;
        private ProgressBar DownloadingProgressBar;
        private Button btnCancel;
        private Button btnClose;
        private Panel DefaultPanel;
        private Label lblTimeLeftValue;
        private Label lblTimeLeft;
        private Label lblTimeOfBeginValue;
        private Label lblTimeOfBegin;
        private Label lblDataTransferTimeValue;
        private Label lblDataTransferTime;
        /// <summary>
        /// Ticks every 1000 ms and drives the elapsed-time label. ShowRunning starts it;
        /// BeginCancel and ShowFinished stop it.
        /// </summary>
        private System.Windows.Forms.Timer dataTransferTimer;
        private IContainer components;
        private Button btnContinue;

        #endregion

        #region Свойства

        /// <summary>
        /// Outcome read by the caller after the dialog closes. It is set from log texts (finished,
        /// stopped, unexpected error), and FormClosing maps it to DialogResult.OK only when it
        /// equals OK.
        /// </summary>
        public DataTransferResult Result
        {
            get { return result; }
            private set { result = value; }
        }

        #endregion

        #region Конструкторы

        /// <summary>
        /// Base constructor used by both other constructors. It builds the controls and the table
        /// of section titles but starts nothing; the exchange starts in the Load handler.
        /// </summary>
        public DataTransferForm(DataTransferSettings dtSettings)
        {
            InitializeComponent();
            transferSettings = dtSettings;
            // Applies DPI-based scaling again after InitializeComponent, keeping the 96-dpi layout
            // as its reference.
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;

            // Всё, что ниже, завязано на конкретный текст выводимый
            // в журнал обмена данных.

            sectionTitles = new[]
                     {
                         MsgSendingToDatamart,
                         MsgReceivingTradeData,
                         MsgGoogleCalendarSync,
                         MsgGettingEfrsbMessages,
                         MsgEfrsbExpenses,
                         "Проверка объявлений ЕФРСБ о введении процедуры",
                         "Проверка объявлений ЕФРСБ о собраниях",
                         "Проверка объявлений ЕФРСБ о получении требований кредитора",
                         "Проверка объявлений ЕФРСБ о включении заявленных требований в реестр",
                         MsgSendingTradesForBidding,
                         MsgLoadingControlPersons
                     };
            elapsedSeconds = 0;
        }

        /// <param name="dtSettings">Настройки обмена</param>
        /// <param name="autoCloseIfNoError">автоматичеки закрывать при успешном окончании</param>
        public DataTransferForm(DataTransferSettings dtSettings, bool autoCloseIfNoError)
            : this(dtSettings)
        {
            // When set, OnDataTransferFinished also closes the form on a successful manual
            // exchange; a cancelled exchange closes it regardless.
            closeOnSuccess = autoCloseIfNoError;
        }

        /// <summary>
        /// Выпускает форму обмена, которая работает автоматически
        /// </summary>
        /// <param name="autoDataTransfer"></param>
        /// <param name="dtSettings"></param>
        public DataTransferForm(IAutoDataTransfer autoDataTransfer, DataTransferSettings dtSettings)
            : this(dtSettings)
        {
            // Marks the form automatic (IsAutomatic becomes true).
            autoTransfer = autoDataTransfer;
            // Starts as OK, so leaving with "Продолжить фоново" yields DialogResult.OK unless a
            // stop or error message has changed Result before that.
            Result = DataTransferResult.OK;
        }

        #endregion

        #region Методы печати в панеле

        /// <summary>
        /// Метод печати раздела
        /// </summary>
        /// <param name="partName"></param>
        private void PrintPartName(string partName)
        {
            // A non-empty part name is printed in gray followed by " - ", and the message that
            // follows is printed in black.
            if (!string.IsNullOrEmpty(partName))
            {
                DownloadingLogBox.SelectionColor = Color.DimGray;
                DownloadingLogBox.AppendText(string.Format("{0} - ", partName));
                DownloadingLogBox.SelectionColor = Color.Black;
            }
            else
            {
                // With no part name, 22 spaces are written instead. This matches the width of a
                // "dd.MM.yyyy HH:mm:ss - " prefix, so untagged lines line up under tagged ones.
                DownloadingLogBox.AppendText(string.Format("{0}", " ".PadLeft(22)));
            }
        }

        #endregion

        #region Методы для обработки событий
        /// <summary>
        /// Печать в панель ввода данных
        /// </summary>
        /// <param name="message"></param>
        private void OnMessageSent(string message)
        {
            // Handles one progress line: prints it, keeps the section index in step with the
            // section titles in the text, then lets the current section's estimator update the bar
            // and remaining time. Runs on whatever thread raises the event.
            if (string.IsNullOrEmpty(message))
                message = string.Empty;
            // Everything before the first tab is the part name and the rest is the text. For
            // example, "A\tB" prints part "A" and text "B". A message with no tab is all text,
            // with an empty part name.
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
            PrintMessage(partName, text);

            // The form attached to a running automatic exchange and does not yet know the section.
            // It tries to identify it from this message and treats every earlier section as
            // finished.
            if (sectionCounter == NotInit)
            {
                this.DetectSection(text);
                if (sectionCounter != NotInit)
                {
                    // Example: if the detected section index is 3, sections 0–2 are set to 100%
                    // and zero time left, and currentSection becomes 2. The title check below then
                    // moves it to 3.
                    for (int i = 0; i < sectionCounter; i++)
                    {
                        SetSectionProgress(i, 100);
                        SetSectionRemainTime(i, 0L);
                    }
                    RecalculateTotalProgress();
                }
                // If nothing was detected, sectionCounter is still NotInit (-1), so currentSection
                // falls back to 0.
                currentSection = Math.Max(sectionCounter - 1, 0);
            }
            // The exact finish text is the only message here that sets Result to OK.
            if (text == MsgDataUpdateFinished)
            {
                Result = DataTransferResult.OK;
            }
            else
            {
                // Any message containing a section title starts a new section. The first title
                // only sets sectionCounter to 1. Each later title marks the previous section
                // complete and moves currentSection forward. Example: titles seen 1, 2, 3 give
                // currentSection 0, 1, 2.
                if (sectionTitles.Any(title => text.Contains(title)))
                {
                    // Stops counting once every allocated section has been entered, so
                    // currentSection cannot run past the arrays.
                    if (sectionCounter < sectionProgress.Length)
                    {
                        sectionCounter++;
                        if (sectionCounter > 1)
                        {
                            SetSectionProgress(currentSection, 100);
                            SetSectionRemainTime(currentSection, 0L);
                            currentSection++;
                        }
                    }
                    RecalculateTotalProgress();
                }
            }
            // Skipped when no sections are enabled or the section is still unknown. Otherwise the
            // estimator reads the text, and the bar or time label is refreshed only when the
            // estimate actually changed.
            if (estimates != null
                && estimates.Length > 0
                && sectionCounter != NotInit)
            {
                int progress = estimates[currentSection].Progress;
                long remainTime = estimates[currentSection].RemainTime;
                estimates[currentSection].EstimateProgress(text);
                if (progress != estimates[currentSection].Progress)
                {
                    SetSectionProgress(currentSection, estimates[currentSection].Progress);
                    RecalculateTotalProgress();
                }
                if (remainTime != estimates[currentSection].RemainTime)
                {
                    SetSectionRemainTime(currentSection, estimates[currentSection].RemainTime);
                    RecalculateTotalRemainTime();
                }
            }
        }

        /// <summary>
        /// Печать ошибок
        /// </summary>
        /// <param name="partName"></param>
        /// <param name="message"></param>
        private void PrintError(string partName, string message)
        {
            // Like PrintMessage, but the text is red. It also ensures a trailing newline and
            // scrolls to the end.
            System.Action action = () =>
                              {
                                  PrintPartName(partName);
                                  DownloadingLogBox.SelectionColor = Color.Red;
                                  DownloadingLogBox.AppendText(message);
                                  DownloadingLogBox.SelectionColor = Color.Black;
                                  if (!message.EndsWith("\n"))
                                      DownloadingLogBox.AppendText("\n");
                                  DownloadingLogBox.ScrollToCaret();
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Печать прогресса обмена данных
        /// </summary>
        /// <param name="partName"></param>
        /// <param name="message"></param>
        private void PrintMessage(string partName, string message)
        {
            // Appends one line on the UI thread. Because BeginInvoke queues posted actions in
            // order, log lines keep the order in which the events arrived.
            System.Action action = () =>
                              {
                                  PrintPartName(partName);
                                  DownloadingLogBox.AppendText(message);
                                  if (!message.EndsWith("\n"))
                                      DownloadingLogBox.AppendText("\n");
                                  DownloadingLogBox.ScrollToCaret();
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Пересчет общего прогресса
        /// </summary>
        private void RecalculateTotalProgress()
        {
            // Overall progress is the integer average of all sections, clamped to 0–100. Example:
            // [100, 50, 0] sums to 150, and 150 / 3 gives 50. With no sections at all the bar
            // shows 100.
            if (sectionProgress.Length > 0)//не делим на 0 
            {
                var total = sectionProgress.Sum();
                total /= sectionProgress.Length;
                if (total < 0)
                    total = 0;
                else if (total > 100)
                    total = 100;
                SetProgress(total);
            }
            else
            {
                SetProgress(100);
            }
        }

        /// <summary>
        /// Установка прогресса
        /// </summary>
        /// <param name="progress">прогресс</param>
        private void SetProgress(int progress)
        {
            // Posted to the UI thread because callers run on the exchange's thread.
            System.Action action = () => this.DownloadingProgressBar.Value = progress;
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// установка прогресса для конкретной секции
        /// </summary>
        /// <param name="section">номер секции</param>
        /// <param name="progress">прогресс</param>
        private void SetSectionProgress(int section, int progress)
        {
            // The lock guards the array against concurrent handler calls. A value is stored only
            // when it is within 0–100 and the slot has not already reached 100, so a completed
            // section cannot move backwards.
            lock (sectionProgressLock)
            {
                if (sectionProgress.Length > 0
                    && section >= 0
                    && section <= sectionProgress.Length
                    && sectionProgress[section] != 100
                    && progress >= 0
                    && progress <= 100)
                {
                    sectionProgress[section] = progress;
                }
            }
        }

        /// <summary>
        /// Пересчет общего оставшегося времени
        /// </summary>
        private void RecalculateTotalRemainTime()
        {
            // Total remaining time is the plain sum of all section estimates, floored at zero.
            // Finished sections hold zero and add nothing.
            if (sectionRemainTime.Length > 0)//не делим на 0 
            {
                var total = sectionRemainTime.Sum();
                if (total < 0)
                    total = 0;
                SetRemainTime(total);
            }
            else
            {
                SetRemainTime(0);
            }
        }

        /// <summary>
        /// Установка оставшегося времени для конкретной секции
        /// </summary>
        /// <param name="section">номер секции</param>
        /// <param name="remainTime">оставшееся время</param>
        private void SetSectionRemainTime(int section, long remainTime)
        {
            // A slot that is already zero stays zero, and negative values are ignored. Sections
            // marked done by OnMessageSent therefore keep contributing nothing.
            lock (sectionRemainTimeLock)
            {
                if (sectionRemainTime.Length > 0
                    && section >= 0
                    && section <= sectionRemainTime.Length
                    && sectionRemainTime[section] != 0
                    && remainTime >= 0)
                {
                    sectionRemainTime[section] = remainTime;
                }
            }
        }

        /// <summary>
        /// установка оставшегося времени
        /// </summary>
        /// <param name="remainTime">оставшееся время</param>
        private void SetRemainTime(long remainTime)
        {
            // The value is passed to TimeSpan(long), which reads it as ticks (100-nanosecond
            // units). Only the Hours, Minutes and Seconds components are shown, so whole days are
            // not displayed.
            System.Action action = () =>
                              {
                                  TimeSpan span = new TimeSpan(remainTime);
                                  lblTimeLeftValue.Text = string.Format("{0:00}:{1:00}:{2:00}", span.Hours, span.Minutes, span.Seconds);
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Error-channel counterpart of OnMessageSent. It also carries control texts: the
        /// stop-start notice disables the controls, the stopped notice sets Result to Cancel, and
        /// the unexpected-error notice sets Result to Error.
        /// </summary>
        private void OnErrorSent(string message)
        {
            if (string.IsNullOrEmpty(message))
                message = string.Empty;
            // Splits on the first tab in the same way as OnMessageSent.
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
            PrintError(partName, text);

            // The exchange reports that stopping has begun, so the controls are frozen until it
            // reports that it has finished.
            if (text == MsgStoppingDataTransfer)
            {
                this.BeginCancel();
            }
            else if (text == ".. обмен данными успешно остановлен.")
            {
                Result = DataTransferResult.Cancel;
            }
            else if (text == "Произошла непредвиденная ошибка во время обмена данными.")
            {
                Result = DataTransferResult.Error;
            }
            // Error lines also feed the current estimator, so error output can move the estimate
            // too. This path does not change the section index.
            if (estimates != null
                && estimates.Length > 0
                && sectionCounter != NotInit)
            {
                int progress = estimates[currentSection].Progress;
                long remainTime = estimates[currentSection].RemainTime;
                estimates[currentSection].EstimateProgress(text);
                if (progress != estimates[currentSection].Progress)
                {
                    SetSectionProgress(currentSection, estimates[currentSection].Progress);
                    RecalculateTotalProgress();
                }
                if (remainTime != estimates[currentSection].RemainTime)
                {
                    SetSectionRemainTime(currentSection, estimates[currentSection].RemainTime);
                    RecalculateTotalRemainTime();
                }
            }
        }

        /// <summary>
        /// Finish handler for automatic mode. It shows the finished state, and closes the form only
        /// if the exchange was cancelled.
        /// </summary>
        private void OnDataExchangeFinished()
        {
            this.ShowFinishedAsync();
            if (Result == DataTransferResult.Cancel)
            {
                Close();
            }
        }

        /// <summary>
        /// Finish handler for manual mode. It takes the finished transfer and clears the field
        /// first, so that FormClosing sees no running exchange and does not call CancelStart on it.
        /// </summary>
        private void OnDataTransferFinished(DataTransferResult transferResult)
        {
            var finishedTransfer = dataTransfer;
            dataTransfer = null;
            if (finishedTransfer != null)
            {
                finishedTransfer.MessageSent -= OnMessageSent;
                finishedTransfer.ErrorSent -= OnErrorSent;
                finishedTransfer.DataTransferFinished -= OnDataTransferFinished;
            }
            this.ShowFinishedAsync();

            // The && binds before the ||, so the form closes on Cancel in every case, and on OK
            // only when closeOnSuccess was set.
            if (closeOnSuccess && transferResult == DataTransferResult.OK || transferResult == DataTransferResult.Cancel)
                Close();
        }

        /// <summary>
        /// The Cancel button only asks the exchange to stop. The UI changes when the exchange
        /// answers with its stop messages through OnErrorSent.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)  // отмена
        {
            if (IsAutomatic)
            {
                if (autoTransfer != null)
                    autoTransfer.CancelDataTransfer();
            }
            else
            {
                if (dataTransfer != null)
                    dataTransfer.CancelStart();
            }
        }

        #endregion

        #region Методы управления формой

        /// <summary>
        /// Начало процесса отмены
        /// </summary>
        private void BeginCancel()
        {
            // Called on the stop-start notice. It resets the bar, disables Cancel and "Продолжить
            // фоново", and stops the elapsed clock, so the user cannot issue the request twice.
            System.Action action = () =>
                              {
                                  DownloadingProgressBar.Value = 0;
                                  btnCancel.Enabled = false;  // кнопка "отмена"
                                  btnContinue.Enabled = false;
                                  dataTransferTimer.Stop();
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Показывает форму
        /// </summary>
        private void ShowRunning()
        {
            // Switches to running state. Close and Cancel sit in the same spot, so exactly one of
            // them is visible. It also shows the start time and starts the elapsed-time timer.
            System.Action action = () =>
                              {
                                  btnClose.Enabled = false;  // кнопка "закрыть"
                                  btnClose.Visible = false;  // кнопка "закрыть"
                                  btnCancel.Enabled = true;   // кнопка "отмена"
                                  btnCancel.Visible = true;   // кнопка "отмена"
                                  DownloadingProgressBar.Value = 0;
                                  lblTimeOfBeginValue.Text = string.Format("{0:00}:{1:00}:{2:00}", startTime.Hour, startTime.Minute, startTime.Second);
                                  dataTransferTimer.Start();
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Обновляет панель по окончании обмена
        /// </summary>
        private void ShowFinishedAsync()
        {
            // Version of ShowFinished for exchange threads, which posts the work to the UI thread.
            System.Action action = this.ShowFinished;
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Обновляет панель по окончании обмена
        /// </summary>
        private void ShowFinished()
        {
            // Puts the form in its final state: timer stopped, only Close available, remaining
            // time 00:00:00, bar full. It then detaches the message handlers so later output is
            // not printed. Must run on the UI thread.
            dataTransferTimer.Stop();
            btnClose.Enabled = true;  // кнопка "закрыть"
            btnClose.Visible = true;  // кнопка "закрыть"
            btnCancel.Enabled = false; // кнопка "отмена"
            btnCancel.Visible = false; // кнопка "отмена"
            btnContinue.Visible = false;  // кнопка "продолжить фоново"
            btnContinue.Enabled = false;  // кнопка "продолжить фоново"
            ChangeTimeLeftAsync(0, 0, 0);
            DownloadingProgressBar.Value = 100;
            if (IsAutomatic)
            {
                if (autoTransfer != null)
                {
                    autoTransfer.ErrorSent -= OnErrorSent;
                    autoTransfer.MessageSent -= OnMessageSent;
                }
            }
            else
            {
                if (dataTransfer != null)
                {
                    dataTransfer.ErrorSent -= OnErrorSent;
                    dataTransfer.MessageSent -= OnMessageSent;
                }
            }
        }

        /// <summary>
        /// начало обмена данными диспетчер
        /// </summary>
        private void StartDataTransfer()
        {
            // Called once from Load, choosing the start path by mode.
            if (IsAutomatic)
                StartAutomaticDataTransfer();  // автоматическая загрузка
            else
                StartManualDataTransfer();  // ручная загрузка
        }

        /// <summary>
        /// Ручной обмен данными
        /// </summary>
        private void StartManualDataTransfer()
        {
            // Does nothing if no settings were given. Handlers are attached before the start so no
            // early message is missed. InitEstimates must run before any message arrives, because
            // OnMessageSent indexes the arrays it creates.
            if (transferSettings != null)
            {
                try
                {
                    dataTransfer = new DataTransfer(transferSettings);
                    dataTransfer.MessageSent += OnMessageSent;
                    dataTransfer.ErrorSent += OnErrorSent;
                    dataTransfer.DataTransferFinished += OnDataTransferFinished;

                    InitEstimates(transferSettings);
                    // A manual exchange always begins at the first section, so the section index
                    // starts counted at zero instead of being detected.
                    sectionCounter = 0;
                    RecalculateTotalProgress();
                    RecalculateTotalRemainTime();

                    dataTransfer.StartDataTransfer();
                    ShowRunning();
                }
                catch (Exception ex)
                {
                    // On failure the transfer is dropped, and the reason is logged in red with a
                    // "dd.MM.yyyy HH:mm:ss" prefix. ShowFinished is called directly because this
                    // runs inside the Load handler on the UI thread.
                    if (dataTransfer != null)
                    {
                        dataTransfer.MessageSent -= OnMessageSent;
                        dataTransfer.ErrorSent -= OnErrorSent;
                    }
                    dataTransfer = null;
                    PrintError(string.Format("{0} {1}", DateTime.Now.ToString("dd.MM.yyyy"), DateTime.Now.ToString("HH:mm:ss")),
                                          "Произошла ошибка при подготовке к запуску обмена данных");
                    PrintError(string.Format("{0} {1}", DateTime.Now.ToString("dd.MM.yyyy"), DateTime.Now.ToString("HH:mm:ss")),
                                          string.Format("Причина: {0}", ex.Message));
                    ShowFinished();
                }
            }
        }

        /// <summary>
        /// Автоматический обмен данными
        /// </summary>
        private void StartAutomaticDataTransfer()
        {
            // If the automatic exchange already has settings, it is treated as running: estimates
            // come from those settings, and the section is detected from the next message.
            // Otherwise a new exchange is started with this form's settings and counting starts at
            // zero.
            if (transferSettings != null
                && autoTransfer != null)
            {
                try
                {
                    autoTransfer.MessageSent += OnMessageSent;
                    autoTransfer.ErrorSent += OnErrorSent;
                    autoTransfer.DataExchangeFinished += OnDataExchangeFinished;
                    if (autoTransfer.CurrentSettings != null)
                    {
                        InitEstimates(autoTransfer.CurrentSettings);
                        sectionCounter = NotInit;
                        lblTimeLeftValue.Text = "вычисляется...";  // лейбл до определения оставшегося времени
                    }
                    else
                    {
                        InitEstimates(transferSettings);
                        sectionCounter = 0;
                        RecalculateTotalProgress();
                        RecalculateTotalRemainTime();
                        autoTransfer.StartDataTransfer(transferSettings);
                    }
                    // Reads the user's stored data_exchange_finish time. When present, the elapsed
                    // clock and the start label continue from it. Example: a stored time 90
                    // seconds ago makes the clock start at 00:01:30.
                    var dt = UserBO.GetById(autoTransfer.CurrentSettings.UserId);
                    if (dt.User.Count > 0 && !dt.User[0].Isdata_exchange_finishNull())
                    {
                        var current = DateTime.Now;
                        int diff = (int)(current - dt.User[0].data_exchange_finish).TotalSeconds;
                        elapsedSeconds = diff;
                        startTime = dt.User[0].data_exchange_finish;
                    }

                    ShowRunning();
                }
                catch (Exception)
                {
                    // On any failure the handlers are detached and a generic error line is printed
                    // without the exception text, before showing the finished state.
                    if (autoTransfer != null)
                    {
                        autoTransfer.MessageSent -= OnMessageSent;
                        autoTransfer.ErrorSent -= OnErrorSent;
                    }
                    PrintError(
                        string.Format("{0} {1}",
                                      DateTime.Now.ToString("dd.MM.yyyy"), DateTime.Now.ToString("HH:mm:ss")),
                        "Произошла ошибка при подготовке к запуску обмена данных");
                    ShowFinished();
                }
            }
        }

        /// <summary>
        /// Builds one estimator per enabled part of the exchange, in a fixed order, and sizes both
        /// per-section arrays to match. Any procedure allowed to send data to the datamart adds two
        /// sections: sending and then receiving trade data.
        /// </summary>
        private void InitEstimates(DataTransferSettings dtSettings)
        {
            var procedureCount = dtSettings.Procedures.Count();
            var estimateList = new List<IProgressEstimate>();
            int sectionCount = 0;
            if (dtSettings.Procedures.Any(procedure => procedure.AllowSendKmToDatamart || procedure.AllowSendRegistryToDatamart || procedure.AllowSendReportToDatamart || procedure.AllowSendRttToDatamart))
            {
                sectionCount += 2;
                estimateList.Add(new Trades.SendData(procedureCount));
                estimateList.Add(new Trades.LoadTradeData(procedureCount));
            }
            if (dtSettings.ShouldSyncWithGoogleCalendar)
            {
                sectionCount++;
                estimateList.Add(new SynchronizeEventsWithGoogleCalendar());
            }
            if (dtSettings.DownloadEfrsbMessage)
            {
                sectionCount++;
                // One page of messages is estimated per hundred procedures, plus one. Example: 250
                // procedures give 250 / 100 + 1 = 3 pages.
                int pageCount = procedureCount / 100 + 1;
                estimateList.Add(new Efrsb.GetEfrsbMessages(pageCount));
            }
            // The same flag also adds a second section for processing the downloaded messages,
            // sized by the procedure count.
            if (dtSettings.DownloadEfrsbMessage)
            {
                sectionCount++;
                estimateList.Add(new Efrsb.ProcessEfrsbMessages(procedureCount));
            }
            if (dtSettings.AddElrolorOutcomes)
            {
                sectionCount++;
                estimateList.Add(new Efrsb.Outcomes.PayEfrsbMessages(procedureCount));
            }
            if (dtSettings.AutomationEfrsbMessageInManagerProcedureProps)
            {
                sectionCount++;
                estimateList.Add(new PartPropsChecker(procedureCount));
            }
            if (dtSettings.AutomationEfrsbMessageInMeetingProps)
            {
                sectionCount++;
                estimateList.Add(new PartMeetingHoldingChecker(procedureCount));
            }
            // Sized only by the procedures marked for bidding, not by all procedures.
            if (dtSettings.Procedures.Any(procedure => procedure.SendKmForBidding))
            {
                var biddingCount = dtSettings.Procedures.Where(procedure => procedure.SendKmForBidding).Count();
                sectionCount++;
                estimateList.Add(new SendTradesForBidding(biddingCount));
            }
            if (dtSettings.LoadControlPersons)
            {
                sectionCount++;
                estimateList.Add(new LoadControlPersonInfo());
            }

            // Progress starts at zero for every section. Remaining time starts from each
            // estimator's initial RemainTime, so the first total is the sum of those initial
            // values.
            sectionProgress = new int[sectionCount];
            for (int i = 0; i < sectionProgress.Length; i++)
                sectionProgress[i] = 0;

            estimates = estimateList.ToArray();

            sectionRemainTime = new long[sectionCount];
            for (int k = 0; k < sectionRemainTime.Length; k++)
                sectionRemainTime[k] = estimateList[k].RemainTime;
        }

        /// <summary>
        /// Maps a log message to the index of the matching estimator, checking titles in the order
        /// written here. On a match it sets sectionCounter to that index; if nothing matches,
        /// sectionCounter keeps its value.
        /// </summary>
        private void DetectSection(string message)
        {
            int section = NotInit;
            if (message.Contains(MsgSendingToDatamart))
                section = GetEstimateId(typeof(Trades.SendData));
            else if (message.Contains(MsgReceivingTradeData))
                section = GetEstimateId(typeof(Trades.LoadTradeData));
            else if (message.Contains(MsgGettingEfrsbMessages))
                section = GetEstimateId(typeof(Efrsb.GetEfrsbMessages));
            else if (message.Contains(MsgEfrsbExpenses))
                section = GetEstimateId(typeof(Efrsb.Outcomes.PayEfrsbMessages));
            else if (message.Contains("Проверка объявлений ЕФРСБ о введении процедуры"))
                section = GetEstimateId(typeof(PartPropsChecker));
            else if (message.Contains("Проверка объявлений ЕФРСБ о собраниях"))
                section = GetEstimateId(typeof(PartMeetingHoldingChecker));
            else if (message.Contains(MsgGoogleCalendarSync))
                section = GetEstimateId(typeof(SynchronizeEventsWithGoogleCalendar));
            else if (message.Contains(MsgSendingTradesForBidding))
                section = GetEstimateId(typeof(SendTradesForBidding));
            else if (message.Contains(MsgLoadingControlPersons))
                section = GetEstimateId(typeof(LoadControlPersonInfo));

            if (section != NotInit)
                sectionCounter = section;
        }

        /// <summary>
        /// Returns the index of the first estimator whose runtime type equals t exactly, so
        /// subclasses do not match. Returns NotInit when that section is not enabled.
        /// </summary>
        private int GetEstimateId(Type t)
        {
            for (var i = 0; i < estimates.Length; i++)
            {
                var estimate = estimates[i];
                if (estimate.GetType() == t)
                {
                    return i;
                }
            }
            return NotInit;
        }

        /// <summary>
        /// Событие закрытия формы
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DataTransferForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Handlers are detached first, so no more events reach a closing form. If a manual
            // exchange is still running it is asked to stop and the dialog reports Cancel;
            // otherwise DialogResult follows Result.
            Unsubscribe();
            if (!IsAutomatic && dataTransfer != null)
            {
                dataTransfer.CancelStart();
                DialogResult = DialogResult.Cancel;
                return;
            }
            if (!(Result == DataTransferResult.OK))
                DialogResult = DialogResult.Cancel;
            else
                DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Обработчик события кнопки "Закрыть"
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnClose_Click(object sender, EventArgs e)
        {
            // Close is posted rather than called directly, so it runs after the click handler has
            // returned.
            System.Action action = () =>
                              {
                                  Close();
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Изменение оставшегося времени выполнения
        /// </summary>
        /// <param name="hour">час</param>
        /// <param name="minutes">минуты</param>
        /// <param name="seconds">секунды</param>
        public void ChangeTimeLeftAsync(int hour, int minutes, int seconds)
        {
            // Public entry point for setting the remaining-time label from any thread. Values are
            // normalised by FormatTime.
            System.Action action = () =>
                              {
                                  lblTimeLeftValue.Text = FormatTime(hour, minutes, seconds);
                              };
            BeginInvokeSafe(action);
        }

        /// <summary>
        /// Метод форматирования для строки со временем
        /// </summary>
        /// <param name="hours">Часы</param>
        /// <param name="minutes">Минуты</param>
        /// <param name="seconds">Секунды</param>
        /// <returns></returns>
        private string FormatTime(int hours, int minutes, int seconds)
        {
            // Negative values become zero, and minutes or seconds of 60 or more become zero
            // instead of carrying over. Example: (1, 75, 5) gives "01:00:05".
            hours = hours < 0 ? 0 : hours;
            minutes = (minutes < 0 || minutes >= 60) ? 0 : minutes;
            seconds = (seconds < 0 || seconds >= 60) ? 0 : seconds;

            return string.Format("{0:00}:{1:00}:{2:00}", hours, minutes, seconds);
        }

        /// <summary>
        /// Лоудер окна
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DataTransferForm_Load(object sender, EventArgs e)
        {
            // "Продолжить фоново" is offered only in automatic mode. A screen view named after the
            // form title is reported to Google Analytics before the exchange starts.
            this.btnContinue.Visible = IsAutomatic;
            var analytics = new GoogleAnalytics();
            analytics.SendScreen(this.Text);
            this.StartDataTransfer();
        }

        /// <summary>
        /// Обработчик события таймера
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataTransferTimer_Tick(object sender, EventArgs e)
        {
            // Splits the running second count into h:m:s. Example: 3725 gives 1 hour, 2 minutes, 5
            // seconds, so "01:02:05".
            elapsedSeconds++;
            int hours = (int)elapsedSeconds / 60 / 60; //часы
            int minutes = (int)(elapsedSeconds / 60 % 60); //минуты
            int seconds = (int)elapsedSeconds % 60; //секунды
            this.lblDataTransferTimeValue.Text = FormatTime(hours, minutes, seconds);
        }

        /// <summary>
        /// Обработчик события кнопки "Продолжить фоново"
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnContinue_Click(object sender, EventArgs e)
        {
            // Only closes the form. In automatic mode FormClosing does not cancel anything, so the
            // exchange continues without this window.
            Close();
        }

        /// <summary>
        /// Отписывается от событий обмена
        /// </summary>
        private void Unsubscribe()
        {
            // Called from both FormClosing and Dispose. Each branch runs only for the transfer
            // this form holds.
            if (dataTransfer != null)
            {
                dataTransfer.MessageSent -= OnMessageSent;
                dataTransfer.ErrorSent -= OnErrorSent;
                dataTransfer.DataTransferFinished -= OnDataTransferFinished;
            }
            if (autoTransfer != null)
            {
                autoTransfer.MessageSent -= OnMessageSent;
                autoTransfer.ErrorSent -= OnErrorSent;
                autoTransfer.DataExchangeFinished -= OnDataExchangeFinished;
            }
        }

        #endregion

        #region Вспомогательные методы

        /// <summary>
        /// Every UI update goes through here. BeginInvoke queues the action on the UI thread and
        /// returns at once. If the form is disposed or its handle is gone, the update is dropped
        /// silently.
        /// </summary>
        private void BeginInvokeSafe(System.Action action)
        {
            try
            {
                if (action != null)
                    this.BeginInvoke(action);
            }
            catch (ObjectDisposedException)
            {
                // Игнорируем ошибку, она почти всегда появляется
                // при закрытии формы, потому что к форме получает
                // доступ асинхронный обмен.
            }
            catch (InvalidOperationException)
            {
            }
        }

        #endregion

        /// <summary>
        /// After a manual exchange in which any procedure allows CTB, the form hides and runs the
        /// EFRSB automation for the settings' manager and user, passing itself as the owner.
        /// </summary>
        private void DataTransferForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (!IsAutomatic && transferSettings.Procedures.Any(procedure => procedure.AllowCTB))
            {
                Hide();
                var automationEfsrb = new AutomationEfrsb(transferSettings.ManagerId, transferSettings.UserId, this);
                automationEfsrb.Execute();
            }
        }

        #region Члены IDisposable

        /// <summary>
        /// Disposes the controls first, then detaches the exchange handlers in case FormClosing was
        /// never reached.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            Unsubscribe();
        }

        #endregion

        #region Инициализация компонентов

        /// <summary>
        /// Creates and lays out the controls. Close and Cancel share the same location and swap
        /// through their Visible flags. The one-second timer interval makes each Tick equal one
        /// elapsed second. Load, FormClosing and FormClosed connect the form's lifecycle to the
        /// exchange.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.DownloadingLogBox = new RichTextBox();
            this.DownloadingProgressBar = new ProgressBar();
            this.btnCancel = new Button();
            this.btnClose = new Button();
            this.DefaultPanel = new Panel();
            this.btnContinue = new Button();
            this.lblDataTransferTimeValue = new Label();
            this.lblDataTransferTime = new Label();
            this.lblTimeOfBeginValue = new Label();
            this.lblTimeOfBegin = new Label();
            this.lblTimeLeftValue = new Label();
            this.lblTimeLeft = new Label();
            this.dataTransferTimer = new System.Windows.Forms.Timer(this.components);
            this.DefaultPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // DownloadingLogBox
            // 
            this.DownloadingLogBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.DownloadingLogBox.BackColor = Color.White;
            this.DownloadingLogBox.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.DownloadingLogBox.Location = new Point(9, 6);
            this.DownloadingLogBox.Margin = new Padding(2, 2, 2, 0);
            this.DownloadingLogBox.Name = "DownloadingLogBox";
            this.DownloadingLogBox.ReadOnly = true;
            this.DownloadingLogBox.Size = new Size(602, 328);
            this.DownloadingLogBox.TabIndex = 3;
            this.DownloadingLogBox.TabStop = false;
            this.DownloadingLogBox.Text = "";
            // 
            // DownloadingProgressBar
            // 
            this.DownloadingProgressBar.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.DownloadingProgressBar.Location = new Point(9, 361);
            this.DownloadingProgressBar.Margin = new Padding(2);
            this.DownloadingProgressBar.Name = "DownloadingProgressBar";
            this.DownloadingProgressBar.Size = new Size(601, 18);
            this.DownloadingProgressBar.TabIndex = 2;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.Location = new Point(536, 389);
            this.btnCancel.Margin = new Padding(2);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.Enabled = false;
            this.btnClose.Location = new Point(536, 389);
            this.btnClose.Margin = new Padding(2);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new Size(75, 23);
            this.btnClose.TabIndex = 2;
            this.btnClose.Text = "Закрыть";
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            // 
            // DefaultPanel
            // 
            this.DefaultPanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.DefaultPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink;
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
            this.DefaultPanel.Location = new Point(0, 0);
            this.DefaultPanel.Margin = new Padding(2);
            this.DefaultPanel.MinimumSize = new Size(623, 422);
            this.DefaultPanel.Name = "DefaultPanel";
            this.DefaultPanel.Size = new Size(623, 422);
            this.DefaultPanel.TabIndex = 8;
            // 
            // btnContinue
            // 
            this.btnContinue.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnContinue.Location = new Point(374, 389);
            this.btnContinue.Name = "btnContinue";
            this.btnContinue.Size = new Size(144, 23);
            this.btnContinue.TabIndex = 1;
            this.btnContinue.Text = "Продолжить фоново";
            this.btnContinue.UseVisualStyleBackColor = true;
            this.btnContinue.Visible = false;
            this.btnContinue.Click += new EventHandler(this.btnContinue_Click);
            // 
            // lblDataTransferTimeValue
            // 
            this.lblDataTransferTimeValue.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblDataTransferTimeValue.AutoSize = true;
            this.lblDataTransferTimeValue.Location = new Point(332, 342);
            this.lblDataTransferTimeValue.Name = "lblDataTransferTimeValue";
            this.lblDataTransferTimeValue.Size = new Size(51, 13);
            this.lblDataTransferTimeValue.TabIndex = 12;
            this.lblDataTransferTimeValue.Text = "00:00:00";
            // 
            // lblDataTransferTime
            // 
            this.lblDataTransferTime.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblDataTransferTime.AutoSize = true;
            this.lblDataTransferTime.Location = new Point(212, 342);
            this.lblDataTransferTime.Name = "lblDataTransferTime";
            this.lblDataTransferTime.Size = new Size(113, 13);
            this.lblDataTransferTime.TabIndex = 11;
            this.lblDataTransferTime.Text = "Затраченное время: ";
            // 
            // lblTimeOfBeginValue
            // 
            this.lblTimeOfBeginValue.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.lblTimeOfBeginValue.AutoSize = true;
            this.lblTimeOfBeginValue.Location = new Point(556, 342);
            this.lblTimeOfBeginValue.Margin = new Padding(2, 0, 2, 0);
            this.lblTimeOfBeginValue.Name = "lblTimeOfBeginValue";
            this.lblTimeOfBeginValue.Size = new Size(51, 13);
            this.lblTimeOfBeginValue.TabIndex = 10;
            this.lblTimeOfBeginValue.Text = "00:00:00";
            // 
            // lblTimeOfBegin
            // 
            this.lblTimeOfBegin.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.lblTimeOfBegin.AutoSize = true;
            this.lblTimeOfBegin.Location = new Point(421, 342);
            this.lblTimeOfBegin.Margin = new Padding(2, 0, 2, 0);
            this.lblTimeOfBegin.Name = "lblTimeOfBegin";
            this.lblTimeOfBegin.Size = new Size(128, 13);
            this.lblTimeOfBegin.TabIndex = 9;
            this.lblTimeOfBegin.Text = "Время начала загрузки:";
            // 
            // lblTimeLeftValue
            // 
            this.lblTimeLeftValue.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblTimeLeftValue.AutoSize = true;
            this.lblTimeLeftValue.Location = new Point(120, 342);
            this.lblTimeLeftValue.Name = "lblTimeLeftValue";
            this.lblTimeLeftValue.Size = new Size(85, 13);
            this.lblTimeLeftValue.TabIndex = 8;
            this.lblTimeLeftValue.Text = "вычисляется...";
            // 
            // lblTimeLeft
            // 
            this.lblTimeLeft.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.lblTimeLeft.AutoSize = true;
            this.lblTimeLeft.Location = new Point(9, 342);
            this.lblTimeLeft.Margin = new Padding(2, 0, 2, 0);
            this.lblTimeLeft.Name = "lblTimeLeft";
            this.lblTimeLeft.Size = new Size(106, 13);
            this.lblTimeLeft.TabIndex = 7;
            this.lblTimeLeft.Text = "Оставшееся время:";
            // 
            // dataTransferTimer
            // 
            this.dataTransferTimer.Interval = 1000;
            this.dataTransferTimer.Tick += new EventHandler(this.dataTransferTimer_Tick);
            // 
            // DataTransferForm
            // 
            this.AutoScaleDimensions = new SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(621, 422);
            this.Controls.Add(this.DefaultPanel);
            this.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(637, 460);
            this.Name = "DataTransferForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Обмен данными";
            this.FormClosing += new FormClosingEventHandler(this.DataTransferForm_FormClosing);
            this.FormClosed += new FormClosedEventHandler(this.DataTransferForm_FormClosed);
            this.Load += new EventHandler(this.DataTransferForm_Load);
            this.DefaultPanel.ResumeLayout(false);
            this.DefaultPanel.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
