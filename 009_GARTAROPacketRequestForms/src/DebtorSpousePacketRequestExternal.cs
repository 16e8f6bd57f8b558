/*
 * Bridges a web page and a packet request controller: the page calls these COM-visible methods,
 * which parse its JSON arguments and hand them to the controller, and answers go back through
 * View.InvokeScript. Long operations run on a thread-pool task and return that task's id at once.
 * A continuation then re-enables the form and calls window.externalObj.success or
 * window.externalObj.fail with the same id, so the page can match each reply to its request.
 * GetContent must run before SaveDocumentAs or PrintDocument, because it stores the debtor data
 * they pass on. View must be set before any call that reaches the page or the form.
 */
using System;

using Newtonsoft.Json;

using log4net;

using GARTARO.PacketRequest.Forms.Interfaces;
using GARTARO.PacketRequest.Core.Interfaces;
using System.Windows.Forms;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.SaveToPathDocument;
using System.Threading.Tasks;
using System.Runtime.InteropServices;

namespace GARTARO.PacketRequest.Forms
{

    [ComVisible(true)]
    public partial class DebtorSpousePacketRequestExternal : IDebtorSpousePacketRequestExternal
    {
        #region Constructor

        /// <summary>
        /// When requestTypeEnums is null, the selection comes from GetDefaultSelected for the given
        /// isOnlySpouses value; both values stay fixed for the object's lifetime.
        /// </summary>
        public DebtorSpousePacketRequestExternal(IPacketRequestController<DebtorSpousePacketRequestInfo, DebtorSpouseRequestSettings> controller, RequestTypeEnum[] requestTypeEnums = null, bool isOnlySpouses = false)
        {
            _controller = controller;
            _requestTypeEnums = requestTypeEnums ?? GetDefaultSelected(isOnlySpouses);

            _isOnlySpouses = isOnlySpouses;
        }

        #endregion
        
        #region Public properties
        
        public IWebForm View { get; set; }

        #endregion
        
        #region HTML/JS to C# part

        public string GetContent()
        {
            var info = _controller.GetPacketRequestInfo();

            // SaveDocumentAs and PrintDocument read _debtorInfo, so calling them before GetContent
            // passes a null debtor to the controller.
            _debtorInfo = info.Debtor;
            _managerProcedureInfo = info.ManagerProcedure;
            // The constructor's selection and spouses flag replace whatever the controller put
            // into info.
            info.SelectedRequests = _requestTypeEnums;
            info.IsOnlySpouses = _isOnlySpouses;

            // TypeNameHandling.All adds a $type entry to each serialized object.
            return JsonConvert.SerializeObject(info, _jsonSerializerSettings);
        }

        public void SaveSettings(string settingsJson)
        {
            var settings = JsonConvert.DeserializeObject<DebtorSpouseRequestSettings>(settingsJson);

            _controller.SaveSettings(settings);
        }

