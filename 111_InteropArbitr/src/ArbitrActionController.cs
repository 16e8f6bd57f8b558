/*
 * Drives a browser window through a chain of configured actions. The constructor loads the action
 * list from an embedded XML resource, and OpenFormWithAction opens the form, builds the chain for
 * the chosen action and navigates to its first URL. Each finished page load runs ExecuteJS, which
 * checks the current action's rules, runs its script once and advances the chain when the
 * follow-up rules pass. The controller is also the page's scripting object, so page script can
 * read and write ParamsVault values and stop intervals through the JsCallble methods.
 */
using System;
using System.Linq;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Interop.Arbitr
{
    /// <summary>
    /// Needed for the instance to act as WebBrowser.ObjectForScripting, which exposes its public
    /// members to page script through window.external.
    /// </summary>
    [ComVisible(true)]
	public class ArbitrActionController
	{
        public static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(ArbitrActionController));
        public string ConfigName;
        public ActionList AvailableActions;
        public ActionChain CurrentActionChain;
        /// <summary>
        /// Set by OpenFormWithAction; the handlers below use its browser and info box, so it must
        /// be set before they run.
        /// </summary>
        public FormPostArbitrMessages brwsrForm;
        public bool ShowLogWindow;
        public bool AllowLoging;

        //Поле для конфигурации
        public int СountThenCurIsAuth;
        public int СountThenCurIsAppealSelection;
        public string AssemblyName
        {
            get
            { 
                return "Interop.Arbitr";
            }
        }

        public void InitController()
        {
            // Adds ExecuteJS as a page-load handler of an existing form's browser; without a form
            // it does nothing.
            if (brwsrForm != null)
            {
                brwsrForm.m_browser.DocumentCompleted += ExecuteJS;
            }
        }

        public void InitController(string ConfigName)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ActionList));

            // Reads the embedded resource named ConfigName from this assembly and replaces
            // AvailableActions with the deserialized list.
            AvailableActions = serializer.Deserialize(
                Utils.Instance.GetFStreamFromAssmblyByFName(
                    Assembly.Load(AssemblyName),
                    ConfigName
                    )
                ) as ActionList;
        }

        public string DefaultConfigName
        {
            get
            {
                return "ArbitrActionConfig.xml";
            }
        }

        public ArbitrActionController(string ActionConfig)
        {
            InitController(ActionConfig);
            Utils.Instance.ChangeUserAgent("Mozilla/5.0 (Windows NT 6.3; Trident/7.0; rv:11.0) like Gecko");
        }

        public void DebugLog(string text)
        {
            // Messages are written through log4net only when AllowLoging is true; otherwise they
            // are dropped.
            if (this.AllowLoging)
            {
                _log.Info(text);
            }
        }

        #region c#<->JS
        /// <summary>
        /// Метод вызывается из js. Прекращает указанный интервал
        /// </summary>
        /// <param name="funcName"></param>
        public void JsCallbleStopInterval(string funcName)
        {
            // The interval id is the one JsCallbleSaveIntervalID stored under the same funcName,
            // so both calls must use the same name.
            Utils.Instance.ExecScriptInPage(
                    this.brwsrForm.m_browser.Document, // Текущий браузер
                    Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("Interop.Arbitr"), "StopInterval.js"), // Загружаем скрипт остановки интервала, из ресурса по имени файла
                    "process", new object[]
                    {
                        ParamsVault.Instance.GetParamValueByName(funcName) // Получаем id интервала
                    }
                );
        }

        /// <summary>
        /// Сохраняет id интервала таймера в srorage
        /// </summary>
        /// <param name="id"></param>
        /// <param name="funcName"></param>
        public void JsCallbleSaveIntervalID(string id, string funcName)
        {
            ParamsVault.Instance.AddData(funcName, id);
        }

        /// <summary>
        /// Метод вызывается из js. Возвращает значения по запрошенному ключу
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public object JsCallbleGetParamValueByName(string name)
        {
            try
            {
                object tmp = ParamsVault.Instance.GetParamValueByName(name);

                // A missing value is seeded with 0 in ParamsVault, and the page receives an empty
                // string this time.
                if (tmp != null)
                {
                    return tmp;
                }
                else
                {
                    ParamsVault.Instance.AddData(name, 0);
                    return "";
                }
            }
            catch (Exception e)
            {
                // Any failure is logged at debug level and answered with an empty string, so the
                // exception does not reach the page script.
                _log.DebugFormat("Возникла ошибка при выполнении скрипта. Ошибка: {0}", e);
                return "";
            }
        }

        /// <summary>
        /// Метод вызывается из js. Сохраняет значение по указанному ключу
        /// </summary>
        /// <param name="name"></param>
        /// <param name="value"></param>
        public void JsCallbleSetParamValueByName(string name, object value)
        {
            // Values set here share ParamsVault with the values ExecuteJS passes to process
            // scripts and the values rules read by name.
            ParamsVault.Instance.AddData(name, value);
        }

        public void JsCallblePrintInfoBox(string text)
        {
            // The text stays until the next navigation or page load, since both clear the box.
            this.brwsrForm.m_infoBox.Text = text;
        }

        #endregion

        /// <summary>
        /// The sender is used only as a label in the log. The method moves to the next action
        /// unless the current one is last, in which case LastActionInChainComplete fires. ExecuteJS
        /// calls it only when the next action has a URL, and because it is public on the scripting
        /// object, page script can call it as well.
        /// </summary>
        public void ActnExecComplete(string sender)
        {
            DebugLog("Action " + CurrentActionChain.CurrentAction.SystemName + " exec complte, sedner is " + sender);

            if (!CurrentActionChain.IsLastActionInChain())
            {
                ExecNextAction();
            }
            else
            {
                CurrentActionChain.RaiseChainComplete();
            }
        }

        public void ExecNextAction()
        {
            // Does nothing at the end of the chain. Example: at index 1 of [A,B,S] with S having a
            // URL, the cursor moves to 2, the browser navigates, and S is processed when that page
            // finishes loading.
            Action next = CurrentActionChain.GetNextAction();
            if (next != null)
            {
                if (!String.IsNullOrEmpty(next.UrlForProcess))
                {
                    // The cursor moves before logging and navigating, so both use the new current
                    // action.
                    CurrentActionChain.SetNextAction();
                    DebugLog("Begin execution of " + CurrentActionChain.CurrentAction.SystemName);
                    brwsrForm.m_browser.Navigate(CurrentActionChain.CurrentAction.UrlForProcess);
                }
                else
                {
                    CurrentActionChain.SetNextAction();
                    DebugLog("Begin execution of " + CurrentActionChain.CurrentAction.SystemName);
                    // With no URL, the next action runs on the page that is already loaded, by
                    // calling the load handler directly with null event arguments.
                    this.ExecuteJS(this.brwsrForm.m_browser, null);
                }
            }
        }

        public void ActnStatusChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Handles every completed document and is also called directly by ExecNextAction. Each
        /// action runs in two phases: until its script has run, before-rules gate it; after that,
        /// each load only evaluates after-rules, which decide whether the chain moves on. Failed
        /// rules leave the chain where it is until the next load.
        /// </summary>
        public void ExecuteJS(object sender, System.EventArgs e) 
        {
            brwsrForm.m_infoBox.Text = "";
            System.Windows.Forms.WebBrowser wb = sender as System.Windows.Forms.WebBrowser;
            // Stores the current URL and the browser so that rule parameters flagged IsSingleParam
            // can read them from ParamsVault by these keys.
            ParamsVault.Instance.AddData("BrowserUrl", wb.Url.ToString());
            ParamsVault.Instance.AddData("WebBrowser", wb);

            //исполняем скрипты, апускаемые до основного скрипта дизайна страницы
            bool beforeScriptRulesIsChecked = true;
            if (CurrentActionChain.CurrentAction.rules != null)
            {
                // Before-rules are skipped once the script has run, so a reload caused by that
                // script goes straight to the after-rules.
                if (CurrentActionChain.CurrentAction.rules.Any(c => c.LaunchTime == LaunchMonent.BeforeScriptExecition) && CurrentActionChain.CurrentAction.Status != ActionStatus.ProcessScriptExecComplete)
                {
                    // The flag is cleared first and set back only by passing rules; since Any
                    // found at least one rule, it ends true only when every one of them returned
                    // true.
                    beforeScriptRulesIsChecked = false;
                    var buff = CurrentActionChain.CurrentAction.rules.Where(c => c.LaunchTime == LaunchMonent.BeforeScriptExecition);
                
                    foreach (var rule in buff)
                    {
                        // Convert.ToBoolean turns a null result into false, so a check that yields
                        // nothing counts as failed.
                        bool buf = Convert.ToBoolean(rule.Invoke());
                        if (!buf)
                        {
                            beforeScriptRulesIsChecked = false;
                            break;
                        }
                        beforeScriptRulesIsChecked = buf;
                    }                
                }
            }

            if (!beforeScriptRulesIsChecked)
            {
                DebugLog("BeforeRules check faild");
            }
            else
            {
                DebugLog("BeforeRules check success");
            }

            if (beforeScriptRulesIsChecked)
            {
                // This status guard makes the script run once per action, even when several loads
                // happen before the chain advances.
                if (CurrentActionChain.CurrentAction.Status != ActionStatus.ProcessScriptExecComplete)
                {
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
                    DebugLog("Processing of " + CurrentActionChain.CurrentAction.SystemName);
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");

                    string script;

                    // Without ProcScriptName, the script is chosen by type and the action's
                    // SystemName; otherwise it is chosen by that explicit name.
                    if (String.IsNullOrEmpty(CurrentActionChain.CurrentAction.ProcScriptName))
                        script = ScriptLoader.Instance(AssemblyName).LoadScriptByType(ScriptTypes.ProcessScript, CurrentActionChain.CurrentAction.SystemName);
                    else
                        script = ScriptLoader.Instance(AssemblyName).LoadScriptByName(CurrentActionChain.CurrentAction.ProcScriptName);

                    // First defines the script's functions in the page through execScript, then
                    // calls its process function with the values of ScriptParamsNames; the order
                    // matters because process exists only after the first call.
                    wb.Document.InvokeScript("execScript", new[] { script, "JavaScript" });
                    DebugLog("Execute script of " + CurrentActionChain.CurrentAction.SystemName + " on page " + wb.Url);
                    wb.Document.InvokeScript("process", ParamsVault.Instance.GetParamsValuesByNames(CurrentActionChain.CurrentAction.ScriptParamsNames));

                    // Marks the action as done, so later loads of the same action go straight to
                    // the after-rules.
                    CurrentActionChain.CurrentAction.Status = ActionStatus.ProcessScriptExecComplete;
                }

                //исполняем скрипты, апускаемые после основного скрипта дизайна страницы
                bool afterScriptRulesIsChecked = true;
                // This is reached only after the script has run; with no after-rules the flag
                // stays true and the chain may advance right away.
                if (CurrentActionChain.CurrentAction.rules != null && CurrentActionChain.CurrentAction.rules.Any(c => c.LaunchTime == LaunchMonent.AfterScriptExecution) && CurrentActionChain.CurrentAction.Status == ActionStatus.ProcessScriptExecComplete)
                {
                    var buff = CurrentActionChain.CurrentAction.rules.Where(c => c.LaunchTime == LaunchMonent.AfterScriptExecution);

                    foreach (var rule in buff)
                    {
                        if (!Convert.ToBoolean(rule.Invoke()))
                        {
                            afterScriptRulesIsChecked = false;
                            break;
                        }
                    }
                }

                if (!afterScriptRulesIsChecked)
                {
                    DebugLog("Rules check faild");
                }
                else
                {
                    DebugLog("Rules check success");
                }

                Action next = CurrentActionChain.GetNextAction();
                if (next != null)
                {
                    // The chain advances here only toward an action with a URL; a next action
                    // without one is left for another call to ActnExecComplete.
                    if (afterScriptRulesIsChecked && !String.IsNullOrEmpty(next.UrlForProcess))
                    {
                        ActnExecComplete("WebBrowser");
                    }
                }
                if (afterScriptRulesIsChecked)
                {
                    // For the ArbitrAuth choice, the chain counts as complete whenever its
                    // after-rules pass, wherever the cursor is.
                    if(CurrentActionChain.UserSecelctedAction.SystemName == "ArbitrAuth")
                    {
                        CurrentActionChain.RaiseChainComplete();
                    }
                }
            }
        }

        public FormPostArbitrMessages OpenFormWithAction(string readbleName)
        {
            // The form subscribes ExecuteJS to its browser's DocumentCompleted event, so every
            // page load drives the chain.
            brwsrForm = new FormPostArbitrMessages(ExecuteJS);
            ParamsVault.Instance.AddData("CurrentWebBrowser", brwsrForm.m_browser);
            brwsrForm.m_Controller = this;
            brwsrForm.Closed += this.OnClose;
            CurrentActionChain = new ActionChain(AvailableActions, AvailableActions.GetActionByReadbleName(readbleName));
            // Overrides the form's true setting, so page script errors are shown instead of being
            // silently ignored.
            brwsrForm.m_browser.ScriptErrorsSuppressed = false;
            // Exposes this controller to page script as window.external, which is how scripts
            // reach the JsCallble methods.
            brwsrForm.m_browser.ObjectForScripting = this;
            this.CurrentActionChain.LastActionInChainComplete += this.ActnOneChainComplete;
            brwsrForm.Show();
            // Loads the first action's URL; when that page finishes loading, the first ExecuteJS
            // pass starts.
            brwsrForm.m_browser.Navigate(CurrentActionChain.CurrentAction.UrlForProcess);

            return brwsrForm;
        }

        /// <summary>
        /// Handles LastActionInChainComplete, which RaiseChainComplete fires at the end of the
        /// chain or when an ArbitrAuth check passes.
        /// </summary>
        private void ActnOneChainComplete(object sender, System.EventArgs e)
        {
            // Скрываем блок статистики на странице
            Utils.Instance.ExecScriptInPage(
                brwsrForm.m_browser.Document, // Текущий браузер
                Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("GALRIRIX.WBI.Base"), "HideElByClass.js"), // Загружаем скрипт скрывающий элемент, из ресурса по имени файла
                "HideElByClass", new object[] { ".b-main-stat" }
            );
        }

        public void OnClose(object sender, System.EventArgs e)
        {
            // Runs the embedded logout script, with no arguments, in the page that is still shown
            // when the form closes.
            Utils.Instance.ExecScriptInPage(this.brwsrForm.m_browser.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load(AssemblyName), "Logout.js"), "logout", null);
        }
    }
}
