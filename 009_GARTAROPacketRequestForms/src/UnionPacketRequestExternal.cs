/*
 * Hosts the union packet-request web page's calls into the controller, passing data as JSON
 * strings in both directions. GetContent reads the packet info, stores the debtor and procedure
 * manager in base-class fields, and returns the info with the selected request types; later calls
 * such as ValidateDataForZip and CreateRpssMails read that stored debtor, so GetContent must run
 * first. Long operations run on a worker task and return a fresh GUID at once. Their continuation
 * then calls the page's window.externalObj.success or fail with that GUID, so the page matches
 * each answer to its call. The fire-and-forget updates only log failures.
 */
using Newtonsoft.Json;
using log4net;
using System;
using System.Runtime.InteropServices;
using OBVEVO.Domain.PacketRequest;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Forms.Interfaces;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;

namespace GARTARO.PacketRequest.Forms
{
    /// <summary>
    /// Класс для пакетных запросов супругам
    /// </summary>
    [ComVisible(true)]
    public class UnionPacketRequestExternal : PacketRequestBaseExternal, IUnionPacketRequestExternal
    {
        #region private fields

        /// <summary>
        /// Supplies the debtor, procedure manager and other packet data that GetContent serializes.
        /// </summary>
        private readonly IPacketRequestContentCollector<UnionPacketRequestInfo> _contentCollector;
        /// <summary>
        /// Also passed to the base constructor, so the base class and this class share one
        /// controller.
        /// </summary>
        private readonly IUnionPacketRequestController _controller;
        private readonly ILog _log = LogManager.GetLogger(typeof(UnionPacketRequestExternal));
        /// <summary>
        /// Copied into the packet info on each GetContent call so the page knows which packet
        /// variant it shows.
        /// </summary>
        private readonly bool _isOnlySpouses = false;
        /// <summary>
        /// Never null after construction; the constructor falls back to GetDefaultSelected.
        /// </summary>
        private readonly RequestTypeEnum[] _requestTypeEnums = null;

        #endregion

        #region constructor

        public UnionPacketRequestExternal(IUnionPacketRequestController controller,
            IPacketRequestContentCollector<UnionPacketRequestInfo> contentCollector, 
            RequestTypeEnum[] requestTypeEnums = null,
            bool isOnlySpouses = false)
            : base(controller)
        {
            _contentCollector = contentCollector;
            _controller = controller;
            _requestTypeEnums = requestTypeEnums ?? GetDefaultSelected(isOnlySpouses);
            _isOnlySpouses = isOnlySpouses;
        }

        #endregion

        #region implementation of IUnionPacketRequestExternal

        /// <inheritdoc />
        public override string GetContent()
        {
            // Setting _debtorInfo here is what gives ValidateDataForZip, CreateRpssMails and the
            // base class a debtor to work with; before the first call they see whatever the base
            // field holds.
            var info = _contentCollector.GetPacketRequestInfo();
            _debtorInfo = info.Debtor;
            _managerProcedureInfo = info.ManagerProcedure;
            // Overwrites whatever selection the collector returned with the one fixed at
            // construction.
            info.SelectedRequests = _requestTypeEnums;
            info.IsOnlySpouses = _isOnlySpouses;
            return JsonConvert.SerializeObject(info, _jsonSerializerSettings);
        }

        /// <inheritdoc />
        public bool ValidateDataForZip(string requestsJson)
        {
            // Rejects null and empty input before deserializing, so the controller never receives
            // a missing array.
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException("Значение параметра  \"requestsJson\" не должно быть null или string.Empty!");

            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson, _jsonSerializerSettings);

            // Uses the debtor stored by the most recent GetContent call.
            return _controller.ValidateDataForZip(_debtorInfo, requestsInfoArray);
        }

        /// <summary>
        /// Runs synchronously on the caller's thread, with the form disabled and progress text sent
        /// to the page.
        /// </summary>
        public string GetKO(string personData)
        {
            DisableForm();
            try
            {
                SendGenerationLog("Запрашиваем информацию о контролирующих органах...");
                var result = _controller.GetKO(personData);
                // Failure is judged by a missing result or by whether the returned text contains
                // this word, and the result is handed back either way.
                if (result == null || result.Contains("Ошибка")) SendGenerationLog("Что-то пошло не так... Попробуйте ещё раз");
                else SendGenerationLog("Успешно!");

                return result;
            }
            finally
            {
                // Runs even if the controller throws, so the form is never left disabled.
                EnableForm();
            }
        }

