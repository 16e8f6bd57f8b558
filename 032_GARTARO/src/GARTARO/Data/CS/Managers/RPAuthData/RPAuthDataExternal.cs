/*
 * Serves as the script-facing object of the postal service credentials dialog. The page reads
 * Model as JSON through GetContent and hands edits back through Save. Save copies five fields and
 * closes the dialog with OK; Close closes it with Cancel. The bridge supplies folder paths,
 * support status and document requests, and every bridge call is null-guarded. ResultDocsRequest
 * returns a request id at once and finishes in the background. It later calls the page's
 * window.externalObj.success or fail with that id. View must be set before Close, Save or
 * ResultDocsRequest, and FormRPAuthData sets it in its constructor.
 */
namespace GARTARO.Data.CS.Managers.RPAuthData
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Threading.Tasks;
    using System.Windows.Forms;
    using Interop.Datamart;
    using log4net;
    using Newtonsoft.Json;
    using OBVEVO.Common;

    [ComVisible(true)]
    public class RPAuthDataExternal : IRPAuthDataExternal
    {
        public FormRPAuthDataModel Model { get; private set; } = new FormRPAuthDataModel();

        public IFormRPAuthData View { get; set; }

        private readonly IRPAuthBridge _bridge;

        private readonly ILog _log = LogManager.GetLogger(typeof(RPAuthDataExternal));

        public RPAuthDataExternal(FormRPAuthDataModel model, IRPAuthBridge bridge)
        {
            // A null model keeps the fresh default instance, so Model is never null.
            if (model != null)
            {
                Model = model;
            }
            _bridge = bridge;
        }

        public void Close()
        {
            // On a modal form, setting DialogResult ends ShowDialog. The controller then returns
            // the original data.
            View.DialogResult = DialogResult.Cancel;
        }

        public string GetContent()
        {
            // The documents path is read from the bridge on each call. With no bridge it becomes
            // null.
            Model.ResultDocsPath = _bridge?.GetFolderPathToResultDocs();

            return JsonConvert.SerializeObject(Model);
        }

        public void OpenAboutToken()
        {
            Process.Start(OBVEVO.Common.Settings.Instance.RussianPostSendingLink + "specification#/authorization-token");
        }

        public void OpenInstruction()
        {
            Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.RPAuthData));
        }

        public void OpenOtpravkaUrl()
        {
            Process.Start(OBVEVO.Common.Settings.Instance.RussianPostLink);
        }

        /// <summary>
        /// Асинхронный запрос закрывающих документов с сервиса "Отправка"
        /// </summary>
        /// <param name="apiId">Id пользователя в сервисе "Отправка"</param>
        /// <param name="apiToken">Токен пользователя в сервисе "Отправка"</param>
        /// <param name="startDate">Дата начала периода запроса закрывающих документов по отправлениям</param>
        /// <param name="endDate">Дата окончания периода запроса закрывающих документов по отправлениям</param>
        /// <returns>Guid идентификатор запроса</returns>
        public string ResultDocsRequest(string apiId, string apiToken, string startDate, string endDate)
        {
            DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, DMStatisticSections.ApiCheckDataRPCapture);

            // The id goes back to the page right away. The page matches it against the id in the
            // later success or fail callback.
            var requestUuid = Guid.NewGuid();

            Task.Run(() =>
            {
                DateTime dtStart;
                DateTime dtEnd;

                var providerDate = new System.Globalization.CultureInfo("ru-RU");

                var startSuccess = DateTime.TryParseExact(startDate, "dd.MM.yyyy", providerDate, System.Globalization.DateTimeStyles.None, out dtStart);
                var endSuccess = DateTime.TryParseExact(endDate, "dd.MM.yyyy", providerDate, System.Globalization.DateTimeStyles.None, out dtEnd);

                // Throwing inside the task faults it. The continuation then reports this message
                // to the page through fail.
                if (startSuccess == false && endSuccess == false)
                {
                    throw new ArgumentException("Хотя бы один из аргументов startDate и endDate должны быть заполнены");
                }

                // A failed parse leaves the default value. If only the end date parses, the start
                // takes the same day, which gives a one-day period, and the reverse works the same
                // way.
                if (dtStart == default(DateTime))
                {
                    dtStart = dtEnd;
                }
                if (dtEnd == default(DateTime))
                {
                    dtEnd = dtStart;
                }

                // The bridge call is marshalled onto the form's UI thread through View.Invoke. Its
                // return value becomes the task result.
                return View.Invoke(new Func<string>(() =>
                {
                    return _bridge?.ResultDocsRequest(apiId, apiToken, dtStart, dtEnd);
                }));
            })
            .ContinueWith(t =>
            {
                // InnerException is the first exception thrown in the task, for example the
                // ArgumentException above.
                if (t.IsFaulted)
                {
                    View?.InvokeScript("window.externalObj.fail", requestUuid, t.Exception.InnerException.Message);
                    _log.Error("Возникла исключительная ошибка при запросе закрывающих документов.", t.Exception);
                    return;
                }

                string result = null;

                // A null result from the bridge, or no bridge, is passed to success as null
                // instead of serialized JSON.
                if (t.Result != null)
                {
                    result = JsonConvert.SerializeObject(t.Result);
                }

                View?.InvokeScript("window.externalObj.success", requestUuid, result);
            });

            return requestUuid.ToString();
        }

        /// <summary>
        ///     Сохранить данные.
        /// </summary>
        /// <param name="dataJSON">JSON данных для созранения.</param>
        public void Save(string dataJSON)
        {
            var data = JsonConvert.DeserializeObject<FormRPAuthDataModel>(dataJSON);

            // If the JSON deserializes to null, nothing changes and the dialog stays open.
            // IsShortMode and the other form flags are never overwritten, because only the five
            // credential fields are copied.
            if (data != null)
            {
                Model.Login = data.Login;
                Model.Password = data.Password;
                Model.Token = data.Token;
                Model.ApiId = data.ApiId;
                Model.ApiToken = data.ApiToken;

                // Statistics are sent only when both API fields are filled. The section depends on
                // short mode.
                if (!string.IsNullOrEmpty(data.ApiId) && !string.IsNullOrEmpty(data.ApiToken))
                {
                    DMStatisticSender.Instance.SendStatistic(string.Empty, string.Empty, string.Empty, Model.IsShortMode ? DMStatisticSections.OnAcceptSettingsDataRP : DMStatisticSections.OnAcceptAPIDataRP);
                }

                // Setting OK here makes the controller's ShowDialog return OK, which leads it to
                // encrypt and return Model.
                View.DialogResult = DialogResult.OK;
            }
        }

        public void OpenFolder(string folderPath)
        {
            // A missing folder is ignored silently.
            if (!Directory.Exists(folderPath))
            {
                return;
            }

            Process.Start(folderPath);
        }

        public bool GetSupportIsActive()
        {
            // Reports support as inactive when no bridge is set.
            return _bridge?.GetSupportIsActive() ?? false;
        }

        public string GetInfoEmail()
        {
            return _bridge?.GetInfoEmail();
        }

        public void ShowActivateSupportForm()
        {
            _bridge?.ShowActivateSupportForm();
        }

        public void OpenSite(string url)
        {
            _bridge?.OpenSite(url);
        }
    }
}
