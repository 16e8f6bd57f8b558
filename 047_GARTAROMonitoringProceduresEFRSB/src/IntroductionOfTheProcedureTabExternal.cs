using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure
{
    /// <summary>
    /// Вкладка "ЕФРСБ". Внешний класс.
    /// </summary>
    [ComVisible(true)]
    public class IntroductionOfTheProcedureTabExternal : ITabInfo
    {
        public const string WEB_FORM_NAME = "conf.index.html";
        public const string WEB_FORM_FOLDER = @"MonitoringProcedures\tabs\efrsbIntroductionProcedureTab";
        private const string ORIGIN_URI_STR = @"file://";
        /// <summary>
        /// Mark number sent with the usage statistic when the tab is initialised.
        /// </summary>
        private const string TAB_EFRSB_MARK_NUMBER = "529";

        private readonly IBridgeIntroductionOfTheProcedureTab _bridge;
        private readonly IEnumerable<Uri> _origins = new Uri[] { new Uri(ORIGIN_URI_STR) };
        private IWebScriptExecutor _executor = null;
        private IMonitoringProceduresSettings _settings = null;
        private Form _form = null;

        /// <summary>
        /// Адрес главной HTML страницы
        /// </summary>
        public Uri HtmlUri { private get; set; } = new Uri(PathHelper.GetPath(Path.Combine(WEB_FORM_FOLDER, WEB_FORM_NAME)));

        /// <summary>
        /// Модель запроса субъекта
        /// </summary>
        internal QueryInfo QueryModel { get; set; } = new QueryInfo();

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="bridge"></param>
        public IntroductionOfTheProcedureTabExternal(IBridgeIntroductionOfTheProcedureTab bridge)
        {
            _bridge = bridge;
        }

        #region интерфейс ITabInfo

        /// <summary>
        /// Имя вкладки
        /// </summary>
        public string TabName => "Сообщения ЕФРСБ";

        /// <summary>
        /// Имя IFrame, в котором будет расположен html контрол
        /// </summary>
        public string IFrameName => "introduction-procedure-efrsb-frame";

        /// <summary>
        /// Имя внешнего объекта, через который будут происходить переходы в браузер (должен быть прописан в HTML)
        /// </summary>
        public string HostObjectName => "external";

        /// <summary>
        /// Адрес главной HTML страницы
        /// </summary>
        public Uri TabHtmlURI => HtmlUri;

        /// <summary>
        /// Only pages from these origins may reach the host object.
        /// </summary>
        public IEnumerable<Uri> Origins => _origins;

        /// <summary>
        /// Метод инициализации
        /// </summary>
        /// <param name="scriptExecutor">Объект, с помощью которого будут выполняться скрипты</param>
        /// <param name="formMonitoringProcedures"></param>
        /// <param name="settings">Переданные настройки мониторинга процедур</param>
        public void OnTabInit(IWebScriptExecutor scriptExecutor, Form formMonitoringProcedures, IMonitoringProceduresSettings settings)
        {
            // Executor, form and settings must be set before the filter merge and the statistic
            // call below, which read them.
            _executor = scriptExecutor;
            _form = formMonitoringProcedures;
            _settings = settings;
            UpdateFilterBySettings();
            SendTabInitStatistic();
        }

        /// <summary>
        /// Метод обработки обновления настроек. Вызывается при изменении настроек Мониторинга процедур в Настройках "Юриста"
        /// </summary>
        /// <param name="settings">Актуальные настройки мониторинга процедур</param>
        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            // Settings are merged into the held query before the page is asked to reload, so the
            // reload already sees the new filter.
            _settings = settings;
            UpdateFilterBySettings();
            var commandCode = JavascriptCodeHelper.GetJavascriptCode(@"window.refreshTable");
            _executor.ExecuteVoidScriptAsync(commandCode);
        }

        #endregion

        #region Приватные методы

        /// <summary>
        /// Settings are merged into the given query, or into QueryModel when none is passed;
        /// _settings must already be set by OnTabInit.
        /// </summary>
        private void UpdateFilterBySettings(QueryInfo queryInfo = null)
        {
            (queryInfo == null ? QueryModel : queryInfo).FilterModel.Merge<FilterModel>(_settings);
        }

        private void SendTabInitStatistic()
        {
            // The bridge call is marshalled onto the form's UI thread through Invoke.
            _form.Invoke((Action)(() => _bridge.DoSendStatistic(TAB_EFRSB_MARK_NUMBER)));
        }

        /// <summary>
        /// The page's JSON replaces QueryModel wholesale, so the settings filter must be merged
        /// again after every replace.
        /// </summary>
        private void UpdateQueryInfoByJson(string json)
        {
            QueryModel = JsonConvert.DeserializeObject<QueryInfo>(json);
            UpdateFilterBySettings();
        }
        #endregion

        #region TaskRun

        /// <summary>
        /// Метод запуска Task. Нужен для обёртывания всех вызовов к хосту в асинхронном формате
        /// </summary>
        /// <param name="dataFunc">Делегат, который будет выполняться на запуске задачи</param>
        /// <returns>Возвращает id задачи</returns>
        private string TaskRunWithCallback(Func<string> dataFunc)
        {
            // The task id is returned to the page at once; the result comes later through
            // window.externalObj.success or fail with the same id.
            var t = Task.Run(dataFunc);
            t.ContinueWith(t => BrowserCallback(t));
            return t.Id.ToString();
        }

        private string TaskRunWithCallback(Action act)
        {
            var t = Task.Run(act);
            t.ContinueWith(t => BrowserCallback(t));
            return t.Id.ToString();
        }

        /// <summary>
        /// A faulted or cancelled task yields an empty result instead of rethrowing from Result.
        /// </summary>
        private string GetResultForBrowserCallback(Task<string> t)
        {
            return (t.Status == TaskStatus.RanToCompletion) ? t.Result : string.Empty;
        }

        private void BrowserCallback(Task<string> t) => BrowserCallback(t, GetResultForBrowserCallback(t));

        private void BrowserCallback(Task t) => BrowserCallback(t, string.Empty);

        private void BrowserCallback(Task t, string result)
        {
            // Both outcomes reach the page, so every id the page holds gets an answer.
            if (t.Status == TaskStatus.RanToCompletion)
            {
                var commandCode = JavascriptCodeHelper.GetJavascriptCode(@"window.externalObj.success", t.Id.ToString(), result);
                _executor.ExecuteVoidScriptAsync(commandCode);
            }
            else
            {
                // Only the inner exception is sent, since Task wraps the real error in an
                // AggregateException; a cancelled task sends an empty string.
                var exceptionStr = t.IsFaulted ? $"{ t.Exception.InnerException}" : string.Empty;
                var commandCode = JavascriptCodeHelper.GetJavascriptCode(@"window.externalObj.fail", t.Id.ToString(), exceptionStr);
                _executor.ExecuteVoidScriptAsync(commandCode);
            }
        }
        #endregion

        #region HTML-мосты

        /// <summary>
        /// Получение данных
        /// </summary>
        /// <param name="json">Запрос</param>
        /// <returns></returns>
        public string GetData(string json)
        {
            // Total count and page rows are filled from the same local query, so both use one
            // filter, and an overlapping request cannot swap it.
            return TaskRunWithCallback(() =>
            {
                var queryModel = JsonConvert.DeserializeObject<QueryInfo>(json);
                UpdateFilterBySettings(queryModel);
                queryModel.ItemsTotalCount = IntroductionOfTheProcedureTabController.GetItemsTotalCountByFilter(queryModel);
                queryModel.TabItems = IntroductionOfTheProcedureTabController.GetDataByFilter(queryModel);
                QueryModel = queryModel;
                return JsonConvert.SerializeObject(queryModel);
            });
        }

        /// <summary>
        /// Получение количества процедур без сообщения ЕФРСБ
        /// </summary>
        /// <param name="json"></param>
        /// <returns></returns>
        public string GetCountPublicationsForProcessing(string json)
        {
            return TaskRunWithCallback(() =>
            {
                // A separate model is used here, so counting never overwrites the list query held
                // in QueryModel.
                var queryModel = JsonConvert.DeserializeObject<QueryInfo>(json);
                UpdateFilterBySettings(queryModel);
                var result = IntroductionOfTheProcedureTabController.GetCountPublicationsForProcessing(queryModel);
                return JsonConvert.SerializeObject(result);
            });
        }

        /// <summary>
        /// Открыть форму с сообщением ЕФРСБ (создание)
        /// </summary>
        /// <param name="json"></param>
        /// <returns></returns>
        public string MessageEfrsb(string json)
        {
            return TaskRunWithCallback(() =>
            {
                var queryModel = JsonConvert.DeserializeObject<QueryInfo>(json);
                UpdateFilterBySettings(queryModel);
                QueryModel = queryModel;
                // The form is shown on the UI thread, and this worker task waits until it returns.
                var isFormClosed = (bool)_form.Invoke((Func<bool>)(() => _bridge.DoMessageEfrsb(queryModel, _form)));
                return JsonConvert.SerializeObject(isFormClosed);
            });
        }

        #endregion

    }
}
