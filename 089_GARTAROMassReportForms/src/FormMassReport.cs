/*
 * Hosts a WebView2 page and is exposed to its script as a COM-visible object, so the page calls
 * these public methods with JSON strings for content, filters, report lists and actions, and the
 * form passes the parsed data to the IMassReportController. Many calls run their work through
 * Task.Run and return the task id at once; a continuation then calls window.externalObj.success or
 * fail with that id, so the page can match each answer to its request. Report generation is a
 * round trip: StartGeneration gathers each report's data and sends it to the page through
 * SendGenerationCommand, the page renders it and calls PrintReportInWord, which prints through a
 * shared Word instance and gives back the report's semaphore permit. The Word instance, the
 * semaphore and the HTML-preparation timing id are the state these calls share, and KillWordObject
 * ends the Word instance. Calls back into the page go through InvokeScript, which posts them to
 * the UI thread with BeginInvoke.
 */
using GARTARO.MassReport.Interfaces;
using OBVEVO.WebForms.Helpers;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.ProcessTimeHelper;
using OBVEVO.SharpUtils;
using OBVEVO.SharpUtils.Statistic;
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Interop.Instruction;
using log4net;
using OBVEVO.Domain.BackgroundTasks;
using GARTARO.BackgroundTasks.DAO;
using GARTARO.BackgroundTasks.Controllers;

namespace GARTARO.MassReport.Forms
{
    [ComVisible(true)]
    public partial class FormMassReport : Form, IMassReportExternal, IProgressView
    {
        #region Поля

        /// <summary>
        /// Relative name of the page that FormMassReport_Load resolves through PathHelper.GetPath
        /// and navigates to.
        /// </summary>
        private const string WEB_PATH = "massReport.index.html";
        /// <summary>
        /// Overwritten on each GetData call with the content that was sent to the page.
        /// </summary>
        private MassReportContent _massReportInfo;
        /// <summary>
        /// Replaced on each GetFilteredData call with the filters parsed from the page's JSON.
        /// </summary>
        private MassReportFiltering _filters;
        private readonly ILog _log = LogManager.GetLogger(typeof(FormMassReport));
        /// <summary>
        /// Controller that each page request is handed to after its JSON is parsed; it also owns
        /// the progress form used during generation.
        /// </summary>
        private readonly IMassReportController _controllerProvider;
        /// <summary>
        /// CSV path in the user's roaming application data, passed to StatisticHelper by
        /// StartGeneration only when MassReportDataSnapshotIntervalInMinutes is above zero.
        /// </summary>
        private readonly string DATA_SNAPSHOT_PATH = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            "EvvoTo", "AMA", "ama.benchmark.csv");
        /// <summary>
        /// Null until StartGeneration creates it; after that every PrintReportInWord call prints
        /// through this same instance until KillWordObject quits it.
        /// </summary>
        private Microsoft.Office.Interop.Word.Application _wordObject;
        /// <summary>
        /// Twenty permits, matching one Wait in the StartGeneration loop and one Release after each
        /// PrintReportInWord task, or for each report that never reaches printing.
        /// </summary>
        private SemaphoreSlim _reportSemaphore = new SemaphoreSlim(20, 20);

        /// <summary>
        /// Id колбека для получения затраченного времени на препараривание данных для веба.
        /// </summary>
        Guid _templatePreparingCallbackId;

        // Для формы прогресса
        private const string PROGRESS_FORM_FORM_TITLE = "Протокол выполнения выбранной операции";
        /// <summary>
        /// Title and first line that ProgressFormStart passes to the controller when it opens the
        /// progress form.
        /// </summary>
        private const string PROGRESS_FORM_START_TEXT = "Определение списка необходимых действий.";
        #endregion


        #region Конструктор
        /// <summary>
        /// Only builds the controls and keeps the controller; the page itself is loaded later, in
        /// FormMassReport_Load.
        /// </summary>
        public FormMassReport(IMassReportController controller, IWin32Window owner = null)
        {
            InitializeComponent();
            _controllerProvider = controller;
        }
        #endregion