        public string SaveDocumentAs(string requestsJson, string saveToPathInfoJson, string settingsJson, string headerForWord, string styles)
        {
            DisableForm();

            // All three JSON arguments are required; null or empty text throws before any task
            // starts, so the page gets no success or fail call for it.
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException($"Значение параметра  \"{nameof(requestsJson)}\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(saveToPathInfoJson))
                throw new ArgumentNullException($"Значение параметра  \"{nameof(saveToPathInfoJson)}\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(settingsJson))
                throw new ArgumentNullException($"Значение параметра  \"{nameof(settingsJson)}\" не должно быть null или string.Empty!");

            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson);
            var saveToPathInfo = JsonConvert.DeserializeObject<SaveToPathInfo>(saveToPathInfoJson);
            var settings = JsonConvert.DeserializeObject<DebtorSpouseRequestSettings>(settingsJson);

            
            // Запускаем задачу асинхронно, чтобы в случае большого потока данных не зависал браузер в ожидании завершения формирования документа
            var task = Task.Run(() =>
            {
                // SaveAsOne only picks the wording of the progress line; the controller receives
                // saveToPathInfo unchanged.
                var msgSaveAs = saveToPathInfo.SaveAsOne ? "одним файлом" : "отдельными файлами";
                SendGenerationLog($"Начинаем формирование общего пакета запросов {msgSaveAs}...");
                _log.Debug($"Начинаем формирование общего пакета запросов {msgSaveAs}: список запросов: {requestsJson}; выбранные настройки: {settingsJson}.");

                // SendGenerationLog is the controller's progress callback, so progress lines reach
                // the page while the task runs; the controller's bool becomes the task result.
                return _controller.SaveDocumentAs(_debtorInfo, requestsInfoArray, saveToPathInfo, settings, headerForWord, styles, SendGenerationLog);
            });

            task.ContinueWith(t =>
            {
                EnableForm();

                // IsFaulted is tested first, and because || short-circuits, Result is never read
                // on a faulted task, where reading it would throw AggregateException. A false
                // result and an exception both give the same fail call with "False".
                if (t.IsFaulted || t.Result == false)
                    View.InvokeScript($"window.externalObj.fail", t.Id.ToString(), false.ToString());
                else
                    View.InvokeScript($"window.externalObj.success", t.Id.ToString(), t.Result.ToString());
            });

            // Returned before the task finishes; the continuation later reports under t.Id, which
            // equals this id.
            return task.Id.ToString();
        }

        public string PrintDocument(string requestsJson, string settingsJson, string headerForWord, string styles)
        {
            // Both JSON arguments are required; an empty one throws before the form is disabled or
            // a task starts.
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException($"Значение параметра  \"{nameof(requestsJson)}\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(settingsJson))
                throw new ArgumentNullException($"Значение параметра  \"{nameof(settingsJson)}\" не должно быть null или string.Empty!");

            DisableForm();

            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson);
            var settings = JsonConvert.DeserializeObject<DebtorSpouseRequestSettings>(settingsJson);

            // Запускаем задачу асинхронно, чтобы в случае большого потока данных не зависал браузер в ожидании завершения печати
            var task = Task.Run(() =>
            {
                SendGenerationLog($"Начинаем формирование общего пакета запросов для печати...");
                _log.Debug($"Начинаем печать запросов: список запросов: {requestsJson}; выбранные настройки: {settingsJson}.");

                // Progress goes to the page through SendGenerationLog, and the controller's bool
                // chooses between the success and fail calls.
                return _controller.PrintDocument(_debtorInfo, requestsInfoArray, settings, headerForWord, styles, SendGenerationLog);
            });

            task.ContinueWith(t =>
            {
                EnableForm();

                if (t.IsFaulted || t.Result == false)
                    View.InvokeScript($"window.externalObj.fail", t.Id.ToString(), false.ToString());
                else
                    View.InvokeScript($"window.externalObj.success", t.Id.ToString(), t.Result.ToString());
            });

            return task.Id.ToString();
        }

        public string PrintEnvelopes(string orgListJson, int typeAddress)
        {
            DisableForm();

            var orgArray = JsonConvert.DeserializeObject<OrganizationInfo[]>(orgListJson);
            
            // Запускаем задачу асинхронно, чтобы в случае большого потока данных не зависал браузер в ожидании завершения печати
            var task = Task.Run(() =>
            {
                SendGenerationLog($"Печатаем конверты...");
                _log.Debug($"Начали печатать конверты: список контроллирующих органов-получателей: {orgListJson}; " +
                    $"выбранный тип адреса: {typeAddress}.");

                _controller.PrintEnvelopes(orgArray, typeAddress);
            });

            task.ContinueWith(t =>
            {
                EnableForm();

                // The controller call returns nothing, so only an exception decides the reply; the
                // bool arguments reach the page as the text "False" or "True" through the form's
                // quoting.
                if (t.IsFaulted)
                    View.InvokeScript($"window.externalObj.fail", t.Id.ToString(), false);
                else
                    View.InvokeScript($"window.externalObj.success", t.Id.ToString(), true);
            });

            return task.Id.ToString();
        }

        public string OpenFolderDialog(string folderName)
        {
            DisableForm();

            // The dialog result is sent to the page as JSON; a fault sends an empty string
            // instead.
            var task = Task.Run(() => _controller.OpenFolderDialog(folderName));

            task.ContinueWith(t =>
            {
                EnableForm();

                if (t.IsFaulted)
                    View.InvokeScript($"window.externalObj.fail", t.Id.ToString(), string.Empty);
                else
                    View.InvokeScript($"window.externalObj.success", t.Id.ToString(), JsonConvert.SerializeObject(t.Result));
            });

            return task.Id.ToString();
        }

        public void OpenFolder(string folderName) => _controller.OpenFolder(folderName);

        public string GetDefaultPath() => _controller.GetDefaultPath();

        public void OpenProcedureDocCopy()
        {
            DisableForm();

            // No task id is returned and the page gets no success or fail call; the continuation
            // only re-enables the form, whether the task completed or faulted.
            var task = Task.Run(() => _controller.OpenProcedureDocCopy());

            task.ContinueWith(t =>
            {
                EnableForm();
            });
        }

        /// <summary>
        /// Runs synchronously on the caller's thread; the form stays disabled until the controller
        /// returns or throws.
        /// </summary>
        public string GetKO(string personData)
        {
            DisableForm();
            try
            {
                SendGenerationLog($"Запрашиваем информацию о контролирующих органах...");
                string result = _controller.GetKO(personData);
                // Failure is detected by a missing result or by the result text containing "Ошибка".
                if (result == null || result.Contains("Ошибка"))
                    SendGenerationLog($"Что-то пошло не так... Попробуйте ещё раз");
                else
                    SendGenerationLog($"Успешно!");
                return result;
            }
            finally
            {
                EnableForm();
            }
        }

        private void SendGenerationLog(string message)
        {
            // The message is JSON-encoded here and quoted again by the form, so Done reaches the
            // page as window.externalObj.writeGenerationLog('"Done"');, a JSON string literal.
            View.InvokeScript($"window.externalObj.writeGenerationLog", JsonConvert.SerializeObject(message));
        }

        private void DisableForm()
        {
            // Only a View that is a WinForms Form is disabled; for any other IWebForm this does
            // nothing. The properties are set directly, without Invoke, unlike in EnableForm.
            if (View is Form form)
            {
                form.Cursor = Cursors.WaitCursor;
                form.Enabled = false;
            }
        }

        private void EnableForm()
        {
            if (View is Form form)
            {
                // Continuations run on thread-pool threads, so the change goes through Invoke,
                // which blocks until the UI thread has applied it.
                form.Invoke(new Action(() =>
                {
                    form.Cursor = Cursors.Default;
                    form.Enabled = true;
                }));
            }
        }

        #region Create contact of regulation

        public string GetSearchOptions()
        {
            return _controller.GetSearchOptions();
        }

        public string SearchContacts(string inputText, bool isPerson = false)
        {
            return _controller.SearchContacts(inputText, isPerson);
        }

        public void CreateRegulationContact(string requestData, bool sendAllowed = true)
        {
            var info = JsonConvert.DeserializeObject<RequestInfo>(requestData);

            // A JSON null yields null, and the call then returns without doing anything.
            if (info == null)
                return;

            // Fire-and-forget: the form stays enabled, the page gets no reply, and an exception is
            // only logged.
            _ = Task.Run(() =>
            {
                try
                {
                    _controller.CreateRegulationContact(info, sendAllowed);
                }
                catch (Exception ex)
                {
                    _log.Error($"Ошибка создании контрагента контролирующего органа. ", ex);
                }
            });
        }
        #endregion

        #endregion
        /// <summary>
        /// Показывает сообщение
        /// </summary>
        /// <param name="message">Сообщения</param>
        public void ShowAlert(string message)
        {
            DisableForm();

            // The continuation only re-enables the form; the page gets no callback.
            var task = Task.Run(() => _controller.ShowAlert(message));

            task.ContinueWith(t =>
            {
                EnableForm();
            });
        }

        /// <summary>
        /// Задаёт вопрос и сообщает в скрипт полученный ответ
        /// </summary>
        /// <param name="message">Сообщения</param>
        public string ShowYesNo(string message)
        {
            DisableForm();
            // The answer reaches the page through the success call under the returned task id, not
            // as this method's return value.
            var task = Task.Run(() =>
            {
                SendGenerationLog($"Уведомляем...");
                return _controller.ShowYesNo(message);
            });

            task.ContinueWith(t =>
            {
                EnableForm();

                if (t.IsFaulted)
                    View.InvokeScript($"window.externalObj.fail", t.Id.ToString(), false);
                else
                    View.InvokeScript($"window.externalObj.success", t.Id.ToString(), t.Result);
            });
            return task.Id.ToString();
        }

        public string GetDefaultSelection(bool isOnlySpouses) => JsonConvert.SerializeObject(GetDefaultSelected(isOnlySpouses));

        public void CreateMailOut(string requestsJson)
        {
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException(nameof(requestsJson));

            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson);
            _controller.CreateMailOut(requestsInfoArray);
            // Runs after the controller call returns; for the form, closing ends in FormClosed,
            // which disposes it.
            View.Close();
        }

        public void LogError(string message) => _log.Error(message);
        public void LogDebug(string message) => _log.Debug(message);
        public void LogInfo(string message) => _log.Info(message);
        #region Protected members

        protected readonly IPacketRequestController<DebtorSpousePacketRequestInfo, DebtorSpouseRequestSettings> _controller;
        protected DebtorInfo _debtorInfo;
        protected ManagerProcedureInfo _managerProcedureInfo;

        protected ILog _log = LogManager.GetLogger(typeof(DebtorSpousePacketRequestExternal));
        /// <summary>
        /// Used only by GetContent; every deserialization in this class uses default settings.
        /// </summary>
        protected JsonSerializerSettings _jsonSerializerSettings = new JsonSerializerSettings {TypeNameHandling = TypeNameHandling.All};

        #endregion

        public void OpenRegulationContactInstruction() => _controller.OpenRegulationContactInstruction();
        public void SendStatistic(string markName) => _controller.SendStatistic(markName);

        /// <summary>
        /// Set only in the constructor; GetContent writes both into the info it sends to the page.
        /// </summary>
        private readonly bool _isOnlySpouses = false;
        private readonly RequestTypeEnum[] _requestTypeEnums = null;
    }
}
