/*
 * Connects the procedure tab's web page to the procedure-list controller. The page's script calls
 * the public methods of this host object. OnTabInit must run first, because it supplies the script
 * executor, the form and the settings that later calls use. GetViewContent runs the list query on
 * a background task and returns the task id at once. When the task ends, HandleCompleteTask calls
 * window.externalObj.success or fail with that id, so the page can match each reply to its
 * request. Picking a procedure stores its id in SelectedManprocId and closes the form.
 */
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.ProcedureList.Controllers;
using GARTARO.MonitoringProcedures.ProcedureList.DataModels;
using GARTARO.MonitoringProcedures.ProcedureList.Models;
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.Seed.Enums;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Common.CS;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using SortOrder = GARTARO.MonitoringProcedures.Seed.Enums.SortOrder;

namespace GARTARO.MonitoringProcedures.ProcedureList
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ProcedureListTabExternal : ITabInfo
    {
        /// <summary>
        /// Static logger shared by all instances; only SwitchToProcedure writes to it, when a
        /// request fails to deserialize.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(ProcedureListTabExternal));
        private IEnumerable<Uri> _origins;
        /// <summary>
        /// Stays null until SwitchToProcedure receives a procedure that deserializes.
        /// </summary>
        public Guid? SelectedManprocId { get; private set; }

        /// <summary>
        /// These three fields stay null until OnTabInit; any script call that reaches them earlier
        /// throws NullReferenceException.
        /// </summary>
        private IWebScriptExecutor _executor = null;
        private IMonitoringProceduresSettings _settings = null;
        private IProcedureListController _controller = null;
        private Form _form = null;
        private string _htmlPath = "";

        public ProcedureListTabExternal(IProcedureListController controller, string htmlPath)
        {
            _controller = controller;
            _htmlPath = htmlPath;
            _origins = new Uri[] { new Uri("file://") };
        }

        /// <summary>
        /// Название вкладки
        /// </summary>
        public string TabName => "Процедуры";
        /// <summary>
        /// Имя Iframe элемента в основном окне
        /// </summary>
        public string IFrameName => "procedurelist-frame";
        /// <summary>
        /// Имя объекта, для внешних методов
        /// </summary>
        public string HostObjectName => "external";
        /// <summary>
        /// URI для отображения страницы вкладки в основном окне
        /// </summary>
        public Uri TabHtmlURI
        {
            get
            {
                // A new Uri is built on every read, so a malformed path throws UriFormatException
                // here, not in the constructor.
                return new Uri(_htmlPath);
            }
        }
        /// <summary>
        /// Ссылки доступа к страницам
        /// </summary>
        public IEnumerable<Uri> Origins
        {
            get
            {
                return _origins;
            }
        }

        /// <summary>
        /// Вызывается при инициализации вкладки в основном окне
        /// </summary>
        /// <param name="scriptExecutor">Объект для выполнения кода скриптов на странице</param>
        /// <param name="formMonitoringProcedures">Основная форма</param>
        /// <param name="settings">Отображаемые настройки страницы</param>
        public void OnTabInit(IWebScriptExecutor scriptExecutor, Form formMonitoringProcedures, IMonitoringProceduresSettings settings)
        {
            _executor = scriptExecutor;
            _form = formMonitoringProcedures;
            _settings = settings;
        }

        /// <summary>
        /// Вызывается при изменении отображаемых настроек
        /// </summary>
        /// <param name="settings">Отображаемые настройки</param>
        public void OnUpdateSettings(IMonitoringProceduresSettings settings)
        {
            // The new settings are read by the next MapToDataQuery, so they must be swapped in
            // before the page is told to refresh its table.
            _settings = settings;
            var scriptCode = JavascriptCodeHelper.GetJavascriptCode("window.refreshTable");
            _executor.ExecuteVoidScriptAsync(scriptCode);
        }

        #region Методы для вызова из js
        /// <summary>
        /// Получить справочник регионов
        /// </summary>
        public string GetRegions()
        {
            // Получаем словарь регионов
            var regionsDictionary = _controller.GetRegions();
            // The page gets the controller's region dictionary as a JSON string, not as an object.
            return JsonConvert.SerializeObject(regionsDictionary);
        }

        public void SwitchToProcedure(string switchProcedureDataJson)
        {
            SwitchProcedureVM switchProcedureData = null;
            try
            {
                // On failure the data stays null, so the switch block below is skipped after the
                // warning.
                switchProcedureData = JsonConvert.DeserializeObject<SwitchProcedureVM>(switchProcedureDataJson);
            }
            catch (Exception ex)
            {
                _log.Error("Мониторинг процедур - Произошла ошибка при десериализации данных о процедуре, для её открытия.", ex);
                // BeginInvoke posts the warning to the form's thread and returns without waiting
                // for the user.
                _form.BeginInvoke(new Action(() =>
                {
                    AlertCS.Warning(_form, "Мониторинг процедур - Произошла ошибка при десериализации данных о процедуре, для её открытия.");
                }));
            }

            // Null also when the JSON is the literal null; in that case nothing happens.
            if (switchProcedureData != null)
            {
                // The controller adjusts the settings for a closed procedure first; the id is
                // stored before the close is posted, so it is already set when the form closes.
                _controller.FixSettingsIfClosedProcedure(switchProcedureData.isClosed);
                SelectedManprocId = switchProcedureData.manprocId;
                _form.BeginInvoke(new Action(() => _form.Close()));
            }
        }

        public void OnOpenProcedureByMenu()
        {
            // Only records a usage statistic for this menu action; nothing else changes.
            Interop.Datamart.DMStatisticSender.Instance.SendStatistic("", "", "", Interop.Datamart.DMStatisticSections.MonitoringProceduresOpenProcedureByMenu);
        }

        /// <summary>
        /// Получить содержимое страниц
        /// </summary>
        /// <param name="json">Json представление с данными для загрузки страниц</param>
        /// <returns>Идентификатор задачи</returns>
        public string GetViewContent(string json)
        {
            // The query runs off the calling thread; the JSON result reaches the page through
            // HandleCompleteTask, not through this return value.
            var task = Task.Run(() =>
            {
                try
                {
                    var vmQuery = JsonConvert.DeserializeObject<ProcedureListQueryVM>(json);
                    var dbQuery = MapToDataQuery(vmQuery);

                    var count = _controller.GetCount(dbQuery);
                    IEnumerable<DataProcedureInfo> procedures = null;
                    // Skips the row query when the page asks for rows past the end. For example,
                    // with count 40 and offset 50 it sends an empty array but still reports count
                    // 40. When offset equals count, the query still runs.
                    if (dbQuery.Offset <= count) // Проверка, нужно ли грузить данные с БД
                    {
                        procedures = _controller.GetProcedures(dbQuery);
                    }
                    else
                    {
                        procedures = new DataProcedureInfo[0];
                    }

                    var procedureInfos = MapToProcedures(procedures);
                    var viewModel = new ProcedureListVM();
                    viewModel.procedures = procedureInfos;
                    // The offset echoes what the page sent, so the page can tell which page this
                    // reply belongs to.
                    viewModel.offset = vmQuery.offset;
                    viewModel.count = count;

                    return JsonConvert.SerializeObject(viewModel);
                }
                catch(Exception)
                {
                    var errorMessage = GetErrorText("Произошла ошибка при загрузке списка процедур.");
                    // Invoke waits for the warning call on the form's thread to return before the
                    // exception is rethrown.
                    _form.Invoke(new Action<Form, string>(OBVEVO.Common.CS.AlertCS.Warning), _form, errorMessage.ToString());
                    // Rethrowing faults the task, and HandleCompleteTask then calls the page's
                    // fail callback.
                    throw;
                }
            });

            task.ContinueWith(t =>
            {
                // Here t is Task<string>, so overload resolution picks the generic
                // HandleCompleteTask, which can pass task.Result.
                HandleCompleteTask(t);
            });

            // The id goes back to the script at once; the continuation later sends the same id
            // with the result.
            return task.Id.ToString();
        }

        /// <summary>
        /// Builds a list up front, so serialization walks finished objects rather than a lazy
        /// query.
        /// </summary>
        private IEnumerable<ProcedureInfo> MapToProcedures(IEnumerable<DataProcedureInfo> dataProcedures)
        {
            var list = new List<ProcedureInfo>();
            foreach (var dataProcedure in dataProcedures)
            {
                var procedureInfo = new ProcedureInfo();
                procedureInfo.manprocId = dataProcedure.ManprocId;
                // Debtor and type names are joined with a comma and space, for example "Name,
                // Type"; a null debtor name leaves just ", Type".
                procedureInfo.procedureName = $"{dataProcedure.DebtorName}, {dataProcedure.ProcedureTypeName}";
                procedureInfo.caseNumber = dataProcedure.CaseNumber;
                // The dots in the format are literal, so this output has the same shape that
                // MapToDataQuery parses back.
                procedureInfo.procedureStart = dataProcedure.ProcedureStart.ToString("dd.MM.yyyy");
                // A missing next session becomes an empty string rather than null in the JSON.
                procedureInfo.nextSession = dataProcedure.NextSessionDate.HasValue ? dataProcedure.NextSessionDate.Value.ToString("dd.MM.yyyy") : "";
                procedureInfo.isClosed = dataProcedure.IsClosed;
                procedureInfo.region = dataProcedure.Region1 ?? "";
                list.Add(procedureInfo);
            }

            return list;
        }

        /// <summary>
        /// Manager, procedure type and closed-state filters come from the tab settings, not from
        /// the page. The page supplies paging, search text, dates and sort orders.
        /// </summary>
        private ProcedureListQuery MapToDataQuery(ProcedureListQueryVM vmQuery)
        {
            var dbQuery = new ProcedureListQuery();
            dbQuery.ManagerId = _settings.FilterByManagerId;
            dbQuery.ProcedureTypeId = _settings.FilterByProcedureTypeId;
            dbQuery.ShowProcedures = MapFromProceduresCloseTypes(_settings.LoadProceduresByClosed);
            dbQuery.Limit = vmQuery.limit;
            dbQuery.Offset = vmQuery.offset;
            dbQuery.ProcedureNameSearch = vmQuery.procedureNameSearch;
            dbQuery.CaseNumberSearch = vmQuery.caseNumberSearch;
            // The controller supplies the project groups to leave out, so the page cannot widen
            // what the user sees.
            dbQuery.ExcludeProjectGroups = _controller.GetProjectGroupsNoAccess();

            var dateFormatProvider = System.Globalization.CultureInfo.InvariantCulture;
            var date = DateTime.MinValue;
            // The match must be exact, invariant-culture dd.MM.yyyy, with two-digit day and month
            // and a four-digit year. A null, empty or differently shaped string fails, and this
            // filter stays null.
            if (DateTime.TryParseExact(vmQuery.procedureStartSearch, "dd.MM.yyyy", 
                dateFormatProvider, System.Globalization.DateTimeStyles.None, out date))
            {
                dbQuery.ProcedureStartSearch = date;
            }
            
            date = DateTime.MinValue;
            if (DateTime.TryParseExact(vmQuery.nextSessionDateSearch, "dd.MM.yyyy",
                dateFormatProvider, System.Globalization.DateTimeStyles.None, out date))
            {
                dbQuery.NextSessionDateSearch = date;
            }

            dbQuery.RegionSearch = vmQuery.regionSearch;
            // Names are matched ignoring case, so "ascending" gives Ascending. A null or unknown
            // name throws, and GetViewContent's catch turns that into a warning and a fail
            // callback.
            dbQuery.SortByProcedureStart = (SortOrder)Enum.Parse(typeof(SortOrder), vmQuery.sortByProcedureStart, true);
            dbQuery.SortByNextSessionDate = (SortOrder)Enum.Parse(typeof(SortOrder), vmQuery.sortByNextSessionDate, true);

            // Для корректной сортировки
            if (dbQuery.SortByProcedureStart == SortOrder.None && dbQuery.SortByNextSessionDate == SortOrder.None)
                dbQuery.SortByProcedureName = SortOrder.Ascending;

            return dbQuery;
        }

        /// <summary>
        /// Returns each of the three known values unchanged; any other value throws
        /// NotSupportedException instead of passing an unknown filter to the query.
        /// </summary>
        private Seed.ProceduresCloseTypes MapFromProceduresCloseTypes(Seed.ProceduresCloseTypes pCloseType)
        {
            switch(pCloseType)
            {
                case Seed.ProceduresCloseTypes.All:
                    return Seed.ProceduresCloseTypes.All;
                case Seed.ProceduresCloseTypes.OnlyOpen:
                    return Seed.ProceduresCloseTypes.OnlyOpen;
                case Seed.ProceduresCloseTypes.OnlyClosed:
                    return Seed.ProceduresCloseTypes.OnlyClosed;
                default:
                    throw new NotSupportedException("Данное значение не поддерживается");
            }
        }

        /// <summary>
        /// Builds the given message, a blank line, then advice to reopen the monitoring form.
        /// </summary>
        private string GetErrorText(string errorText)
        {
            var exceptionText = new StringBuilder();
            exceptionText.AppendLine(errorText);
            exceptionText.AppendLine();
            exceptionText.Append("Попробуйте переоткрыть форму мониторинга процедур.");
            return exceptionText.ToString();
        }

        /// <summary>
        /// Обработка после завершения таска внешней операции
        /// </summary>
        /// <param name="task">Задача</param>
        private void HandleCompleteTask(Task task)
        {
            // Non-generic form: on success it sends an empty result string.
            string exceptionErrorName = null;
            if (task.IsFaulted)
                exceptionErrorName = task.Exception.InnerException.ToString();

            if (exceptionErrorName != null)
            {
                // The page's fail callback gets the task id and the error text.
                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", task.Id.ToString(), exceptionErrorName);
                _executor.ExecuteVoidScriptAsync(script);
            }
            else
            {
                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", task.Id.ToString(), string.Empty);
                _executor.ExecuteVoidScriptAsync(script);
            }
        }

        /// <summary>
        /// Обработка после завершения таска внешней операции
        /// </summary>
        /// <param name="task">Задача</param>
        private void HandleCompleteTask<T>(Task<T> task)
        {
            // Generic form, used by GetViewContent: on success task.Result, the serialized
            // ProcedureListVM, is sent with the task id.
            string exceptionErrorName = null;
            if (task.IsFaulted)
                exceptionErrorName = task.Exception.InnerException.ToString();

            if (exceptionErrorName != null)
            {
                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.fail", task.Id.ToString(), exceptionErrorName);
                _executor.ExecuteVoidScriptAsync(script);
            }
            else
            {
                var script = JavascriptCodeHelper.GetJavascriptCode("window.externalObj.success", task.Id.ToString(), task.Result);
                _executor.ExecuteVoidScriptAsync(script);
            }
        }
        #endregion
    }
}