        public void CreateRegulationContact(string orgInfoJson, string requestType, bool sendAllowed = true)
        {
            // Deserialization runs on the calling thread, so malformed JSON throws to the caller;
            // the JSON literal null gives a null object and the method returns silently.
            var orgInfo = JsonConvert.DeserializeObject<OrganizationInfo>(orgInfoJson);

            if (orgInfo == null) return;

            // The caller gets no result and no callback; controller failures are only written to
            // the log.
            System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    _controller.CreateRegulationContact(orgInfo, requestType, sendAllowed);
                }
                catch (Exception e)
                {
                    _log.Error("Ошибка создании контрагента контролирующего органа. ", e);
                }
            });
        }

        /// <summary>
        /// Serializes the same default array the constructor uses, for the page to show.
        /// </summary>
        public string GetDefaultSelection(bool isOnlySpouses) => JsonConvert.SerializeObject(GetDefaultSelected(isOnlySpouses));

        /// <summary>
        /// The requests a union packet holds when the caller names none: to the registry office (ЗАГС),
        /// Rosreestr (ЕГРН), the social fund (СФР, formerly the pension and social insurance funds) and the
        /// traffic police (ГИБДД). The spouses-only packet holds the same requests.
        /// </summary>
        private static RequestTypeEnum[] GetDefaultSelected(bool isOnlySpouses) =>
            new[] { RequestTypeEnum.RegistryOffice, RequestTypeEnum.EGRN, RequestTypeEnum.SFR, RequestTypeEnum.Transport };

        public override void LogError(string message) => _log.Error(message);

        public override void LogDebug(string message) => _log.Debug(message);

        public override void LogInfo(string message) => _log.Info(message);

        public void OpenRegulationContactInstruction() => _controller.OpenRegulationContactInstruction();

        public void OpenPhysicalPacketRequestInstruction() => _controller.OpenPhysicalPacketRequestInstruction();

        /// <summary>
        /// Returns a task id immediately; the page receives the search result later through success
        /// or fail with that id.
        /// </summary>
        public string FindRegulationContactFromDatabase(string inputText, bool isPerson = false)
        {
            var taskID = Guid.NewGuid();

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                return _controller.FindContactFromDatabase(inputText, isPerson);
            });

            // The continuation runs on a pool thread; InvokeScript on the view marshals the script
            // call to the UI thread.
            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                else
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
            });

            return taskID.ToString();
        }
        
        /// <summary>
        /// Same id-and-callback pattern as FindRegulationContactFromDatabase, using the other
        /// lookup source.
        /// </summary>
        public string FindRegulationContactFromMimelio(string inputText)
        {
            var taskID = Guid.NewGuid();

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                return _controller.FindContactFromMimelio(inputText);
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                else
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
            });

            return taskID.ToString();
        }

        public string EditSpouse(string spouseId)
        {
            // The form stays disabled until the continuation runs, whether the edit succeeds or
            // fails.
            DisableForm();

            var taskID = Guid.NewGuid();

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                // The controller call is marshalled onto the view's thread and the worker task
                // waits for it. Only the JSON serialization runs on the pool thread.
                var result = View.Invoke(new Func<SpouseInfo>(() =>
                {
                    return _controller.EditSpouse(spouseId);
                }));

                return JsonConvert.SerializeObject(result);
            });

            task.ContinueWith(t=> 
            {
                // The form is re-enabled before the page is told the outcome.
                EnableForm();
                if (t.IsFaulted)
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                else
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);
            });

            return taskID.ToString();
        }

        public void UpdateSpouseAddress(string spouseId, string addressJSON)
        {
            // Deserialization happens inside the task, so malformed address JSON only ends up in
            // the log. In UpdateDebtor, by contrast, the exception reaches the caller.
            var task = System.Threading.Tasks.Task.Run(() =>
            {
                _controller.UpdateSpouseAddress(
                    spouseId,
                    JsonConvert.DeserializeObject<AddressModel>(addressJSON));
            });

            task.ContinueWith((t) =>
            {
                if (t.IsFaulted)
                    _log.Error($"Произошла ошибка при обновлении данных адреса супруга. ", t.Exception);
            });
        }

        /// <inheritdoc />
        public void UpdateSpousePassport(string spouseId, string passportJSON)
        {
            // Same pattern as UpdateSpouseAddress: nothing is returned, and failures, including
            // bad JSON, are logged.
            var task = System.Threading.Tasks.Task.Run(() =>
            {
                _controller.UpdateSpousePassport(
                    spouseId,
                    JsonConvert.DeserializeObject<PassportInfo>(passportJSON));
            });

            task.ContinueWith((t) =>
            {
                if (t.IsFaulted)
                    _log.Error($"Произошла ошибка при обновлении паспортных данных супруга. ", t.Exception);
            });
        }

        /// <inheritdoc />
        public string GetKOByType(string personData, string type)
        {
            var taskId = Guid.NewGuid();

            var result = System.Threading.Tasks.Task.Run(() =>
            {
                return _controller.GetKOByType(personData, type);
            });

            result.ContinueWith(t =>
            {
                // On failure the page is called back through fail, so a caller waiting on this
                // task id gets an answer.
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskId.ToString(), t.Exception.Message);
                    _log.Error("Произошла ошибка при обновлении паспортных данных супруга. ", t.Exception);
                }
                else
                {
                    // The success path passes the raw result object to View.InvokeSuccess rather
                    // than formatting it as script arguments.
                    View.InvokeSuccess(taskId, t.Result);
                }
            });

            return taskId.ToString();
        }

        /// <inheritdoc />
        public void UpdateSpouseDeathInfo(string spouseId, string spouseInfoJSON)
        {
            // Fire-and-forget like the other spouse updates; only a failure leaves a trace, in the
            // log.
            var task = System.Threading.Tasks.Task.Run(() =>
            {
                _controller.UpdateSpouseDeathInfo(
                    spouseId,
                    JsonConvert.DeserializeObject<SpouseInfo>(spouseInfoJSON));
            });

            task.ContinueWith((t) =>
            {
                if (t.IsFaulted)
                    _log.Error($"Произошла ошибка при обновлении данных о смерти супруга. ", t.Exception);
            });
        }

        /// <inheritdoc />
        public string GetSimilarOrgFromLookup(string type)
        {
            var taskID = Guid.NewGuid();

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                return _controller.GetSimilarOrgFromLookup(type);
            });

            // The result object is serialized to JSON before it is handed to the page as one
            // string argument.
            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                    _log.Error("Что-то пошло не так при выборе контролирующего органа вручную. ", t.Exception);
                }
                else
                {
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), JsonConvert.SerializeObject(t.Result));
                }
            });

            return taskID.ToString();
        }
        
        public void UpdateDebtor(string debtorJSON)
        {
            // Checked and deserialized on the calling thread, so null, empty or malformed input
            // throws to the caller rather than being logged.
            if (string.IsNullOrEmpty(debtorJSON))
                throw new ArgumentNullException(nameof(debtorJSON));

            var debtorInfo = JsonConvert.DeserializeObject<DebtorInfo>(debtorJSON);

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                _controller.UpdateDebtor(debtorInfo);
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                    _log.Error("Ошибка при сохранении свойств должника общем ПГЗ по должнику и супругам: ", t.Exception);
            });
        }

        /// <summary>
        /// Runs synchronously and returns the controller's result as JSON.
        /// </summary>
        public override string GetSubdivisionByQuery(string query, string code = null)
        {
            return JsonConvert.SerializeObject(_controller.GetSubdivisionByQuery(query, code));
        }

        public override string OpenPacketRequestKindForm()
        {
            var taskID = Guid.NewGuid();

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                // The kind dialog is shown on the view's thread with KO passed as the current
                // kind; the worker waits for the user's choice.
                var kind = View.Invoke(new Func<PacketRequestKind>(() => _controller.OpenPacketRequestKindForm(PacketRequestKind.KO)));
                return (PacketRequestKind)kind;
            });

            task.ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                    _log.Error("Что-то пошло не так при выборе типа запросов. ", t.Exception);
                }
                else
                {
                    // Choosing KO again keeps the current page and bridge. Any other kind builds a
                    // new bridge through the base class and reloads the form with it.
                    if (t.Result != PacketRequestKind.KO)
                        View.Invoke(new Action(() =>
                        {
                            var external = BuildNewExternal(t.Result);
                            View.PacketRequestKind = t.Result;
                            View.ChangeExternal(external);
                        }));
                    // Sent after the synchronous Invoke above returns, so any page swap has
                    // already started. It carries no result; the form turns a call with no
                    // arguments into a single empty-string argument.
                    View.InvokeScript("window.externalObj.success", taskID.ToString());
                }
            });

            return taskID.ToString();
        }
        
        /// <inheritdoc />
        public string CreateRpssMails(string requestsJson, string settingsJson, string headerForWord, string styles)
        {
            if (string.IsNullOrEmpty(requestsJson))
                throw new ArgumentNullException("Значение параметра  \"requestsJson\" не должно быть null или string.Empty!");

            if (string.IsNullOrEmpty(settingsJson))
                throw new ArgumentNullException("Значение параметра  \"settingsJson\" не должно быть null или string.Empty!");

            // Both payloads are deserialized before the form is disabled, so bad input throws
            // without leaving the form locked.
            var requestsInfoArray = JsonConvert.DeserializeObject<RequestInfo[]>(requestsJson, _jsonSerializerSettings);
            var settings = JsonConvert.DeserializeObject<OBVEVO.Domain.PacketRequest.Settings.PacketRequestSettings>(settingsJson);

            DisableForm();
            var taskID = Guid.NewGuid();

            var task = System.Threading.Tasks.Task.Run(() =>
            {
                // SendGenerationLog is passed as a callback so the controller can report progress
                // to the page while it runs.
                return _controller.CreateRpssMails(_debtorInfo, requestsInfoArray, settings, headerForWord, styles, SendGenerationLog);
            });

            task.ContinueWith(t =>
            {
                EnableForm();
                if (t.IsFaulted)
                {
                    View.InvokeScript("window.externalObj.fail", taskID.ToString(), t.Exception.Message);
                    _log.Error("Произошла ошибка при попытке создания отправлений на сервисе RPSS", t.Exception);
                }
                else
                {
                    // The boolean is sent as a quoted string, for example 'True'. A true result
                    // also closes the dialog.
                    View.InvokeScript("window.externalObj.success", taskID.ToString(), t.Result);

                    if (t.Result)
                        View.Close();
                }
            });

            return taskID.ToString();
        }

        #endregion
    }
}
