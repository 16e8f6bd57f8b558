/*
 * Connects an HTML page in a browser host to a packet-request controller. The page calls these
 * COM-visible methods with JSON strings, which are deserialized and passed to the controller. Long
 * operations disable the form, run the controller call on Task.Run and return an id string at
 * once. A continuation then re-enables the form and calls window.externalObj.success or
 * window.externalObj.fail in the page with that id and a payload. Progress text goes to the page
 * through window.externalObj.writeGenerationLog. View must be set before any asynchronous method
 * runs, because the continuations call it without a null check.
 */
using GARTARO.PacketRequest.Forms.Interfaces;
using GARTARO.PacketRequest.Core.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.SaveToPathDocument;
using System;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.PacketRequest.Forms
{
    /// <summary>
    /// ComVisible lets the browser host expose an instance to page script through COM, so the
    /// public members here are the page's callable API.
    /// </summary>
    [ComVisible(true)]
    public abstract class PacketRequestBaseExternal : IPacketRequestExternal
    {
        /// <summary>
        /// One logger for this type, used by the error paths of the asynchronous callbacks and by
        /// the LogError, LogDebug and LogInfo wrappers.
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(PacketRequestBaseExternal));
        /// <summary>
        /// Every public operation is delegated to this controller; this class only adds JSON
        /// conversion, form locking and the callback protocol.
        /// </summary>
        protected readonly IPacketRequestController _baseController;
        /// <summary>
        /// This class never assigns it; SaveDocumentAs and PrintDocument pass it unchanged to the
        /// controller, so it holds whatever a subclass has put there, possibly null.
        /// </summary>
        protected DebtorInfo _debtorInfo;
        protected ManagerProcedureInfo _managerProcedureInfo;
        /// <summary>
        /// With TypeNameHandling.All, $type entries in incoming JSON choose the concrete class that
        /// is created. Only the RequestInfo and PersonInfo parsing uses these settings; settings,
        /// paths and organizations are parsed with defaults.
        /// </summary>
        protected JsonSerializerSettings _jsonSerializerSettings = new JsonSerializerSettings()
        {
            TypeNameHandling = TypeNameHandling.All
        };
        /// <summary>
        /// Форма PacketRequestKind, которая будет расширяться в текущей
        /// </summary>
        public IWebForm View { get; set; }

        public PacketRequestBaseExternal(IPacketRequestController controller)
        {
            this._baseController = controller;
        }

        /// <summary>
        /// Добавление метода проверки доступности подразделения по ОКАТО с учетом прав доступа пользоваля (внешний вызов - JavaScript)
        /// </summary>
        /// <param name="query">ОКАТО (0 и более цифр)</param>
        /// <returns>Список подразделений</returns>
        public abstract string GetSubdivisionByQuery(string query, string code = null);

        /// <summary>
        /// Открывает форму для выбора класса шаблона запроса
        /// </summary>
        public abstract string OpenPacketRequestKindForm();

        /// <summary>
        /// Возвращает html-код, отображаемый в браузерной подложке
        /// </summary>
        /// <returns>html-код</returns>
        public abstract string GetContent();

        public void SaveSettings(string settingsJson)
        {
            // Parsed with default settings, so $type entries are not honored, unlike the request
            // arrays.
            var settings = JsonConvert.DeserializeObject<PacketRequestSettings>(settingsJson);
            _baseController.SaveSettings(settings);
        }

        public void CreateMailOut(string requestsJson)
        {
            // An empty string is rejected as well as null, before any parsing or controller call.
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException("requestsJson");

            // The array is parsed synchronously, so malformed JSON throws straight back to the
            // page caller.
            var requestsInfo = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson, _jsonSerializerSettings);

            _baseController.CreateMailOut(requestsInfo);
            // The view closes only after the controller call returns; if it throws, the view stays
            // open. The null-conditional allows calling this with no view attached.
            View?.Close();
        }

        /// <summary>
        /// Открывает диалоговое окно выбора папки
        /// </summary>
        /// <param name="folderName">Заголовок окна с указанием имени папки для выбора</param>
        /// <returns>Id задачи, при обработке которой выбирается папка</returns>
        public string OpenFolderDialog(string folderName)
        {
            // The form is locked before the task starts and unlocked in the continuation, so the
            // user cannot interact while the dialog is pending.
            DisableForm();
            
            // This id is returned to the page now and echoed in the callback, so the page can
            // match the later result to this call.
            var taskID = Guid.NewGuid();
            
            var task = Task.Run<string>(() =>
            {
                return _baseController.OpenFolderDialog(folderName);
            });

            task.ContinueWith(t =>
            {
                // The form is unlocked first, whatever the outcome.
                EnableForm();
                // On failure the page gets the innermost exception's message. On success the
                // result is JSON-serialized, so a path C:\Out arrives as the quoted text
                // "C:\\Out", and a null result arrives as null.
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception?.GetBaseException()?.Message);
                else
                {
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), JsonConvert.SerializeObject(t.Result));
                }
            });

            // Returned before the folder is chosen; the real answer arrives only through the
            // success or fail callback.
            return taskID.ToString();
        }

        /// <summary>
        /// Открывает указанную папку в проводнике Windows
        /// </summary>
        /// <param name="folderName">Путь к папке</param>
        public void OpenFolder(string folderName) => _baseController.OpenFolder(folderName);
        
        /// <summary>
        /// Runs without an id or callback to the page; the continuation only releases the form
        /// lock, and any fault from the controller is not reported to the page.
        /// </summary>
        public void OpenProcedureDocCopy()
        {
            DisableForm();

            var taskID = Guid.NewGuid();

            var task = Task.Run(() => {
                _baseController.OpenProcedureDocCopy();
            });

            task.ContinueWith(t =>
            {
                EnableForm();
            });
        }

        /// <summary>
        /// typeAddress defaults to -1 and is passed to the controller unchanged.
        /// </summary>
        public string PrintEnvelopes(string orgListJson, int typeAddress = -1)
        {
            DisableForm();
            
            // Parsed on the calling thread after the form is locked; the progress line is sent
            // from inside the task.
            var orgArray = JsonConvert.DeserializeObject<OrganizationInfo[]>(orgListJson);
            var taskID = Guid.NewGuid();
            var task = Task.Run(() => {
                SendGenerationLog("Печатаем конверты...");
                _baseController.PrintEnvelopes(orgArray, typeAddress);
            });
            
            task.ContinueWith(t =>
            {
                EnableForm();
                // The payload is always a boolean, false on fail and true on success, with no
                // error text.
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), false);
                else
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), true);
            });

            return taskID.ToString();
        }

        /// <summary>
        /// Same pattern as OpenProcedureDocCopy: the form is locked while the alert is shown, and
        /// the page gets no callback.
        /// </summary>
        public void ShowAlert(string message)
        {
            DisableForm();

            var taskID = Guid.NewGuid();
            var task = Task.Run(() =>
            {
                _baseController.ShowAlert(message);
            });

            task.ContinueWith(t =>
            {
                EnableForm();
            });
        }

        public string ShowCustomMessageBox(string message, string button1, string button2)
        {
            DisableForm();
            
            var taskID = Guid.NewGuid();
            
            // The bool from the controller is the payload of the success callback.
            var task = Task.Run<bool>(() => _baseController.ShowCustomMessageBox(message, button1, button2));
            
            task.ContinueWith(t =>
            {
                EnableForm();
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), false);
                else
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
            });

            return taskID.ToString();
        }

        public string ShowDigitalSignatureDialog(string pathToSave)
        {
            DisableForm();
            // The view is used as the owner Form so the dialog can be run through Form.Invoke.
            var owner = View as Form;
            var task = Task.Run<string>(() =>
            {
                string result;
                try
                {
                    string certificateSerialNumber = null;
                    // Form.Invoke runs the controller's dialog synchronously on the form's UI
                    // thread while the task thread waits; the closure variable carries the serial
                    // number back.
                    owner.Invoke((Action)(() =>
                    {
                        certificateSerialNumber = _baseController.ShowDigitalSignatureDialog(pathToSave);
                    }));
                    result = certificateSerialNumber;
                }
                catch (Exception ex)
                {
                    // The error is logged here and rethrown, so the task faults and the
                    // continuation reports it.
                    _log.Error("Ошибка при выборе сертификата: " + ex.Message);
                    throw;
                }

                return result;
            });
            
            task.ContinueWith(t =>
            {
                EnableForm();
                // A null or whitespace serial number also counts as failure. Short-circuit
                // evaluation means t.Result is read only when the task did not fault. Without an
                // exception, the fixed fallback text becomes the message.
                if (t.IsFaulted || string.IsNullOrWhiteSpace(t.Result))
                {
                    var errorMessage = t.Exception?.GetBaseException()?.Message ?? "Ошибка выбора сертификата";
                    // This callback uses the task's own integer t.Id instead of a Guid, and it is
                    // the same value the method returns below.
                    View.InvokeScript("window.externalObj.fail", t.Id.ToString(), errorMessage);
                }
                    
                else
                {
                    View.InvokeScript("window.externalObj.success", t.Id.ToString(), t.Result);
                }
            });

            // The same Task.Id the continuation reports, so the page can match the two.
            return task.Id.ToString();
        }

        public string ShowYesNo(string message)
        {
            DisableForm();

            var taskID = Guid.NewGuid();
            
            var task = Task.Run<bool>(() => {
                // The progress line is sent from the pool thread before the question is asked.
                SendGenerationLog("Уведомляем...");
                return _baseController.ShowYesNo(message);
            });
            
            task.ContinueWith(t =>
            {
                EnableForm();
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), false);
                else
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
            });

            return taskID.ToString();
        }

        public bool GetSupportIsActive() => _baseController.GetSupportIsActive();

        public bool GetIsLite() => _baseController.GetIsLite();

        public void SendStatistic(string markName) => _baseController.SendStatistic(markName);

        /// <summary>
        /// Сохраняет генерируемый пакет запросов по указанному пути
        /// requestsInfoArray - объекты выделенных (отмеченных галочкой) организаций,
        /// пакет запросов по которым нужно сгенерировать
        /// </summary>
        public string SaveDocumentAs(string requestsJson, string saveToPathInfoJson, string settingsJson, string headerForWord, string styles)
        {
            // Each of the three JSON inputs must be non-empty; the exception is thrown before any
            // state changes.
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException("Значение параметра  \"requestsJson\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(saveToPathInfoJson))
                throw new ArgumentNullException("Значение параметра  \"saveToPathInfoJson\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(settingsJson))
                throw new ArgumentNullException("Значение параметра  \"settingsJson\" не должно быть null или string.Empty!");

            // Parsing happens before DisableForm, so malformed JSON throws to the caller while the
            // form is still enabled.
            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson, _jsonSerializerSettings);
            var saveToPathInfo = JsonConvert.DeserializeObject<SaveToPathInfo>(saveToPathInfoJson);
            var settings = JsonConvert.DeserializeObject<PacketRequestSettings>(settingsJson);

            DisableForm();

            var taskID = Guid.NewGuid();

            var task = Task.Run<bool>(() =>
            {
                // SaveAsOne only selects the wording of the first progress line; the controller
                // receives saveToPathInfo itself.
                string saveAs = saveToPathInfo.SaveAsOne ? "одним файлом" : "отдельными файлами";
                SendGenerationLog("Начинаем формирование общего пакета запросов " + saveAs + "...");

                // SaveAsZip selects the zip variant. Both controller calls get SendGenerationLog
                // as a callback, so they can stream progress lines to the page.
                if (saveToPathInfo.SaveAsZip)
                {
                    return _baseController.SaveDocumentAsZip(_debtorInfo, requestsInfoArray, saveToPathInfo, settings, headerForWord, styles, SendGenerationLog);
                }
                else
                    return _baseController.SaveDocumentAs(_debtorInfo, requestsInfoArray, saveToPathInfo, settings, headerForWord, styles, SendGenerationLog);

            });

            task.ContinueWith(t =>
            {
                EnableForm();
                // There are three outcomes: a fault sends the AggregateException's message and is
                // logged; a false result sends the text "False" as a failure; a true result sends
                // "True" as success.
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                    _log.Error("Произошла ошибка при попытке сохранить пакет запросов", t.Exception);
                }
                else
                    if (!t.Result)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Result.ToString());
                else
                {
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result.ToString());
                    // After a successful save the view is closed unless AddToMailOut is set, in
                    // which case it stays open.
                    if (!saveToPathInfo.AddToMailOut)
                        View.Close();
                }
            });

            return taskID.ToString();
        }

        public string GetSearchOptions()
        {
            // The controller's options are returned to the page as JSON text, synchronously.
            return JsonConvert.SerializeObject(_baseController.GetSearchOptions());
        }

        /// <summary>
        /// Печать пакета запросов
        /// requestsInfoArray - объекты выделенных (отмеченных галочкой) организаций,
        /// пакет запросов по которым нужно сгенерировать
        /// </summary>
        public string PrintDocument(string requestsJson, string settingsJson, string headerForWord, string styles)
        {
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException("Значение параметра  \"requestsJson\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(settingsJson))
                throw new ArgumentNullException("Значение параметра  \"settingsJson\" не должно быть null или string.Empty!");

            // The form is locked before the inputs are parsed, unlike in SaveDocumentAs.
            DisableForm();

            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson, _jsonSerializerSettings);
            var settings = JsonConvert.DeserializeObject<PacketRequestSettings>(settingsJson);
            var taskID = Guid.NewGuid();
            var task = Task.Run(() =>
            {
                SendGenerationLog("Начинаем формирование общего пакета запросов для печати...");
                // The lambda returns a bool, so the task is Task<bool> and its result decides
                // success below.
                return _baseController.PrintDocument(_debtorInfo, requestsInfoArray, settings, headerForWord, styles, SendGenerationLog);
            });

            task.ContinueWith(t =>
            {
                EnableForm();
                // A false result is reported as failure too. In that case t.Exception is null, so
                // the page receives a null message and the log entry has no exception.
                if (t.IsFaulted || !t.Result)
                {
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception?.Message);
                    _log.Error("Произошла ошибка при попытке напечатать пакет запросов.", t.Exception);
                }
                else
                {
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result.ToString());
                }
            });

            return taskID.ToString();
        }

        public IPacketRequestExternal BuildNewExternal(PacketRequestKind kind)
        {
            return _baseController.BuildNewExternal(kind);
        }

        public string GetDefaultPath()
        {
            return _baseController.GetDefaultPath();
        }

        /// <summary>
        /// Добавляет в файл Log ошибку с сообщением message
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public virtual void LogError(string message) => _log.Error(message);
        /// <summary>
        /// Добавляет в файл Log подробностей с сообщением message
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public virtual void LogDebug(string message) => _log.Debug(message);
        /// <summary>
        /// Добавляет в файл Log информацию с сообщением message
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public virtual void LogInfo(string message) => _log.Info(message);

        /// <summary>
        /// Передача сообщения в поле лога формирования пакета
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        protected virtual void SendGenerationLog(string message) =>
        View.InvokeScript("window.externalObj.writeGenerationLog", JsonConvert.SerializeObject(message));
        
        /// <summary>
        /// Блокировка формы на время асинхронных операций.
        /// </summary>
        protected void DisableForm()
        {
            // If View is not a Form, for example when it is another IWebForm implementation, the
            // lock is skipped.
            Form form = View as Form;
            if (form != null)
            {
                // Control.Invoke runs the lambda on the form's UI thread and blocks until it
                // finishes, so this works from both the UI thread and the task threads.
                form.Invoke(new Action(() =>
                {
                    form.Cursor = Cursors.WaitCursor;
                    // Disabling the form blocks input to all its child controls, the hosted page
                    // included, until EnableForm runs.
                    form.Enabled = false;
                }));

            }
        }

        /// <summary>
        /// Разблокировка формы по завершении асинхронной операции
        /// </summary>
        protected void EnableForm()
        {
            Form form = View as Form;
            if (form != null)
            {
                // Control.Invoke is used here as well, because EnableForm is called from task
                // continuations rather than the UI thread.
                form.Invoke(new Action(() =>
                {
                    form.Cursor = Cursors.Default;
                    form.Enabled = true;
                }));
            }
        }

        public void Close()
        {
            View?.Close();
        }

        public string GetRequestTemplate(string requestInfoJson, string procType = "")
        {
            // This method does not lock the form, so the page stays usable while the template is
            // fetched.
            var taskId = Guid.NewGuid();
            Task.Run(() =>
            {
                // Parsing happens inside the task, so malformed JSON faults the task and reaches
                // the page as a fail callback with a null payload, not as a thrown exception.
                var requestInfo = JsonConvert.DeserializeObject<RequestInfo>(requestInfoJson, _jsonSerializerSettings);
                return _baseController.GetRequestTemplate(requestInfo, procType);
            }).ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskId.ToString(), null);
                    // Only the first inner exception of the AggregateException is logged.
                    _log.Error("Произошла ошибка при получении шаблона!", t.Exception.InnerException);
                    return;
                }

                View.InvokeSuccess(taskId, t.Result);
            });

            return taskId.ToString();
        }

        public string TemplateExists(string person, string requestType, string procType = "")
        {
            var taskId = Guid.NewGuid();
            Task.Run(() =>
            {
                // The person JSON is parsed inside the task with type-name handling, so parse
                // errors follow the same fail path.
                var personInfo = JsonConvert.DeserializeObject<PersonInfo>(person, _jsonSerializerSettings);
                return _baseController.TemplateExists(personInfo, requestType, procType);
            }).ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    // The fail payload is the JSON text false, so the page can treat it as a
                    // negative answer.
                    View.InvokeScript("window.externalObj.fail", taskId.ToString(), JsonConvert.SerializeObject(false));
                    _log.Error("Произошла ошибка при определении доступности (наличия) шаблона для заданного типа!", t.Exception.InnerException);
                    return;
                }

                View.InvokeSuccess(taskId, t.Result);
            });

            return taskId.ToString();
        }

        public string OpenDebtorProps(string tabName)
        {
            var taskId = Guid.NewGuid();

            Task.Run(() =>
            {
                // The controller call goes through View.Invoke, whose object result becomes the
                // task result that is serialized below.
                return View.Invoke(new Func<DebtorInfo>(() => this._baseController.OpenDebtorProps(tabName)));
            }).ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    // The page receives the message of the first inner exception.
                    View.InvokeScript("window.externalObj.fail", taskId.ToString(), t.Exception.InnerException.Message);
                    _log.Error("Произошла ошибка при определении доступности (наличия) шаблона для заданного типа!", t.Exception.InnerException);
                    return;
                }

                // After serialization, every backslash is doubled, so JSON text containing C:\\a
                // is sent as C:\\\\a.
                View.InvokeSuccess(taskId, JsonConvert.SerializeObject(t.Result).Replace("\\", "\\\\"));
            });

            return taskId.ToString();
        }

        public string EditApiInfo()
        {
            var taskId = Guid.NewGuid();

            Task.Run(() =>
            {
                // Same flow as OpenDebtorProps, but the result is a ManagerInfo that may be null.
                return View.Invoke(new Func<ManagerInfo>(() => this._baseController.EditApiInfo()));
            }).ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskId.ToString(), t.Exception.InnerException.Message);
                    _log.Error("Произошла ошибка при редактировании учетных данных API почты России!", t.Exception.InnerException);
                    return;
                }

                string resultJsonString = null;
                // A null result is passed to the page as null rather than as the JSON text null;
                // otherwise backslashes are doubled as in OpenDebtorProps.
                if (t.Result != null)
                    resultJsonString = JsonConvert.SerializeObject(t.Result).Replace("\\", "\\\\");

                View.InvokeSuccess(taskId, resultJsonString);
            });

            return taskId.ToString();
        }

        public string GetInfoEmail() => _baseController.GetInfoEmail();

        public void ShowActivateSupportForm() => _baseController.ShowActivateSupportForm();

        public void OpenSite(string url) => _baseController.OpenSite(url);

        public bool IsEnableToEditDebtorInn()
        {
            return _baseController.IsEnableToEditDebtorInn();
        }

    }
}
