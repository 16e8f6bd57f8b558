using GARTARO.Common.CS;
using GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model;
using GARTARO.WebView2Adapter;
using GARTARO.WebView2Adapter.Messages.ConsoleMessages;
using App.DataExchange;
using App.Procedures;
using DebtorAccountsData;
using Interop.Datamart;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Manager;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.AnalyseOfCompletedProcedures;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Forms
{
    /// <summary>
    /// Класс формы "Анализ завершенных процедур в части получения денег с депозита"
    /// </summary>
    [ComVisible(true)] // Компонент для HTML этой формы дожен иметь доступ
    public class FormAnalysisOfCompletedProcedure : Form, IAnalyseOfCompletedProceduresExternal
    {
        #region Поля
        /// <summary>
        /// Системный лог, для записи ошибок
        /// </summary>
        private static readonly ILog m_log = LogManager.GetLogger(typeof(FormAnalysisOfCompletedProcedure));

        /// <summary>
        /// Идентификатор арбитражного управляющего
        /// </summary>
        private Guid m_managerId = Guid.Empty;

        /// <summary>
        /// Полный путь к папке "Ходатайство в суд с распределением", которая лежит в корне папки конкретного должника в хранилище. 
        /// Папка создается, если она отсутствует 
        /// </summary>
        private string m_fullPathToFolder = string.Empty;

        /// <summary>
        /// Признак того, что обработка XML файла идет в предприятии или на сервере БД
        /// </summary>
        private bool m_isEnterprise = true;

        /// <summary>
        /// Контернер разбора XML пакета
        /// </summary>
        private IDepositBridge m_bridge;

        /// <summary>
        /// Ссылка на мост между глтбалми js переменными и объектами
        /// </summary>
        private ProcedureDepositCache m_bridgeJS;

        /// <summary>
        /// Константа названия html файла с главным шаблоном
        /// </summary>
        private const string m_contentHtmlFilename = "analysis.index.html";

        /// <summary>
        /// Полный путь к файлу с образцом таблицы для импорта депозитов.
        /// </summary>
        private readonly string m_pathToExample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xslt", "ngeneration", "custom", "Все процедуры", "ФЛ", "Депозиты_пример.xlsx");

        /// <summary>
        /// Контейнер компонентов формы
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Контейнер браузера для отображения HTML содержимого формы
        /// </summary>
        private UCWebView2Container webViewContainer;
        #endregion

        #region Конструктор
        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="FormAnalysisOfCompletedProcedure"/>.
        /// </summary>
        public FormAnalysisOfCompletedProcedure(IDepositBridge depositBridge, Guid managerId, bool isEnterprise)
        {
            InitializeComponent();

            m_bridge = depositBridge;
            m_managerId = managerId;
            m_isEnterprise = isEnterprise;

            // In enterprise mode the service gets null instead of the manager id, so its queries
            // are not narrowed to one manager; otherwise they use the given managerId.
            if (isEnterprise)
                m_bridgeJS = new ProcedureDepositCache(depositBridge.Connection, null);
            else
                m_bridgeJS = new ProcedureDepositCache(depositBridge.Connection, managerId);
        }
        #endregion

        #region Обработчики событий контейнера и формы
        /// <summary>
        /// Обработчик события загрузи формы.
        /// </summary>
        /// <param name="sender">Инициатор события.</param>
        /// <param name="e">Данные передаваемые с событием.</param>
        private void FormSendMessageAndGetResultFromBank_Load(object sender, EventArgs e)
        {
            // The scripting object must be set before Navigate so the page's "external" object is
            // available as soon as its scripts run.
            webViewContainer.ObjectForScriptng = this;

            webViewContainer.Navigate(PathHelper.GetPath(m_contentHtmlFilename));
            // AdjustSize runs in Load because Owner is only known once the form is shown with an
            // owner; without an owner the size stays as designed.
            AdjustSize();
        }

        /// <summary>
        /// Скорректировать размер формы
        /// </summary>
        private void AdjustSize()
        {
            // Without an owner there is no screen to measure against, and the designed size is
            // kept unchanged.
            if (Owner != null)
            {
                Rectangle workingArea = Screen.FromControl(Owner).WorkingArea;

                // Each dimension is clamped on its own to the owner's screen working area. For
                // example, a 900x581 form on a 1366x540 working area becomes 900x540.
                int correctedHeight = this.Size.Height, correctedWidth = this.Size.Width;
                if (correctedHeight > workingArea.Height)
                    correctedHeight = workingArea.Height;

                if (correctedWidth > workingArea.Width)
                    correctedWidth = workingArea.Width;

                this.Size = new Size(correctedWidth, correctedHeight);
            }
        }

        /// <summary>
        /// Показать сообщение об ошибке в выполняемом асинхронно методе
        /// </summary>
        /// <param name="preText">Текст перед сообщением об ошибке, который поясняет что за операция была выполняемая</param>
        /// <param name="ex">Исключение, которое выпало</param>
        private void ShowAsyncError(string preText, Exception ex)
        {
            // Invoke marshals the error display to the UI thread, because ShowAsyncError is called
            // from Task.Run and ContinueWith callbacks on pool threads.
            this.Invoke(new Action(() =>
                       {
                           m_bridge.ShowError(preText, ex, this);
                       }));
        }

        /// <summary>
        /// Обработчик события закрытия формы
        /// </summary>
        /// <param name="sender">Объект, который вызвал событие</param>
        /// <param name="e">Аргументы, которые связаны с событием</param>
        private void FormSendMessageAndGetResultFromBank_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The temporary example copies are removed when the form closes, because
            // OpenImportDepositsExampleFile leaves them on disk for the user to open.
            CleanTempDirectory();
        }

        /// <summary>
        /// Выполняет очистку временной папки, созданной для хранения временных копий файлов с образцом таблицы для импорта депозитов.
        /// </summary>
        private void CleanTempDirectory()
        {
            try
            {
                // Полный путь к папке, содержащей временные копии файлов с образцом таблицы для импорта депозитов.
                var impExamplesFolderPath = Path.Combine(Path.GetTempPath(), "ama_temp");
                if (Directory.Exists(impExamplesFolderPath))
                {
                    // Перебор имеющихся во временной папке файлов с шаблонами вида: "Депозиты_пример_yyyyMMdd.xlsx", 
                    // которые соответствуют необходимому формату. Данные файлы получаются в результате запуска примера для импорта депозитов.
                    foreach (var exampleFilePath in Directory.GetFiles(impExamplesFolderPath))
                    {
                        var exampleFileName = Path.GetFileName(exampleFilePath);
                        // Only files with the example prefix are deleted; other files in the
                        // shared temporary folder are left alone, and they keep the folder from
                        // being removed.
                        if (!exampleFileName.StartsWith("Депозиты_пример_"))
                            continue;

                        // A copy that is still open, for example in Excel, cannot be deleted; it
                        // is skipped so the remaining copies are still cleaned up.
                        try
                        {
                            // Попытка удалить временную копию файла с шаблоном таблицы для импорта депозитов
                            File.Delete(exampleFilePath);
                        }
                        catch
                        {
                            //ignore
                        }
                    }

                    // Если внутри временной папки больше нет файлов, относящихся к примеру для импорта депозитов,
                    // то выполняется удаление временной папки
                    var remainingFiles = Directory.GetFiles(impExamplesFolderPath);
                    // The folder is deleted only when it is empty, so a locked copy or an
                    // unrelated file keeps it in place.
                    if (!remainingFiles.Any())
                        Directory.Delete(impExamplesFolderPath);
                }
            }
            catch (DirectoryNotFoundException)
            {
                //ignore
            }
            catch (Exception e)
            {
                // Cleanup failures are only logged, so they never block closing the form.
                m_log.Error("Произошла ошибка при очистке файлов с шаблонами таблиц для импорта депозитов во временной папке.", e);
            }
        }

        /// <summary>
        /// Отправление статистики просмотра формы "Анализ завершенных процедур в части получения денег с депозита".
        /// </summary>
        /// <param name="section">Секция для отправки.</param>
        private void SendStatisticDependsOnSection(DMStatisticSections section)
        {
            DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, section);
        }
        #endregion

        #region Обработчики событий JS

        /// <summary>
        /// Закрывает форму с результатом OK
        /// </summary>
        public void CloseForm()
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Заново отображает в HTML контейнере данные согласно поставленному фильтру
        /// </summary>
        /// <param name="queryJson">Объект фильтра, представленный в JSON строке</param>
        /// <returns>Возвращает идентификатор выполняемой операции</returns>
        public string GetData(string queryJson)
        {
            // Every JS-callable operation returns a request id at once and later answers through
            // window.externalObj.success or fail with that same id, so the page can match the
            // callback to its call.
            Guid requestId = Guid.NewGuid();

            //Запускается перезагрузка данных таблицы в асинхронном режиме
            Task.Run(() =>
            {
                // Deserialization runs inside the task, so malformed JSON faults the task and is
                // answered through the fail callback rather than thrown back to the page.
                ProceduresDepositQuery query = JsonConvert.DeserializeObject<ProceduresDepositQuery>(queryJson);

                var source = m_bridgeJS.GetDeposits(query);

                var json = JsonConvert.SerializeObject(source);
                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), json);
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
           {
               // Only faulted tasks are answered here; on success the task body has already called
               // success.
               if (task.IsFaulted)
               {
                   // InnerException is used because task.Exception is an AggregateException
                   // wrapping the real error.
                   ShowAsyncError("Произошла ошибка при загрузке списка процедур", task.Exception.InnerException);
                   string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                   this.webViewContainer.InvokeScript(script);
               }
           });

            return requestId.ToString();
        }

        /// <summary>
        /// Открывает свойства депозита выбранный в списке для процедуры
        /// </summary>
        public string OpenDepositProps(string manProcIdStr)
        {
            Guid requestId = Guid.NewGuid();

            Task.Run(() =>
            {
                Func<bool> func = () =>
                {
                    Guid manProcId = Guid.Empty;
                    // A request id that does not parse as a Guid yields false without opening the
                    // dialog.
                    if (Guid.TryParse(manProcIdStr, out manProcId))
                    {
                        InfoAboutDeposit depositInfo = m_bridge.OpenInfoAboutDeposit(manProcId, this);
                        // A null result from the deposit dialog is taken as a cancel and returns
                        // false, leaving the table unchanged.
                        if (depositInfo != null)
                        {
                            //Записать данные о депозите в таблице на форме
                            m_bridgeJS.UpdateDepositInfo(manProcId, depositInfo);
                            return true;
                        }
                    }

                    return false;
                };

                // The deposit dialog is modal and must run on the UI thread, so the whole function
                // is invoked there and only its bool result returns to the pool thread.
                bool result = (bool)this.Invoke(func);
                string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), result);
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при открытии свойств депозита", task.Exception.InnerException);
                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Отображает окно с сообщением и кнопками "Да" и "Нет"
        /// </summary>
        public string ShowYesNo(string message)
        {
            Guid requestId = Guid.NewGuid();

            // Unlike the other calls, this task has no fault continuation, so if it fails the page
            // never gets an answer for this request id.
            Task.Run(() =>
            {
                // The page receives true or false depending on the user's choice in the dialog.
                Func<bool> func = () => { return AlertCS.YesNo(this, message); };
                bool result = (bool)this.Invoke(func);
                string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), result);
                this.webViewContainer.InvokeScript(script);
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Устанавливает флаг IsReceived в true в БД для выбранных процедур 
        /// </summary>
        /// <param name="manProcIdArrayJson"></param> Массив с идентификаторами выбранных процедур в формате Json
        /// <returns></returns>
        public string SetIsReceivedToTrue(string manProcIdArrayJson)
        {
            Guid requestId = Guid.NewGuid();

            //Запускается перезагрузка данных таблицы в асинхронном режиме
            Task.Run(() =>
            {
                // The ids arrive as a JSON array of Guid strings; an entry that is not a Guid
                // fails deserialization and the page receives fail.
                List<Guid> manProcIdList = JsonConvert.DeserializeObject<List<Guid>>(manProcIdArrayJson);
                m_bridgeJS.MarkAsReceived(manProcIdList);

                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), true);
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при проставлении отметки о получении денег с депозита для выбранных процедур", task.Exception.InnerException);

                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Открывает документ в формате Word после процедуры по факту получения денег с депозита
        /// </summary>
        /// <param name="manProcIdArrayJson"></param> Массив с идентификаторами выбранных процедур в формате Json
        public string OpenDocumentInWord(string manProcIdArrayJson)
        {
            Guid requestId = Guid.NewGuid();

            Task.Run(() =>
            {
                var manProcIdList = JsonConvert.DeserializeObject<List<Guid>>(manProcIdArrayJson);

                // Word generation shows UI owned by this form, so it runs synchronously on the UI
                // thread; success is sent only after it returns.
                this.Invoke(new Action(() =>
                {
                                m_bridge.OpenDocumentInWORD(manProcIdList, this);
                        }));

                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), string.Empty);
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при генерации документа Ходатайство в суд после завершения процедуры", task.Exception.InnerException);

                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Открывает диалог выбора каталога
        /// </summary>
        /// <returns> Возвращается выбранный путь </returns>
        public string OpenFolderDialog(string path)
        {
            Guid requestId = Guid.NewGuid();

            Task.Run(() =>
            {
                // The stored petition folder is passed along, so GetFolderForPetitionDocs must
                // have set it first; before that it is an empty string.
                Func<string> func = () => { return m_bridge.OpenFolderDialog(this, path, this.m_fullPathToFolder); };
                string result = (string)this.Invoke(func);
                // The path is URI-escaped because it is embedded in a single-quoted JS string,
                // where backslashes and quotes would otherwise break the script.
                string script = string.Format("window.externalObj.success('{0}', '{1}');", requestId.ToString(), Uri.EscapeDataString(result));
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при выборе папки для сохранения PDF документа ходатайства в суд.", task.Exception.InnerException);

                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Устанавливает путь для временного сохранения файлов в хранилище (get-ответ)
        /// </summary>
        public string GetFolderForPetitionDocs()
        {
            // Each call re-initialises the deposit folder and stores it for later folder dialogs;
            // an empty result is passed to the page as an empty string.
            this.m_fullPathToFolder = FileStorageBO.InitDepositFolder(this.m_managerId);
            if (string.IsNullOrEmpty(this.m_fullPathToFolder))
                return string.Empty;
            
            return Uri.EscapeDataString(this.m_fullPathToFolder);
        }

        /// <summary>
        /// Открывает папку в проводнике
        /// </summary>
        /// <param name="path">Это путь из текстового поля, который будет использован для открытия папки. Этот путь следует проверить на существование, если он отличается от основного</param>
        public void OpenFolder(string path)
        {
            System.Diagnostics.Process.Start(path);
        }

        /// <summary>
        /// Проверяет выбранный пользователем путь на коректность (true/false)
        /// </summary>
        /// <param name="path">Путь введённый пользователем, к папке для сохранения результата распределения</param>
        public bool ValidatePath(string path)
        {
            // Only the existence of the directory is checked, not whether it can be written to.
            return Directory.Exists(path);
        }

        /// <summary>
        /// Создает выбранную пользователем директорию и открывает её
        /// </summary>
        /// <param name="path">Путь введённый пользователем, к папке для сохранения результата распределения</param>
        public string CreateDirectoryAndOpenFolder(string path)
        {
            Guid requestId = Guid.NewGuid();

            Task.Run(() =>
            {
                Func<string, IWin32Window, bool> func = m_bridge.AskAndCreateDirectory;
                // The delegate is invoked with an explicit argument array because asking the user
                // and creating the folder both need the UI thread.
                bool result = (bool)this.Invoke(func, new object[] { path, this });

                if (result)
                {
                    // The folder is opened only after it was confirmed and created; on refusal the
                    // page just receives false.
                    System.Diagnostics.Process.Start(path);
                }

                // The result is written as a bare JS boolean literal, while other calls pass
                // quoted strings.
                string script = string.Format("window.externalObj.success('{0}', {1});", requestId.ToString(), result.ToString().ToLower());
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
                       {
                           if (task.IsFaulted)
                           {
                               ShowAsyncError("Произошла ошибка при создании папки", task.Exception.InnerException);

                               string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                               this.webViewContainer.InvokeScript(script);
                           }
                       });

            return requestId.ToString();
        }

        /// <summary>
        /// Генерация документа Ходатайство в суд после завершения процедуры и его конвертирование в PDF.
        /// </summary>
        /// <param name="manProcIdArrayJson">Массив с идентификаторами выбранных процедур в формате JSON.</param>
        /// <param name="genParamsJson">Параметры генерации PDF документа.</param>
        /// <returns>Идентификатор запроса.</returns>
        public string SaveDocumentAsPDF(string manProcIdArrayJson, string genParamsJson)
        {
            var requestId = Guid.NewGuid();

            Task.Run(() =>
            {
                var manProcIdList = JsonConvert.DeserializeObject<List<Guid>>(manProcIdArrayJson);
                var generationParameters = JsonConvert.DeserializeObject<GenerationParametersInPdf>(genParamsJson);

                this.Invoke(new Action(() =>
                {
                    // The save path and flags come only from the JSON parameters; a null
                    // genParamsJson object faults the task and the page receives fail.
                    m_bridge.GenerateDocumentInPdf(manProcIdList, this, generationParameters.PathToSave, generationParameters.AddSignatureAU, generationParameters.OpenAfterSave);
                }));
                var script = string.Format("window.externalObj.success('{0}', '');", requestId.ToString());
                this.webViewContainer.InvokeScript(script);
            })
            .ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при генерации документа Ходатайство в суд после завершения процедуры", task.Exception.InnerException);

                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Открывает диалоговое окно для выбора файла с данными о депозитах по процедурам (с последующим парсингом информации из него и сохранением данных в базу). 
        /// </summary>
        /// <returns>Возвращается идентификатор запроса, в результате которого должно быть выбрано имя файла.</returns>
        public string SelectFileForImportDeposites()
        {
            Guid requestId = Guid.NewGuid();
            Task.Run(() =>
            {
                string openFileName = null;
                var func = new Action(() =>
                {
                    using (var dlg = new OpenFileDialog()
                    {
                        Filter = "Excel файл XLSX|*.xlsx|Все файлы|*.*",
                        CheckFileExists = true,
                        Multiselect = false,
                    })
                    {
                        // The FileOk handler is detached after the dialog closes, even though the
                        // dialog is disposed right after.
                        dlg.FileOk += InputFileNameDlg_FileOk;
                        if (dlg.ShowDialog(this) == DialogResult.OK)
                        {
                            openFileName = dlg.FileName;
                        }
                        dlg.FileOk -= InputFileNameDlg_FileOk;
                    }
                });
                this.Invoke(func);
                // A cancelled dialog leaves the name null, and null is passed to the page
                // unescaped.
                if (openFileName != null)
                {
                    openFileName = Uri.EscapeDataString(openFileName);
                }
                string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), openFileName);
                this.webViewContainer.InvokeScript(script);
            }).ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при выборе файла для импорта депозитов.", task.Exception.InnerException);
                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Метод для извлечения данных файла из выбранного пути и сохранения информации в базу.
        /// </summary>
        /// <param name="escapedFilePath">Закодированный полный путь к файлу с данными.</param> 
        /// <param name="isSaveToDb">Параметр, точно ли необходимо сохранить данные в БД. Если true, то сохранение происходит автоматически, иначе перед сохранением должно быть выведено сообщение об успешном распознавании файла с просьбой подтвердить сохранение, оформленное на HTML странице.</param>    
        /// <returns>Возвращается идентификатор запроса на выполнение данной операции.</returns>
        public string StartImportDepositesFromExcel(string escapedFilePath, bool isSaveToDb)
        {
            Guid requestId = Guid.NewGuid();
            Task.Run(() =>
            {
                // Statistics are sent only in save mode, not for the preview parse.
                if (isSaveToDb)
                {
                    //Отправка статистики для DataMart для импорта депозитов по процедуре.
                    SendStatisticDependsOnSection(DMStatisticSections.StartImportDepositWithSaveDb);
                }

                // The page hands back the escaped path produced by SelectFileForImportDeposites,
                // so it is unescaped before use.
                var filePath = Uri.UnescapeDataString(escapedFilePath);
                var dialogResult = (bool)this.Invoke(new Func<bool>(() =>
                {
                    DepositImporter depositeParser = null;
                    if (m_isEnterprise)
                        depositeParser = new DepositImporter(filePath, DB.g_Connection, this.m_isEnterprise, isSaveToDb, null);
                    else
                        depositeParser = new DepositImporter(filePath, DB.g_Connection, this.m_isEnterprise, isSaveToDb, this.m_managerId);

                    // The progress dialog drives the importer; DialogResult.OK is read as a
                    // successful import and anything else as false.
                    using (var progresWorker = new ImportProgressForm(depositeParser))
                    {
                        return progresWorker.ShowDialog(this) == DialogResult.OK;
                    }
                }));
                // The table is refreshed only when data were actually saved and the import
                // succeeded; the preview pass does not touch it.
                if (isSaveToDb && dialogResult)
                {
                    m_bridgeJS.Reset();
                }
                string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), dialogResult);
                this.webViewContainer.InvokeScript(script);
            })
            .ContinueWith(task =>
            {
                if (task.IsFaulted)
                {
                    ShowAsyncError("Произошла ошибка при импорте депозитов.", task.Exception.InnerException);
                    string script = string.Format("window.externalObj.fail('{0}', '{1}');", requestId.ToString(), ErrorCode.Error.ToString().ToLower());
                    this.webViewContainer.InvokeScript(script);
                }
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Возвращает true, если Lite версия не используется, иначе false.
        /// </summary>
        public bool IsImportDepositsAvailable()
        {
            // The import is offered only outside the Lite build.
            return !OBVEVO.Common.Common.g_IsLite;
        }

        /// <summary>
        /// Выводит предупреждение и возвращает true, если нажат Ок.
        /// </summary>
        public string ShowWarning(string message)
        {
            Guid requestId = Guid.NewGuid();
            Task.Run(() =>
            {
                Action action = () =>
                {
                    AlertCS.Warning(this, message);
                };
                this.Invoke(action);

                string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), true);
                this.webViewContainer.InvokeScript(script);
            });

            return requestId.ToString();
        }

        /// <summary>
        /// Открывает временную копию файла с образцом таблицы для импорта депозитов.
        /// </summary>
        /// <returns>Возвращает идентификатор запроса на открытие файла.</returns>
        public string OpenImportDepositsExampleFile()
        {
            var requestId = Guid.NewGuid();

            Task.Run(() =>
            {
                string tempFilePath = null;
                string errMessage = "Произошла ошибка при запуске файла с образцом таблицы для импорта депозитов по процедурам." + Environment.NewLine + Environment.NewLine + "Попробуйте открыть файл ещё раз.";

                // Выполняется создание временной копии файла для предоставления пользователю.
                try
                {
                    // A timestamp down to the second gives each copy its own name, so earlier
                    // copies that are still open do not collide. The prefix must match the filter
                    // in CleanTempDirectory.
                    tempFilePath = Path.Combine(Path.GetTempPath(), "ama_temp", $"Депозиты_пример_{DateTime.Now:yyyyMMddHHmmss}.xlsx");
                    Directory.CreateDirectory(Path.GetDirectoryName(tempFilePath));
                    File.Copy(m_pathToExample, tempFilePath);
                }
                catch (Exception e)
                {
                    // A failed copy is reported, but the method still goes on and answers success,
                    // so the page is never left waiting.
                    ShowAsyncError(errMessage, e);
                }

                // Если удалось создать временную копию, то выполняется попытка ее открыть.
                if (File.Exists(tempFilePath))
                {
                    try
                    {
                        // The copy is opened with the shell's default program for .xlsx, so the
                        // original example file itself is never opened.
                        System.Diagnostics.Process.Start(tempFilePath);
                    }
                    catch (Exception e)
                    {
                        ShowAsyncError(errMessage, e);
                    }
                }

                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", requestId.ToString(), true);
                this.webViewContainer.InvokeScript(script);
            });

            return requestId.ToString();
        }
        #endregion

        #region Вспомогательные методы и обработчики событий

        /// <summary>
        /// Дополнительная проверка выбранного файла.
        /// </summary>
        private void InputFileNameDlg_FileOk(object sender, CancelEventArgs e)
        {
            // FileOk runs before the dialog closes; setting e.Cancel keeps the dialog open so the
            // user can pick another file.
            if (sender is OpenFileDialog fileNamesDlg)
            {
                var filePath = fileNamesDlg.FileName;
                if (string.IsNullOrEmpty(filePath))
                {
                    AlertCS.Warning(this, "Выберите файл Microsoft Excel с расширением .xlsx");
                    e.Cancel = true;
                    return;
                }

                // The extension check is case-insensitive, so ".XLSX" is accepted. It is needed
                // because the "all files" filter lets any file through.
                if (!Path.HasExtension(filePath) || Path.GetExtension(filePath).ToLower() != ".xlsx")
                {
                    AlertCS.Warning(this, "Для импорта депозитов из документа, выберите файл Microsoft Excel с расширением .xlsx");
                    e.Cancel = true;
                    return;
                }

                ExcelFileValidator openExcelFunc = new ExcelFileValidator();
                try
                {
                    // Any exception from the validator means the file cannot be opened, and the
                    // dialog stays open with the reason shown.
                    openExcelFunc.VerifyWorkbookPath(fileNamesDlg.FileName);
                }
                catch (Exception ex)
                {
                    var text = new StringBuilder();
                    text.AppendLine("Произошла ошибка при проверке возможно ли открыть документ.").AppendLine();
                    text.AppendLine("Причина ошибки:");
                    text.AppendFormat("\"{0}\"", ex.Message);
                    AlertCS.Warning(this, text.ToString());
                    e.Cancel = true;
                }
            }
        }

        #endregion

        #region Код конструктора форм

        /// <summary>
        /// Освобождает используемые ресурсы.
        /// </summary>
        /// <param name="disposing">Признак освобождения управляемых ресурсов.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализация элементов формы.
        /// </summary>
        private void InitializeComponent()
        {
            this.webViewContainer = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // webViewContainer
            // 
            this.webViewContainer.AutoSize = true;
            this.webViewContainer.Dock = DockStyle.Fill;
            this.webViewContainer.IsAvailableBrowserWarnMessages = false;
            this.webViewContainer.IsAvailableConsoleMessages = true;
            this.webViewContainer.IsAvailableRuntimeErrorMessages = true;
            this.webViewContainer.IsBuiltInErrorPageEnabled = false;
            this.webViewContainer.IsWebBrowserContextMenuAvailable = false;
            this.webViewContainer.Location = new Point(0, 0);
            this.webViewContainer.Name = "webViewContainer";
            this.webViewContainer.ObjectForScriptingName = "external";
            this.webViewContainer.Size = new Size(900, 581);
            this.webViewContainer.TabIndex = 0;
            this.webViewContainer.UserAgent = "";
            // 
            // FormAnalysisOfCompletedProcedure
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new Size(900, 581);
            this.Controls.Add(this.webViewContainer);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormAnalysisOfCompletedProcedure";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Анализ завершенных процедур в части получения денег с депозита";
            this.FormClosing += new FormClosingEventHandler(this.FormSendMessageAndGetResultFromBank_FormClosing);
            this.Load += new EventHandler(this.FormSendMessageAndGetResultFromBank_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
