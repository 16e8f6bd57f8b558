/*
 * Exposes the "Объявления в Ъ" tab's operations as a COM-visible host object that the tab's HTML
 * page calls by name, with each call forwarded to the Kommersant messages controller. OnTabInit
 * must run before any method that uses the script executor or the form, since both are only set
 * there. Slow calls run on a Task and return an id string at once. When the work ends, a
 * continuation calls window.externalObj.success or window.externalObj.fail with that id, so the
 * page can match the reply to its request. The form is disabled while most of these tasks run and
 * re-enabled on the UI thread afterwards.
 */
using GARTARO.MonitoringProcedures.KommersantMessages.Controllers;
using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.KommersantMessages
{
    /// <summary>
    /// ExternalHostObject для вкладки "Объявления в Ъ"
    /// </summary>
    [ComVisible(true)]
    public class KommersantMessagesTabExternal : ITabInfo
    {
        #region fields

        private IEnumerable<Uri> _origins;

        private IWebScriptExecutor _executor = null;
        private IMonitoringProceduresSettings _settings = null;
        private IKommersantMessagesController _controller = null;
        private Form _form = null;
        /// <summary>
        /// Path given to the constructor. TabHtmlURI turns it into a Uri.
        /// </summary>
        private string _htmlPath = "";

        #endregion
        #region constructor

        public KommersantMessagesTabExternal(IKommersantMessagesController controller, string path)
        {
            _controller = controller;
            _htmlPath = path;
            _origins = new Uri[] { new Uri("file://") };
        }

        #endregion
        #region public methods

        public string TabName { get { return "Объявления в Ъ"; } }
        public string IFrameName { get { return "kommersantmessages-frame"; } }
        public string HostObjectName { get { return "external"; } }

        public Uri TabHtmlURI
        {
            get
            {
                // A new Uri is built on each read. The Uri constructor throws if the path is empty
                // or is not an absolute path or URI.
                return new Uri(_htmlPath);
            }
        }

        public IEnumerable<Uri> Origins
        {
            get { return _origins; }
        }

        public void OnTabInit(
            IWebScriptExecutor scriptExecutor,
            Form formKommersantMessages,
            IMonitoringProceduresSettings settings)
        {
            // These three fields stay null until this method runs, so every method that touches
            // the executor or the form depends on it.
            _executor = scriptExecutor;
            _form = formKommersantMessages;
            _settings = settings;
        }

        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            // The new settings are stored before the page's refreshTable runs, so that the page's
            // next GetContent call builds its query from them. The script is started without
            // waiting for it.
            _settings = settings;
            string script = JavascriptCodeHelper.GetJavascriptCode("window.refreshTable");
            _executor.ExecuteVoidScriptAsync(script);
        }

        /// <summary>
        /// Выполняет получение контента.
        /// </summary>
        /// <param name="queryJson"></param>
        /// <returns></returns>
        public string GetContent(string queryJson)
        {
            // Runs synchronously on the calling thread. The query is built from the page's JSON
            // and the current settings, then used twice: once for the page of rows and once for
            // the total count.
            KommersantMessagesQuery query = _controller.SetQueryModel(queryJson, _settings);
            List<ProcedureInfo> procedures = _controller.GetContent(query);
            int count = _controller.GetProceduresCount(query);

            TabContent result = new TabContent()
            {
                Procedures = procedures,
                Count = count,
                Offset = query.Offset,
            };
            return JsonConvert.SerializeObject(result);
        }

        /// <summary>
        /// Выполняет открытия формы для отправки в Коммерсант.
        /// </summary>
        /// <param name="procedureInfoJson"></param>
        /// <returns></returns>
        public string OpenSubmitionKommersant(string procedureInfoJson)
        {
            ProcedureInfo procedure = JsonConvert.DeserializeObject<ProcedureInfo>(procedureInfoJson);

            // The reply id here is a fresh Guid, not a task id, and it is returned to the page
            // before the form has been shown.
            var callId = Guid.NewGuid();
            var thread = System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    // The task only posts the work to the form's UI thread, so the submission form
                    // opens on that thread with the main form's owner as its parent.
                    _form.BeginInvoke(new MethodInvoker(() =>
                    {
                        try
                        {
                            // Success is reported only after OpenSubmitionForm returns. Any
                            // exception it throws is turned into a fail reply carrying the same
                            // callId.
                            _controller.OpenSubmitionForm(procedure, _form.Owner);

                            string scriptSuccess = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", callId);
                            _executor.ExecuteVoidScriptAsync(scriptSuccess);
                        }
                        catch (Exception)
                        {
                            string scriptFail = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", callId);
                            _executor.ExecuteVoidScriptAsync(scriptFail);
                        }
                    }));
                }
                catch (Exception)
                {
                    // Reached only if posting to the UI thread itself fails. The page is sent a
                    // fail reply, and the rethrow leaves the task faulted.
                    string scriptErorr = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", callId);
                    _executor.ExecuteVoidScriptAsync(scriptErorr);
                    throw;
                }

            });
             return callId.ToString();
        }

        /// <summary>
        /// Показывает сообщения о предупреждении.
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        public string ShowWarning(string message)
        {
            // The form stays disabled until the continuation calls EnableForm, and it is
            // re-enabled whether the task succeeded or failed.
            DisableForm();
            var thread = System.Threading.Tasks.Task.Run(() =>
            {
                _controller.ShowWarning(message, _form.Owner);
            });

            thread.ContinueWith(t =>
            {
                EnableForm();
                if (t.IsFaulted)
                {
                    // t.Id is the Id of the same task that this method returns, so the page gets
                    // the same id in the reply.
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
                else
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
            });

            return thread.Id.ToString();
        }

        /// <summary>
        /// Выполняет показ сообщения с вариантами ответа "да"/"нет".
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        public string ShowYesNo(string message)
        {
            DisableForm();
            var thread = System.Threading.Tasks.Task.Run(() =>
            {
                // The controller's answer becomes the task result and is sent to the page
                // serialized as JSON on success.
                return _controller.ShowDialog(message, _form.Owner);
            });

            thread.ContinueWith(t =>
            {
                EnableForm();
                if (t.IsFaulted)
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
                else
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), JsonConvert.SerializeObject(t.Result));
                    _executor.ExecuteVoidScriptAsync(script);
                }
            });

            return thread.Id.ToString();
        }

        /// <summary>
        /// Выполняет сохранение списка реквизитов для отправки в Коммерсант.
        /// </summary>
        /// <param name="proceduresToSubmitJson"></param>
        public void SaveSubmitionList(string proceduresToSubmitJson)
        {
            List<ProcedureInfo> procedures = JsonConvert.DeserializeObject<List<ProcedureInfo>>(proceduresToSubmitJson);

            _controller.SaveSubmitionList(procedures);
        }

        /// <summary>
        /// Выполняет получение списка данных заявлений для контентов процедур.
        /// </summary>
        /// <param name="procedureJson"></param>
        /// <returns></returns>
        public string GetApplicationData(string procedureJson)
        {
            DisableForm();
            // Deserialization runs on the calling thread before the task starts, so bad JSON
            // throws here, after the form has already been disabled.
            List<ProcedureInfo> procedures = JsonConvert.DeserializeObject<List<ProcedureInfo>>(procedureJson);
            var thread = Task.Run(() =>
            {
                var list = new List<ApplicationKommersantModel>();
                // The controller is called twice per procedure, once for the application data and
                // once for the manager-sign check. The model is also stamped with the procedure's
                // ManprocId. An exception on any item faults the whole task, so the page gets a
                // fail reply and no partial list.
                foreach (ProcedureInfo procedure in procedures)
                {
                    ApplicationKommersantModel model = _controller.GetApplicationData(procedure.ManprocId, procedure.ProcedureTypeId);
                    model.ManProcId = procedure.ManprocId;
                    model.IsHasManagerSign = _controller.IsManagerHasSign(procedure.ManprocId);
                    list.Add(model);
                }
                return JsonConvert.SerializeObject(list);
            });

            thread.ContinueWith(t =>
            {
                EnableForm();
                // A canceled task is also treated as a failure here.
                if (t.IsFaulted || t.IsCanceled)
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
                else
                {
                    // Every backslash in the JSON is doubled before it is passed to the script
                    // helper. For example, the text C:\\a in the JSON becomes C:\\\\a.
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), t.Result.Replace("\\", "\\\\"));
                    _executor.ExecuteVoidScriptAsync(script);
                }
            });

            return thread.Id.ToString();
        }

        /// <summary>
        /// Выполняет генерацию всех заявлений с выбранными процедурами.
        /// </summary>
        /// <param name="listJson"></param>
        /// <param name="settingsJson"></param>
        /// <returns></returns>
        public string GenerateApplicationList(string listJson, string settingsJson)
        {
            DisableForm();
            List<ApplicationGenerationModel> documentList = JsonConvert.DeserializeObject<List<ApplicationGenerationModel>>(listJson);
            ApplicationGenerationSettings generationSettings = JsonConvert.DeserializeObject<ApplicationGenerationSettings>(settingsJson);
            var thread = Task.Run(() =>
            {
                return _controller.GenerateList(documentList, generationSettings);
            });

            thread.ContinueWith(t =>
            {
                EnableForm();
                // The || short-circuits, so Result is read only when the task did not fault. A
                // false result from GenerateList is reported as fail, so a success reply always
                // carries "True".
                if (t.IsFaulted || !t.Result)
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
                else
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), t.Result.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
            });

            return thread.Id.ToString();
        }

        /// <summary>
        /// Выполняет сохранение статуса "отправлено" для выбранных процедур.
        /// </summary>
        /// <param name="proceduresJson"></param>
        public void SaveMailsOut(string proceduresJson)
        {
            // SaveMailOut is called once per procedure, in list order. If one call throws, the
            // procedures before it stay saved and the rest are skipped. Duplicates in the list are
            // saved again.
            List<ProcedureInfo> procedures = JsonConvert.DeserializeObject<List<ProcedureInfo>>(proceduresJson);
            foreach (ProcedureInfo procedure in procedures)
            {
                _controller.SaveMailOut(procedure.ManprocId);
            }
        }

        /// <summary>
        /// Отправка статистики в ЦОД
        /// </summary>   
        public void SendStatisticToDatamart()
        {
            _controller.SendStatisticToDatamart(396);
        }

        /// <summary>
        /// Открывает папку в проводнике.
        /// </summary>
        /// <param name="folderName"></param>
        public void OpenFolder(string folderName)
        {
            // Runs on the calling thread and does not disable the form.
            _controller.OpenFolder(folderName, _form.Owner);
        }

        /// <summary>
        /// Запускает диалог выбора папки сохранения.
        /// </summary>
        public string OpenFolderDialog(string folderName)
        {
            // Unlike the other task-based methods, this one does not disable the form while the
            // folder dialog runs.
            var thread = System.Threading.Tasks.Task.Run(() =>
            {
                return _controller.OpenFolderDialog(folderName, _form.Owner);
            });

            thread.ContinueWith(t =>
            {
                if (t.IsFaulted)
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", t.Id.ToString());
                    _executor.ExecuteVoidScriptAsync(script);
                }
                else
                {
                    string script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", t.Id.ToString(), JsonConvert.SerializeObject(t.Result));
                    // The success reply carries the dialog's result as JSON. It goes through
                    // ExecuteScriptAsync, not ExecuteVoidScriptAsync as in the other replies.
                    _executor.ExecuteScriptAsync(script);
                }
            });
            return thread.Id.ToString();
        }

        public string GetDefaultPath()
        {
            return _controller.GetDefaultPath();
        }
        #endregion
        #region private methods

        /// <summary>
        /// Does nothing when called before OnTabInit. It is called on the calling thread, while
        /// EnableForm may run on a task continuation thread.
        /// </summary>
        private void DisableForm()
        {
            if (_form != null)
            {
                _form.Cursor = Cursors.WaitCursor;
                _form.Enabled = false;
            }
        }

        private void EnableForm()
        {
            if (_form != null)
            {
                // Task continuations run off the UI thread. In that case the method posts itself
                // back to the form's thread and returns, and it then runs again there to change
                // the cursor and Enabled.
                if (_form.InvokeRequired)
                {
                    _form.BeginInvoke(new MethodInvoker(EnableForm));
                    return;
                }
                _form.Cursor = Cursors.Default;
                _form.Enabled = true;
            }
        }
        #endregion
    }
}