        #region Методы
        /// <summary>
        /// Подгоняет размер окна, чтобы он (предположительно) полностью помещался на рабочем столе.
        /// Для случаев, где DPI отличается от стандартного - 96 (но вероятно еще при недостаточном разрешении экрана).
        /// </summary>
        private void FixWindowSizeByScale()
        {
            float scale = 1;
            float dpi = 96f;
            using (Graphics graphics = CreateGraphics())
            {
                scale = (graphics.DpiX / dpi);
            }

            // The working area excludes the taskbar; height and width are clipped to it
            // separately, so a form that is too tall but narrow enough keeps its width.
            var workingArea = Screen.PrimaryScreen.WorkingArea;
            if (Height > workingArea.Height)
            {
                // MinimumSize is lowered first because WinForms raises a size below MinimumSize
                // back to the minimum; e.g. with a 1040 high working area, a 1100 high form and a
                // 1080 minimum, the minimum becomes 1040 and then the height becomes 1040.
                if (MinimumSize.Height > workingArea.Height)
                {
                    MinimumSize = new Size(MinimumSize.Width, workingArea.Height);
                }
                Height = workingArea.Height;
            }

            if (Width > workingArea.Width)
            {
                if (MinimumSize.Width > workingArea.Width)
                {
                    MinimumSize = new Size(workingArea.Width, MinimumSize.Height);
                }
                Width = workingArea.Width;
            }
        }

        /// <summary>
        /// Cancel is set before Close so that a caller waiting on ShowDialog receives Cancel.
        /// </summary>
        public void CloseForm()
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// The dialog runs on a pool thread and the task id is returned at once, so the page call
        /// does not block; the JSON answer arrives later through externalObj.success with that id,
        /// or fail with the inner exception's message.
        /// </summary>
        public string AlertYesNo(string message)
        {
            Task<string> task = Task.Run(() =>
            {
                var result = _controllerProvider.AlertYesNo(this, message);
                return JsonConvert.SerializeObject(result);
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                    InvokeScript("window.externalObj.fail", new object[] { t.Id.ToString(), t.Exception.InnerException.Message });
                else
                    InvokeScript("window.externalObj.success", new object[] { t.Id.ToString(), t.Result });
            });

            return task.Id.ToString();
        }

        /// <summary>
        /// Same round trip as AlertYesNo, except that a null answer from the controller is sent as
        /// an empty string instead of the JSON text null.
        /// </summary>
        public string AlertYesNoCancel(string message)
        {
            Task<string> task = Task.Run(() =>
            {
                var result = _controllerProvider.AlertYesNoCancel(this, message);
                return result != null ? JsonConvert.SerializeObject(result) : string.Empty;
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                    InvokeScript("window.externalObj.fail", new object[] { t.Id.ToString(), t.Exception.InnerException.Message });
                else
                    InvokeScript("window.externalObj.success", new object[] { t.Id.ToString(), t.Result });
            });

            return task.Id.ToString();
        }

