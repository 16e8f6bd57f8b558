/*
 * Serves as the script object that the page calls through WebView2. Each data or action method
 * starts a Task.Run and returns the task's Id at once as a string. A continuation later calls
 * window.externalObj.success or window.externalObj.fail in the page with that Id, plus the JSON
 * result or the error message. A failure inside a task first shows a warning on the form's UI
 * thread, then rethrows so the continuation reports fail. Settings sent by the page are written
 * into the controller's shared settings, and a copy goes to the tab that sent them.
 */
using GARTARO.MonitoringProcedures.Main.Models;
using GARTARO.MonitoringProcedures.Seed;
using Interop.Datamart;
using Interop.Instruction;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common.CS;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.Main
{
    /// <summary>
    /// Класс, предоставляющий Javascript-коду отображения формы мониторинга процедур необходимую информацию.
    /// </summary>
    [ComVisible(true)]
    public class MonitoringProceduresExternal
    {

        private static ILog _log = LogManager.GetLogger(typeof(MonitoringProceduresExternal));
        private IMonitoringProceduresController _controller;
        private IWebForm _webForm;

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="controller">Контроллер формы мониторинга процедур.</param>
        /// <param name="webForm">Форма мониторинга процедур.</param>
        public MonitoringProceduresExternal(IMonitoringProceduresController controller, IWebForm webForm)
        {
            _controller = controller;
            _webForm = webForm;
        }

        /// <summary>
        /// Builds the page's start-up model from the controller's settings and from the manager and
        /// procedure-type lists loaded through the DAO. The resulting JSON reaches the page through
        /// the success callback.
        /// </summary>
        public string GetViewContent()
        {
            var task = Task.Run(() =>
            {
                try
                {
                    var vm = new MonitoringProceduresVM();
                    // The manager list is shown only for Enterprise, matching the controller, which
                    // fixes the filter for other editions.
                    vm.showManagerList = _controller.Settings.GartaroEdition == GartaroEditions.Enterprise ? true : false;
                    vm.filterByManagerId = _controller.Settings.FilterByManagerId;
                    vm.showProcedures = MapFromProceduresCloseTypes(_controller.Settings.LoadProceduresByClosed);
                    vm.tabsPosition = _controller.Settings.TabsPosition;
                    vm.managers = GetManagers();
                    vm.procedureTypes = GetProcedureTypes();

                    return JsonConvert.SerializeObject(vm);
                }
                catch (Exception)
                {
                    var errorText = GetErrorText("Произошла ошибка при загрузке настроек формы мониторинга процедур.");
                    Action<IWin32Window, string> showWarning = AlertCS.Warning;
                    // Invoke blocks the worker until the warning call returns, so the page's fail
                    // callback arrives after it.
                    _webForm.View.Invoke(showWarning, _webForm.View, errorText.ToString());

                    throw;
                }
            });
            task.ContinueWith(t =>
            {
                HandleCompleteTask(t);
            });
            // The page matches this Id with the later success or fail call.
            return task.Id.ToString();
        }

        /// <summary>
        /// Joins last, first and middle name with spaces and then trims. A null middle name leaves
        /// a trailing space that Trim removes, so "Lastname Firstname " becomes "Lastname
        /// Firstname". A null first name leaves a double space in the middle, which Trim keeps.
        /// </summary>
        private IEnumerable<ManagerInfo> GetManagers()
        {
            var dbManagers = _controller.GetManagers();
            var managers = new List<ManagerInfo>();

            foreach (var dbManager in dbManagers)
            {
                var manager = new ManagerInfo();
                manager.managerId = dbManager.ManagerId;
                manager.name = string.Format("{0} {1} {2}", dbManager.Lastname, dbManager.Firstname, dbManager.Middlename).Trim();
                managers.Add(manager);
            }
            return managers;
        }

        /// <summary>
        /// Copies each procedure type into the page model, so ProcedureTypeId is sent as
        /// procedureId.
        /// </summary>
        private IEnumerable<ProcedureTypeInfo> GetProcedureTypes()
        {
            var dbProceduresTypes = _controller.GetProcedureTypes();
            var proceduresTypes = new List<ProcedureTypeInfo>();

            foreach (var dbprocedure in dbProceduresTypes)
            {
                var procedure = new ProcedureTypeInfo();
                procedure.procedureId = dbprocedure.ProcedureTypeId;
                procedure.name = dbprocedure.Name;
                proceduresTypes.Add(procedure);
            }
            return proceduresTypes;
        }

        /// <summary>
        /// Sends each tab's title, iframe name and HTML URI as JSON. The frameName sent here is the
        /// value that FrameCreated and UpdateSettings later match against IFrameName.
        /// </summary>
        public string GetTabs()
        {
            var task = Task.Run(() =>
            {
                try
                {
                    var tabs = new List<TabVM>();
                    foreach (var tab in _controller.Tabs)
                    {
                        var tabVm = new TabVM();
                        tabVm.title = tab.TabName;
                        tabVm.frameName = tab.IFrameName;
                        tabVm.src = tab.TabHtmlURI.ToString();

                        tabs.Add(tabVm);
                    }

                    return JsonConvert.SerializeObject(tabs);
                }
                catch (Exception ex)
                {
                    var errorText = GetErrorText("Произошла ошибка при загрузке списка вкладок формы мониторинга процедур.");
                    Action<IWin32Window, string> showWarning = AlertCS.Warning;
                    _webForm.View.Invoke(showWarning, _webForm.View, errorText.ToString());

                    _log.Error("Произошла ошибка при загрузке списка вкладок формы мониторинга процедур.", ex);
                    throw;
                }
            });
            task.ContinueWith(t =>
            {
                HandleCompleteTask(t);
            });
            return task.Id.ToString();
        }

        /// <summary>
        /// The controller call runs through Invoke on the UI thread, so the worker waits for it.
        /// Any exception it throws comes back through Invoke into this catch.
        /// </summary>
        public string OpenManagerProcedureListDoc()
        {
            var task = Task.Run(() =>
            {
                try
                {
                    Action openDoc = () => { _controller.OpenManagerProcedureListDoc(); };
                    _webForm.View.Invoke(openDoc);
                }
                catch (Exception)
                {
                    var errorText = GetErrorText("Произошла ошибка при попытке сформировать список процедур в Microsoft Excel.");
                    Action<IWin32Window, string> showWarning = AlertCS.Warning;
                    _webForm.View.Invoke(showWarning, _webForm.View, errorText.ToString());
                    throw;
                }
            });
            task.ContinueWith(t =>
            {
                HandleCompleteTask(t);
            });
            return task.Id.ToString();
        }

        /// <summary>
        /// Follows the same pattern as OpenManagerProcedureListDoc, but for the debtor document.
        /// </summary>
        public string OpenDebtorListDoc()
        {
            var task = Task.Run(() =>
            {
                try
                {
                    Action openDoc = () => { _controller.OpenDebtorListDoc(); };
                    _webForm.View.Invoke(openDoc);
                }
                catch (Exception)
                {
                    var errorText = GetErrorText("Произошла ошибка при попытке сформировать список предприятий в Microsoft Word.");
                    Action<IWin32Window, string> showWarning = AlertCS.Warning;
                    _webForm.View.Invoke(showWarning, _webForm.View, errorText.ToString());
                    throw;
                }
            });
            task.ContinueWith(t =>
            {
                HandleCompleteTask(t);
            });
            return task.Id.ToString();
        }

        /// <summary>
        /// Writes the page's settings into the shared controller settings, then hands a copy to the
        /// tab whose iframe is named frameName. showProcedures is mapped first, so an unknown value
        /// fails before any setting changes. The tab position is both stored and persisted. The
        /// manager filter is taken only under Enterprise, so other editions keep the user's manager
        /// set by the controller. The procedure-type filter is always taken, including null.
        /// </summary>
        public string UpdateSettings(string frameName, string settingsJson)
        {
            var task = Task.Run(() =>
            {
                try
                {
                    // A null settingsJson makes DeserializeObject throw. A null showProcedures
                    // reaches the default branch of the mapping and throws there.
                    var settings = JsonConvert.DeserializeObject<SettingsVM>(settingsJson);
                    _controller.Settings.LoadProceduresByClosed = MapToProceduresCloseTypes(settings.showProcedures);

                    _controller.Settings.TabsPosition = settings.tabsPosition;
                    _controller.UpdateTabsPosition(settings.tabsPosition);

                    if (_controller.Settings.GartaroEdition == GartaroEditions.Enterprise) // Фильтр наиболее актуален только для ЦА.
                    {
                        _controller.Settings.FilterByManagerId = settings.filterManagerId;
                    }

                    _controller.Settings.FilterByProcedureTypeId = settings.filterProcedureTypeId;

                    var tab = _controller.Tabs.FirstOrDefault(t => t.IFrameName == frameName);
                    if (tab != null)
                    {
                        tab.OnUpdateSettings(_controller.Settings.Clone());
                    }
                }
                catch (Exception)
                {
                    var errorText = GetErrorText("Произошла ошибка при попытке обновить настройки мониторинга процедур.");
                    Action<IWin32Window, string> showWarning = AlertCS.Warning;
                    _webForm.View.Invoke(showWarning, _webForm.View, errorText.ToString());
                    throw;
                }
            });
            task.ContinueWith(t =>
            {
                HandleCompleteTask(t);
            });
            return task.Id.ToString();
        }

        public void CloseForm()
        {
            _webForm.View.Close();
        }

        /// <summary>
        /// Runs synchronously rather than as a task. If the URL fails to start, the error is logged
        /// and the warning is posted with BeginInvoke, so the script call returns at once.
        /// </summary>
        public void OpenInstruction()
        {
            string url = InstructionUrlHelper.GetUrl(InstructionUrlIds.MonitoringProcedures);
            try
            {
                Process.Start(url);
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Мониторинг процедур - Произошла ошибка при открытии инструкции. Ошибка: {0}", ex.Message);
                Action<IWin32Window, string> showError = AlertCS.Warning;
                _webForm.View.BeginInvoke(showError, _webForm.View, "Произошла ошибка при открытии инструкции. Причина: \"" + ex.Message + ".\"");
            }
        }

        /// <summary>
        ///  Статистика нажатия RadioButton
        /// </summary>
        public void OnCheckFilterRadioButton()
        {
            DMStatisticSender.Instance.SendStatistic("", "", "", DMStatisticSections.MonitoringProceduresRadioButtonChecked);
        }

        /// <summary>
        /// Статистика изменения выбранного значения в select2
        /// </summary>
        public void OnChangeValueFilterSelect2()
        {
            DMStatisticSender.Instance.SendStatistic("", "", "", DMStatisticSections.MonitoringProceduresOpenAnySelect2);
        }

        /// <summary>
        /// Appends a blank line and a hint to reopen the form after the given message.
        /// </summary>
        private string GetErrorText(string errorText)
        {
            var sb = new System.Text.StringBuilder();
            sb.AppendLine(errorText);
            sb.AppendLine();
            sb.Append("Попробуйте переоткрыть форму мониторинга процедур.");
            return sb.ToString();
        }

        /// <summary>
        /// Reports a finished action without a result. A faulted task sends fail with its Id and
        /// the first inner exception's message, and the full text in error only selects the branch.
        /// Otherwise it sends success with an empty result. InvokeScript moves the call to the UI
        /// thread.
        /// </summary>
        private void HandleCompleteTask(Task task)
        {
            string error = null;
            if (task.IsFaulted)
                error = task.Exception.InnerException.ToString();

            if (error != null)
                _webForm.InvokeScript("window.externalObj.fail", task.Id.ToString(), task.Exception.InnerException.Message);
            else
                _webForm.InvokeScript("window.externalObj.success", task.Id.ToString(), string.Empty);
        }

        /// <summary>
        /// Used for the Task&lt;string&gt; continuations, because overload resolution prefers this
        /// more specific signature. On success it sends the task's JSON result to the page.
        /// </summary>
        private void HandleCompleteTask<T>(Task<T> task)
        {
            string error = null;
            if (task.IsFaulted)
                error = task.Exception.InnerException.ToString();

            if (error != null)
                _webForm.InvokeScript("window.externalObj.fail", task.Id.ToString(), task.Exception.InnerException.Message);
            else
                _webForm.InvokeScript("window.externalObj.success", task.Id.ToString(), task.Result);
        }

        /// <summary>
        /// Maps the page's strings to the enum; for example, "onlyOpen" becomes OnlyOpen. Any other
        /// value, including null, throws NotSupportedException, which faults UpdateSettings.
        /// </summary>
        private ProceduresCloseTypes MapToProceduresCloseTypes(string value)
        {
            switch (value)
            {
                case SettingsVM.ALL:
                    return ProceduresCloseTypes.All;
                case SettingsVM.ONLY_OPEN:
                    return ProceduresCloseTypes.OnlyOpen;
                case SettingsVM.ONLY_CLOSED:
                    return ProceduresCloseTypes.OnlyClosed;
                default:
                    throw new NotSupportedException("Данное значение не поддерживается - " + value + ".");
            }
        }

        /// <summary>
        /// Does the reverse of MapToProceduresCloseTypes. An undefined enum value throws with its
        /// numeric value in the message, which faults GetViewContent.
        /// </summary>
        private string MapFromProceduresCloseTypes(ProceduresCloseTypes value)
        {
            switch (value)
            {
                case ProceduresCloseTypes.All:
                    return SettingsVM.ALL;
                case ProceduresCloseTypes.OnlyOpen:
                    return SettingsVM.ONLY_OPEN;
                case ProceduresCloseTypes.OnlyClosed:
                    return SettingsVM.ONLY_CLOSED;
                default:
                    throw new NotSupportedException(string.Format("Данное значение не поддерживается - {0}.", (short)value));
            }
        }
    }
}