        /// <summary>
        /// A pool task marshals the message to the UI thread with Invoke; the continuation is
        /// empty, so the page gets no success or fail for the returned id.
        /// </summary>
        public string ShowMessage(string message)
        {
            Task task = Task.Run(() =>
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    _controllerProvider.ShowMessage(this, message);
                }));

            });

            task.ContinueWith(t =>
            {
            });

            return task.Id.ToString();
        }

        /// <summary>
        /// Synchronous: the page receives the serialized content as the direct return value, not
        /// through a callback.
        /// </summary>
        public string GetData()
        {
            _massReportInfo = _controllerProvider.GetContent();
            return JsonConvert.SerializeObject(_massReportInfo);
        }

        /// <summary>
        /// A malformed id throws ArgumentException before the controller is asked for anything.
        /// </summary>
        public string GetSingleReport(string manProcIdString)
        {
            if (!Guid.TryParse(manProcIdString, out Guid manProcId))
                throw new ArgumentException("Неверный формат идентификатора процедуры");

            var report = _controllerProvider.GetByManProcId(manProcId);

            return JsonConvert.SerializeObject(report);

        }

        /// <summary>
        /// The JSON is parsed on the calling thread, so malformed input throws here before any task
        /// starts; both callbacks pass only the task id, with no result or message.
        /// </summary>
        public string DoMassReportAction(string massReportActionJson)
        {
            MassReportAction massReportAction = JsonConvert.DeserializeObject<MassReportAction>(massReportActionJson);

            Task task = Task.Run(() =>
            {
                // Any dialogs raised by the action are owned by the open progress form if there is
                // one, otherwise by this form.
                IWin32Window appropriateWindow = this.GetProgressForm();
                if ( appropriateWindow == null )
                    appropriateWindow = this;

                _controllerProvider.CatchAction(massReportAction, appropriateWindow);
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                    InvokeScript("window.externalObj.fail", new object[] { t.Id.ToString() });
                else
                    InvokeScript("window.externalObj.success", new object[] { t.Id.ToString() });
            });

            return task.Id.ToString();

        }

        /// <summary>
        /// Synchronous; the filters are kept in _filters and the filtered list is returned directly
        /// as JSON.
        /// </summary>
        public string GetFilteredData(string filtersString)
        {
            _filters = JsonConvert.DeserializeObject<MassReportFiltering>(filtersString);

            var filteredData = _controllerProvider.GetFilteredReportList(_filters);

            return JsonConvert.SerializeObject(filteredData);
        }

        /// <summary>
        /// Saves the reports edited on the page through the controller and returns nothing to the
        /// page.
        /// </summary>
        public void UpdateReports(String reportsString)
        {
            List<Report> reports = JsonConvert.DeserializeObject<List<Report>>(reportsString);

            _controllerProvider.UpdateReports(reports);

        }

        /// <summary>
        /// Returns an operation id at once; success with this id is sent only after the loop ends
        /// without a storage failure, while each printed report is answered separately through
        /// PrintReportInWord's own task ids.
        /// </summary>
        public string StartGeneration(string massReportActionJson, bool offValidation)
        {
            Guid massReportOperationId = Guid.NewGuid();

            ProgressFormShowMessage($"Проверяем доступность файлового хранилища...");
            
            // The storage check comes before Word is created, so a failed check closes the
            // progress form and returns without starting Word or the loop.
            bool breakGen = !_controllerProvider.CheckNetworkFileStorageAccess();
            if (breakGen)
            {
                ProgressFormClose();
                ShowMessage("Нет доступа к файловому хранилищу. Формирование отчетов невозможно.");
                return massReportOperationId.ToString();
            }

            ProgressFormShowMessage("Создаем объект Word...");
            // Word is created through COM and kept in a field. PrintReportInWord uses
            // the same instance, and KillWordObject quits and releases it.
            _wordObject = (Microsoft.Office.Interop.Word.Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");

            // Word stays hidden while reports are printed into it.
            _wordObject.Visible = false;

            MassReportAction massReportAction = JsonConvert.DeserializeObject<MassReportAction>(massReportActionJson);

            var allTasks = new List<Task>();

            // The loop iterates this saved reference; the validating branch later replaces
            // massReportAction.ReportList with a one-report list, which does not change the list
            // being walked.
            List<Report> reportList = massReportAction.ReportList;

            // Snapshots are taken only for a positive interval; otherwise statisticHelper stays
            // null and the ?. calls below do nothing.
            StatisticHelper statisticHelper = null;
            if (Settings.Instance.MassReportDataSnapshotIntervalInMinutes > 0)
                statisticHelper = new StatisticHelper(DATA_SNAPSHOT_PATH,
                    Settings.Instance.MassReportDataSnapshotIntervalInMinutes);

            // Exceptions thrown inside the loop stay in the started task; this catch handles only
            // failures while the task is being started.
            try
            {
                // The loop runs on a pool thread so the page's call returns immediately; reports
                // are handled one by one, each waiting for a permit first.
                Task.Run(() =>
                {
                    statisticHelper?.Start();
                    // Counts from 1 for log lines such as report 3 of 10; it grows in finally, so
                    // skipped and failed reports advance it too.
                    int generationReportCount = 1;
                    foreach (var report in reportList)
                    {
                        // Each report takes one of the 20 permits before its data is collected,
                        // and the permit is given back in the continuation of
                        // PrintReportInWord, or at once if the report never reaches printing.
                        // This caps how many reports can be waiting for the
                        // page to return print parameters at one time.
                        _reportSemaphore.Wait();
                        try
                        {
                            string startGenerationMessage = $"Начали собирать данные для отчета: {report.DebtorName} ({report.ProcedureShortName})";

                            _log.Info($"Отчет {generationReportCount} из {reportList.Count}. {startGenerationMessage} ");
                            GenerationReport genReport = null;
                            // With validation off, data is gathered directly; with it on, the
                            // action is narrowed to this one report and the controller validates
                            // it with the form's Owner as the window for any prompts.
                            if (offValidation)
                            {
                                ProgressFormShowMessage(startGenerationMessage);
                                genReport = _controllerProvider.PrepareReportData(report);
                                string collectDataMessage = $"Собрали данные: {report.DebtorName} ({report.ProcedureShortName})";
                                ProgressFormShowMessage(collectDataMessage);
                                _log.Debug(collectDataMessage);
                            }
                            else
                            {
                                massReportAction.ReportList = new List<Report> { report };
                                genReport = _controllerProvider.PrepareReportDataWithValidation(massReportAction, Owner);
                            }

                            _log.Debug($"Начали получение доп. данных по отчету номер {generationReportCount}");
                            // Section settings and preview options are read for every report,
                            // including one that is skipped below.
                            var currentSectionSettingsJson = _controllerProvider.GetCurrentSectionSettingsJson();
                            var currentReportPreviewOptionsJson = _controllerProvider.GetCurrentReportPreviewOptionsJson();
                            _log.Debug($"Закончили получение доп. данных по отчету номер {generationReportCount}");

                            // A null result or a null ReportModel means the data could not be
                            // gathered; the report is skipped and its permit returned at once,
                            // since no print call will follow for it.
                            if (genReport?.ReportModel != null)
                            {
                                _log.Debug($"Начали укомлектовывать объект для генерации по отчету номер {generationReportCount}");
                                genReport.ManagerSign = _controllerProvider.GetCurrentManagerSign();
                                // An empty or null signature string gives HasManagerSign false.
                                genReport.HasManagerSign = !string.IsNullOrEmpty(genReport.ManagerSign);

                                // The JSON strings are parsed into untyped objects so that, when
                                // the report is serialized for the page, they appear as nested
                                // JSON objects rather than quoted strings.
                                genReport.SectionSettings = JsonConvert.DeserializeObject(currentSectionSettingsJson);
                                genReport.RenderConfig = JsonConvert.DeserializeObject(currentReportPreviewOptionsJson);
                                _log.Debug($"Закончили укомплектовывать объекты для генерации по отчету номер {generationReportCount}");

                                // The permit taken for this report stays held here; it is released
                                // only once the page has rendered the report and called
                                // PrintReportInWord.
                                SendGenerationCommand(genReport);
                            }
                            else
                            {
                                _log.Debug($"По отчету номер {generationReportCount} не получилось собрать какие-то данные, пропускаем его");
                                ProgressFormShowMessage($"Пропускаем отчет {report.DebtorName} ({report.ProcedureShortName})");
                                _reportSemaphore.Release();
                                // Advances the page's report counter so that skipped reports are
                                // counted too.
                                PlusReportNumber();
                            }
                        }
                        catch (IOException)
                        {
                            // A storage error ends the whole run: the permit is released, breakGen
                            // stops the final success call, and the loop breaks; reports already
                            // sent to the page keep their permits until they are printed.
                            _reportSemaphore.Release();
                            breakGen = true;
                            ProgressFormClose();
                            ShowMessage("Пропал доступ к файловому хранилищу. Формирование отчетов прекращено.");
                            break;
                        }
                        catch (UnauthorizedAccessException)
                        {
                            // Same handling as a storage error, with a message about missing write
                            // rights.
                            _reportSemaphore.Release();
                            breakGen = true;
                            ProgressFormClose();
                            ShowMessage("У пользователя не хватает прав на запись в файловое хранилище. Формирование отчетов невозможно.");
                            break;
                        }
                        catch (Exception ex)
                        {
                            // Any other error skips only this report: the permit is released, the
                            // page counter advances and the loop moves to the next report.
                            _log.Error($"По отчету номер {generationReportCount} произошла ошибка: {ex.Message}", ex);
                            _reportSemaphore.Release();
                            PlusReportNumber();
                        }
                        finally
                        {
                            _log.Debug($"Работа по сбору данных по отчету номер {generationReportCount} завершена");
                            generationReportCount++;
                        }
                    }

                    // Runs after the loop however it ended, including after a break.
                    statisticHelper?.Stop();

                    // After a storage failure neither success nor fail is sent for the operation
                    // id; the user is told through ShowMessage instead.
                    if (!breakGen)
                        InvokeScript("window.externalObj.success", new object[] { massReportOperationId.ToString() });

                });
            }
            catch (Exception ex)
            {
                _log.Error("Произошла критическая ошибка генерации отчетов", ex);
                // Process timing is recorded before the page is told of the failure and the
                // exception is rethrown to the caller.
                ProcessTimeHelper.Instance.RecordResult();

                InvokeScript("window.externalObj.fail", new object[] { massReportOperationId.ToString() });
                throw;
            }

            return massReportOperationId.ToString();
        }

        public void UpdateDataInForm()
        {
            // Called with no arguments, so InvokeScriptLocal produces updateDataInForm('').
            InvokeScript("window.externalObj.updateDataInForm");
        }

        /// <summary>
        /// Prepares one report for the page and starts timing the page's HTML preparation, which
        /// PrintReportInWord ends.
        /// </summary>
        public void SendGenerationCommand(GenerationReport report)
        {
            // Backslashes are doubled first and single quotes escaped second, so the JSON survives
            // being placed in a single-quoted JavaScript string by InvokeScriptLocal; e.g. it's
            // becomes it\'s and a\b becomes a\\b; the other order would double the backslash added
            // before each quote.
            string reportJson = JsonConvert.SerializeObject(report).Replace("\\", "\\\\").Replace("'", "\\'");
            // The subprocess id is kept in a field so that PrintReportInWord can end the same
            // timing when the page calls back.
            _templatePreparingCallbackId = ProcessTimeHelper.Instance.StartSubprocess(ProcessType.HtmlPreparing);
            InvokeScript("window.externalObj.generateReportByTemplate", reportJson);
        }

        public void PlusReportNumber()
        {
            // Tells the page to advance its count of handled reports.
            InvokeScript("window.externalObj.plusReportNumber");
        }

        public void KillWordObject()
        {
            // Quits the Word instance created by StartGeneration and releases its COM reference.
            _wordObject.Quit();
            Marshal.ReleaseComObject(_wordObject);
        }

        public void LogAction(string message)
        {
            // Lets the page write its own messages into this form's log at Debug level.
            _log.Debug(message);
        }

        /// <summary>
        /// Called with print parameters for a report the page has rendered; the HTML-preparation
        /// timing is ended first, then printing runs on a pool thread with the shared Word
        /// instance.
        /// </summary>
        public string PrintReportInWord(string printParamsString)
        {
            ProcessTimeHelper.Instance.EndSubprocess(_templatePreparingCallbackId);

            PrintParams parsedParams = JsonConvert.DeserializeObject<PrintParams>(printParamsString);

            Task<bool> task = Task.Run(() =>
            {
                return _controllerProvider.PrintReport(parsedParams, _wordObject);
            });

            task.ContinueWith(t =>
            {
                // Released before the callback and whether printing failed or not, so the
                // generation loop can always go on to its next report.
                _reportSemaphore.Release();
                if (t.IsFaulted)
                    InvokeScript("window.externalObj.fail", new object[] { t.Id.ToString() });
                else
                    InvokeScript("window.externalObj.success", new object[] { t.Id.ToString() });
            });

            return task.Id.ToString();

        }

        /// <summary>
        /// The id is a new Guid rather than a task id because success is sent through
        /// ucWebView2.InvokeExternalObjectSuccess with this Guid after the controller opens the
        /// report on the UI thread.
        /// </summary>
        public string OpenReport(string reportString)
        {

            Report report = JsonConvert.DeserializeObject<Report>(reportString);
            Guid callBackId = Guid.NewGuid();

            Task.Run(() =>
            {
                // BeginInvoke only queues the delegate, so errors from OpenReport are raised on
                // the UI thread, not inside this try.
                try
                {
                    BeginInvoke(new MethodInvoker(() =>
                    {
                        _controllerProvider.OpenReport(report, this);
                        ucWebView2.InvokeExternalObjectSuccess(callBackId, null);
                    }));


                }
                catch(Exception ex)
                {
                    throw ex;
                }

            });

            return callBackId.ToString();
        }        

        public void OpenInstruction()
        {
            // Opens the instruction address from InstructionUrlHelper with the system's default
            // handler.
            System.Diagnostics.Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.GeneratingQuarterryReportAu));
        }

        public string OpenReportFolder(string manProcIdString, string fileName)
        {
            if (!Guid.TryParse(manProcIdString, out var manProcId))
                throw new ArgumentException("Неверный формат идентификатора процеруды");

            // No continuation is attached here, so the page gets no success or fail for the
            // returned id.
            Task task = Task.Run(() => _controllerProvider.OpenReportFolder(manProcId, fileName, this));

            return task.Id.ToString();

        }

        public void SendStatusChangedStatistic(int reportStatusInt)
        {
            // The integer from the page is cast to ReportStatus without a range check; a value
            // outside the enum is passed on as it is.
            ReportStatus reportStatus = (ReportStatus)reportStatusInt;
            _controllerProvider.SendStatusChangeStatistic(reportStatus);
        }

        public string GetFullPath(string guidString, string fileName)
        {
            if (!Guid.TryParse(guidString, out var guid))
                throw new ArgumentException("Неверный идентификатор процедуры");
            // Synchronous; a malformed id throws ArgumentException, otherwise the path built by
            // the controller is returned as plain text.
            return _controllerProvider.GetReportFullPath(guid, fileName);
        }

        public string GetSupportIsActive()
        {
            var isActive = _controllerProvider.GetSupportIsActive();
            // The flag is returned as JSON text, true or false.
            return JsonConvert.SerializeObject(isActive);
        }

        public string ShowInactiveSupportWarning()
        {
            // The warning runs on a pool thread and, as in ShowMessage, the empty continuation
            // sends no callback for the returned id.
            Task task = Task.Run(() =>
            {
                _controllerProvider.ShowInactiveSupportWarning(this);
            });

            task.ContinueWith(t =>
            {
            });

            return task.Id.ToString();

        }

        public string IsReportDocExist(string reportJson)
        {
            var report = JsonConvert.DeserializeObject<Report>(reportJson);

            // The check runs on the calling thread against the path the controller builds from
            // ManProcId and FileName, and the answer is the JSON text true or false.
            var fullPath = _controllerProvider.GetReportFullPath(report.ManProcId, report.FileName);

            return JsonConvert.SerializeObject(File.Exists(fullPath));
        }

        public string GetReportsForPrint(string reportJson)
        {
            var reports = JsonConvert.DeserializeObject<List<Report>>(reportJson);
            // The reports chosen by the controller for printing are returned directly as JSON.
            return JsonConvert.SerializeObject(_controllerProvider.GetReportsForPrint(reports));
        }

        /// <summary>
        /// Same Guid callback scheme as OpenReport, but the boolean result is sent as JSON, and a
        /// failure sends fail with the message before the exception is rethrown on the UI thread.
        /// </summary>
        public string OpenAttachedDocsArbitrForm(String reportJson)
        {
            Report report = JsonConvert.DeserializeObject<Report>(reportJson);
            Guid callBackId = Guid.NewGuid();

            var taskRun = Task.Run(() =>
            {
                try
                {
                    BeginInvoke(new MethodInvoker(() =>
                    {
                        try
                        {
                            bool result = _controllerProvider.OpenAttachedDocsForm(report, this);
                            ucWebView2.InvokeExternalObjectSuccess(callBackId, JsonConvert.SerializeObject(result));
                        }
                        catch (Exception ex)
                        {
                            ucWebView2.InvokeExternalObjectFail(callBackId, ex.Message);
                            throw ex;
                        }
                    }));


                }
                catch (Exception ex)
                {
                    throw ex;
                }

            });

            return callBackId.ToString();
        }

        public string PrepareDocumentsForMyArbitr(string manProcIdString)
        {
            // A malformed id throws before any task is started, so no callback is sent for it.
            if (!Guid.TryParse(manProcIdString, out var manProcId))
                throw new ArgumentException("Недопустимый идентификатор процедуры");

            var task = Task.Run(() =>
            {
                _controllerProvider.PrepareDocumentsForMyArbitr(manProcId);
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    // в старом дотнете проблемы с ситуацией, когда проставляется result при неудачном выполнении таск
                    //поэтому вместо собранной бизнес-исключительной ситуации
                    //получаем свободный текст. Удаляем кавычки для передачи в JS
                    var result = JsonConvert.SerializeObject(t.Exception.InnerException.Message).Replace("\"", "");
                    InvokeScript("window.externalObj.fail", new object[] { task.Id.ToString(), result });
                }
                else
                    InvokeScript("window.externalObj.success", new object[] { task.Id.ToString() });
            });

            return task.Id.ToString();

        }

        public string OpenDocSignForm(string manProcIdString)
        {
            if (!Guid.TryParse(manProcIdString, out var manProcId))
                throw new ArgumentException("Недопустимый идентификатор процедуры");

            var task = Task.Run(() =>
            {
                // The controller call runs on the pool thread itself, without Invoke; a failure
                // sends the inner exception's message with fail.
                _controllerProvider.OpenDocSignForm(manProcId);
            });

            task.ContinueWith(t =>
            {
                if (!t.IsFaulted)
                    InvokeScript("window.externalObj.success", new object[] { task.Id.ToString() });
                else
                    InvokeScript("window.externalObj.fail", new object[] { task.Id.ToString(), t.Exception.InnerException.Message });
            });

            return task.Id.ToString();
        }

        public string OpenPacketReportsForm()
        {
            var task = Task.Run(() =>
            {
                // Invoke blocks the pool task until the controller call returns on the UI thread,
                // so the callback is sent only after that.
                this.Invoke(new MethodInvoker(() =>
                {
                    _controllerProvider.OpenPacketReportsForm(this);
                }));
            });

            task.ContinueWith(t =>
            {
                if (!t.IsFaulted)
                    InvokeScript("window.externalObj.success", new object[] { task.Id.ToString() });
                else
                    InvokeScript("window.externalObj.fail", new object[] { task.Id.ToString(), t.Exception.InnerException.Message });
            });

            return task.Id.ToString();
        }

        public string OpenReportSentCreditorsForm(string reportsJson)
        {
            var parsedReports = JsonConvert.DeserializeObject<List<Report>>(reportsJson);

            var task = Task.Run(() =>
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    // The form is disabled on the UI thread before the controller call and
                    // re-enabled in the continuation, which runs whether the call failed or not.
                    this.Enabled = false;
                    _controllerProvider.OpenReportSentCreditorsForm(parsedReports, this);
                }));
            });

            task.ContinueWith(t =>
            {
                BeginInvoke(new MethodInvoker(() => this.Enabled = true));
                if (t.IsFaulted)
                    InvokeScript("window.externalObj.fail", new object[] { task.Id.ToString() });
                else
                    InvokeScript("window.externalObj.success", new object[] { task.Id.ToString() });
            });

            return task.Id.ToString();
        }

        /// <summary>
        /// Выбор процедур для генерации сгруппированных отчетов
        /// </summary>
        /// <param name="procedureCount"></param>
        /// <returns></returns>
        public string OpenSplitGenerationSettingsForm(int procedureCount)
        {
            var task = Task.Run(() =>
            {
                // The controller's return value is serialized and sent to the page with success.
                return _controllerProvider.OpenSplitGenerationSettingsForm(procedureCount, this);
            });

            task.ContinueWith(t =>
            {
                if (!t.IsFaulted)
                    InvokeScript("window.externalObj.success", new object[] { task.Id.ToString(), JsonConvert.SerializeObject(t.Result) });
                else
                    InvokeScript("window.externalObj.fail", new object[] { task.Id.ToString(), t.Exception.InnerException.Message });
            });

            return task.Id.ToString();
        }

        public void SendStatisticToDatamart(int statisticNumber)
        {
            // Negative numbers are ignored; others, such as 515, 516 and 517 sent by the
            // background-task methods below, go to the controller.
            if (statisticNumber < 0 )
                return;

            _controllerProvider.SendStatisticToDatamart(statisticNumber);
        }

        private void FormMassReport_Load(object sender, EventArgs e)
        {
            // The scripting object is set before Navigate so that the page can reach this form's
            // methods under the name external, set in the designer, once it loads.
            ucWebView2.ObjectForScriptng = this;
            FixWindowSizeByScale();
            ucWebView2.Navigate(PathHelper.GetPath(WEB_PATH));
        }

        private delegate void InvokeScriptDelegate(string script, params object[] args);
        /// <summary>
        /// Posts the script call to the UI thread with BeginInvoke and returns without waiting; it
        /// acts only when called off the UI thread on a form that is not disposed.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            if (IsDisposed || !InvokeRequired)
                return;

            BeginInvoke(new InvokeScriptDelegate(InvokeScriptLocal), script, args);
        }

        private void InvokeScriptLocal(string script, params object[] args)
        {
            // Every argument is turned into text and wrapped in single quotes, so each value
            // reaches JavaScript as a string; e.g. script f with arguments 12 and ok gives f('12',
            // 'ok'); and with no arguments gives f('');.
            string argsString = $"'{string.Join("', '", args.Select(t => t.ToString()))}'";
            string localScript = $"{script}({argsString});";

            // Nothing runs while the browser control has no window handle.
            if (ucWebView2.IsHandleCreated)
            {
                ucWebView2.InvokeScript(localScript);
            }
        }

        /// <summary>
        /// Запускает генерацию отчетов в фоне.
        /// </summary>
        /// <param name="dataJson"></param>
        /// <returns></returns>
        public string BackgroudReportGeneration(string dataJson)
        {
            // Runs on a pool thread through TaskRunWithCallback; success carries the remaining
            // action as JSON, or an empty string when every report was removed.
            return TaskRunWithCallback(() =>
            {
                MassReportAction report = JsonConvert.DeserializeObject<MassReportAction>(dataJson);

                // Блокируем добавление за прошедший период отчетов, которые уже генерируются в фоне.
                Quarter lastQuarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
                // Procedures that the controller reports as already having a record for the end
                // date of the quarter containing today are collected into a set for lookups during
                // RemoveAll.
                HashSet<System.Guid> manProcIds = new HashSet<Guid>(
                    _controllerProvider.GetGuidsWithRecordInReportTable(lastQuarter.EndDate));
                report.ReportList.RemoveAll(x => manProcIds.Contains(x.ManProcId));

                if (!report.ReportList.Any())
                {
                    return string.Empty;
                }
                // MakeReports replaces the list with the reports it builds, and those are saved
                // before the background task is inserted.
                report.ReportList = _controllerProvider.MakeReports(report);

                _controllerProvider.UpdateReports(report.ReportList);

                // The task is built for the controller's user with the reports converted at Ready
                // status.
                BackgroundTasksInfo task = BackgroundTasksController.NewInfoForGenerationReportAU(_controllerProvider.UserId,
                    BackgroundTasksController.ConvertTo(report, ReportStatus.Ready));

                BackgroundTasksDAO.DoInsert(task);

                SendStatisticToDatamart(515);
                
                return JsonConvert.SerializeObject(report);
            });
        }

        public string BackgroudReportGeneration2(string dataJson)
        {
            return TaskRunWithCallback(() =>
            {
                MassReportAction report = JsonConvert.DeserializeObject<MassReportAction>(dataJson);

                // GetValueOrDefault gives the enum's zero value when the page sends no
                // ReportAction.
                ReportStatus newReportStatus = report.ReportAction.GetValueOrDefault();

                // Блокируем добавление отчетов, которые уже генерируются в фоне.
                report.ReportList.RemoveAll(x => x.IsAddedInBackgroundTask);

                if (!report.ReportList.Any())
                {
                    return string.Empty;
                }

                // Remaining reports are marked and saved before the task is inserted, so the
                // stored reports carry the mark that the RemoveAll above checks.
                report.ReportList.ForEach(x => x.IsAddedInBackgroundTask = true);

                _controllerProvider.UpdateReports(report.ReportList);

                BackgroundTasksInfo task = BackgroundTasksController.NewInfo(_controllerProvider.UserId, TaskOperationType.GenerationReportAU,
                    BackgroundTasksController.ConvertTo(report, newReportStatus));

                BackgroundTasksDAO.DoInsert(task);

                SendStatisticToDatamart(516);
                return JsonConvert.SerializeObject(report);
            });
        }

        /// <summary>
        /// Проверяет наличие в фоновых заданиях задание с генерацией отчетов.
        /// </summary>
        /// <returns></returns>
        public string HaveBackgroundTasks()
        {
            return TaskRunWithCallback(() =>
            {
                // The controller's answer is sent to the page as JSON through success.
                return JsonConvert.SerializeObject(_controllerProvider.HaveBackgroundTasks());
            });
        }

        /// <summary>
        /// Открывает форму с задачами по массовому формированию отчеов, выполняемыми в фоне.
        /// </summary>
        /// <returns></returns>
        public string OpenFormBackgroundTasks()
        {
            return TaskRunWithCallback(() =>
            {
                // Invoke opens the form on the UI thread and waits for the controller call to
                // return, so statistic 517 is sent only after that, followed by success with an
                // empty result.
                this.Invoke(new Action(() =>
                _controllerProvider.OpenFormBackgroundTasks(this)));

                SendStatisticToDatamart(517);
            });
        }

        #region Служебные методы
        /// <summary>
        /// Обертка для метода <see cref="Task.Run"/> с методом обратного вызова <see cref="BrowserCallback"/>,
        /// который возвращает в браузер ошибку или резульат выполнения.
        /// </summary>
        /// <param name="dataFunc"></param>
        /// <returns></returns>
        private string TaskRunWithCallback(Func<string> dataFunc)
        {
            // The continuation picks the BrowserCallback(Task<string>) overload, so the function's
            // string result is sent to the page.
            var task = Task.Run(dataFunc);
            
            task.ContinueWith(t => BrowserCallback(t));

            return task.Id.ToString();
        }

        /// <summary>
        /// См. TaskRunWithCallback(Func<string> dataFunc)
        /// </summary>
        /// <param name="dataFunc"></param>
        /// <returns></returns>
        private string TaskRunWithCallback(Action act)
        {
            // Same scheme for work with no result; the BrowserCallback(Task) overload sends an
            // empty string on success.
            var task = Task.Run(act);

            task.ContinueWith(t => BrowserCallback(t));

            return task.Id.ToString();
        }

        /// <summary>
        /// Result is read only for a completed task, since reading Result of a faulted task would
        /// throw.
        /// </summary>
        private void BrowserCallback(Task<string> t) => BrowserCallback(t, t.IsCanceled || t.IsFaulted ? string.Empty : t.Result);

        private void BrowserCallback(Task t) => BrowserCallback(t, string.Empty);

        private void BrowserCallback(Task t, string result)
        {
            // Fail carries the task id and the first inner exception's message; success carries
            // the task id and the result text.
            if (t.IsCanceled || t.IsFaulted)
                InvokeScript("window.externalObj.fail", new object[] { t.Id.ToString(), t.Exception.InnerException.Message });
            else
                InvokeScript("window.externalObj.success", new object[] { t.Id.ToString(), result });

        }

        public void ProgressFormStart()
        {
            // The form stays disabled while the progress form is open, until ProgressFormClose
            // enables it again.
            this.Enabled = false;
            _controllerProvider.ProgressFormStart(PROGRESS_FORM_FORM_TITLE, PROGRESS_FORM_START_TEXT, false, this);
        }

        public void ProgressFormClose()
        {
            this.Enabled = true;
            // Also called from StartGeneration when storage is unreachable, to close the progress
            // form before the message is shown.
            _controllerProvider.ProgressFormClose();
        }

        public void ProgressFormShowMessage(string text)
        {
            // Used by StartGeneration from its pool thread to report each step of generation.
            _controllerProvider.ProgressFormShowMessage(text);
        }

        public IWin32Window GetProgressForm()
        {
            return _controllerProvider.GetProgressForm();
        }
        #endregion
        #endregion
    }
}
