/*
 * Runs a configured chain of browser actions. An ActionList is deserialized from an XML resource,
 * and an ActionChain is built from the chosen action plus the actions it names to connect. The
 * form's WebBrowser is then sent to the first action's URL. On each DocumentCompleted, ExecuteJS
 * checks the action's BeforeScriptExecition rules, injects and calls its "process" script with
 * values from ParamsVault, marks the action done, checks its AfterScriptExecution rules and may
 * advance the chain. Rules call named delegates from the ActionRulesFuncs registry. Page script
 * reaches the controller through ObjectForScripting and shares values with the rules via
 * ParamsVault.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Runtime.InteropServices;
using System.Reflection;

namespace Interop.Arbitr
{
	/// <summary>
	/// One step of a chain, filled from the XML config: where to navigate, which script to run,
	/// which parameters it takes and which rules gate it.
	/// </summary>
	public sealed class Action
	{
        private ActionStatus _status;
		public string SystemName;

		public string ReadbleName;

		public string ProcScriptName;

		public bool VisibleAction;

		public string[] ActionSysNamesToConnect;

		public string[] ScriptParamsNames;

        /// <summary>
        /// The setter raises ActionStatusChanged with null sender and args on every assignment,
        /// even when the value is unchanged.
        /// </summary>
        public ActionStatus Status
        {
            get { return _status; }
            set
            {
                _status = value;
                this.ActionStatusChanged?.Invoke(null, null);
            }
        }

        public event EventHandler ActionStatusChanged;

		public string UrlForProcess;

        public string CheckUrl;

		public bool WillNavigateAfterProcess;

		public string[] Behavior;

		public int pageLoadCount;

		/// <summary>
		/// ExecuteJS splits these by LaunchTime into checks run before the process script and
		/// checks run after it.
		/// </summary>
		public ActionRule[] rules;

        private Action()
        {
        }

		/// <summary>
		/// True only when every parameter named in ScriptParamsNames has a non-null value in
		/// ParamsVault. All over an empty sequence yields true.
		/// </summary>
		public bool CheckParams() => ParamsVault.Instance.GetParamsByNames(this.ScriptParamsNames)
            .All(b => b.value != null);
    }

    /// <summary>
    /// Connected actions come first in their listed order and the user-selected action comes last.
    /// CurrentActionIndexInChain and CurrentAction move together through SetNextAction.
    /// </summary>
    public sealed class ActionChain : ActionList
    {
        public event EventHandler LastActionInChainComplete;

        public int CurrentActionIndexInChain;

        public Action UserSecelctedAction;

        public Action CurrentAction;

        /// <summary>
        /// Statuses are reset first because ExecuteJS skips the script of any action already marked
        /// ProcessScriptExecComplete. Example: selected "Post" with ActionSysNamesToConnect
        /// ["Login","Search"] gives [Login, Search, Post], and CurrentAction is Login.
        /// </summary>
        public ActionChain(ActionList avlblActions, Action aAction)
        {
            avlblActions.RldAсtionStatus();
            if (avlblActions != null && aAction != null)
            {
                if (aAction.ActionSysNamesToConnect != null)
                {
                    foreach (string text in aAction.ActionSysNamesToConnect)
                    {
                        this.Add(avlblActions.GetActionBySystemName(text));
                    }
                }
            }

            Add(aAction);
            CurrentAction = this[0];
            UserSecelctedAction = aAction;
            CurrentActionIndexInChain = 0;
        }

        /// <summary>
        /// Peeks without moving the index. With Count 3 and index 2, 3 &lt; 3 fails, so it returns
        /// null.
        /// </summary>
        public Action GetNextAction()
        {
            if (CurrentActionIndexInChain + 1 < base.Count)
            {
                return base[CurrentActionIndexInChain + 1];
            }
            return null;
        }
        public bool IsLastActionInChain()
        {
            if (this.CurrentActionIndexInChain == base.Count - 1)
            {
                return true;
            }
            return false;
        }

        public void RaiseChainComplete() => this.LastActionInChainComplete?.Invoke(null, null);

        /// <summary>
        /// Does nothing at the last element, so the index never passes Count - 1.
        /// </summary>
        public void SetNextAction()
        {
            if (!this.IsLastActionInChain())
            {
                this.CurrentActionIndexInChain++;
                this.CurrentAction = base[this.CurrentActionIndexInChain];
            }
        }

        /// <summary>
        /// Returns null at index 0. Like GetNextAction, it leaves the index unchanged.
        /// </summary>
        public Action GetPrevAction()
        {
            if (this.CurrentActionIndexInChain - 1 != -1)
            {
                return base[this.CurrentActionIndexInChain - 1];
            }
            return null;
        }
    }

    /// <summary>
    /// Root type of the XML config. Both lookups return the first match or null.
    /// </summary>
    public class ActionList : List<Action>
    {
        public Action GetActionByReadbleName(string name)
        {
            if (this.Any((Action b) => b.ReadbleName == name))
            {
                return this.First((Action b) => b.ReadbleName == name);
            }
            return null;
        }

        public Action GetActionBySystemName(string name)
        {
            if (this.Any((Action b) => b.SystemName == name))
            {
                return this.First((Action b) => b.SystemName == name);
            }
            return null;
        }

        /// <summary>
        /// Only actions marked VisibleAction are included, in list order.
        /// </summary>
        public string[] GetReadbleNames() => (from b in this
            where b.VisibleAction
            select b.ReadbleName).ToArray<string>();

        public void RldAсtionStatus()
        {
            foreach (Action action in this)
            {
                action.Status = ActionStatus.NonExecuted;
            }
        }
    }

    public sealed class ActionRule
    {
        public ActionRuleParam[] RuleParams;

        public string Name;

        public LaunchMonent LaunchTime;

        public LaunchCount LaunchCount;

        public RuleState State;

        /// <summary>
        /// First refreshes each IsSingleParam parameter from ParamsVault by its Key. It then looks
        /// up the delegate registered under Name and calls it with the parameter values in array
        /// order, so their count, order and types must match that delegate's signature. ExecuteJS
        /// stores "WebBrowser" and "BrowserUrl" in ParamsVault beforehand, so a single param keyed
        /// "WebBrowser" receives the current browser.
        /// </summary>
        public object Invoke()
        {
            foreach (ActionRuleParam actionRuleParam in this.RuleParams)
            {
                if (actionRuleParam.IsSingleParam)
                {
                    actionRuleParam.value = ParamsVault.Instance.GetParamByName(actionRuleParam.Key).value;
                }
            }
            Delegate @delegate = ActionRulesFuncs.Instance.GetParamByName(this.Name).value as Delegate;
            return @delegate.DynamicInvoke(this.RuleParams.Select(b => b.value).ToArray<object>());
        }
    }

    public sealed class ActionRuleParam : NamedParam
    {
        /// <summary>
        /// When false, the value read from the config is passed unchanged.
        /// </summary>
        public bool IsSingleParam;
    }

    /// <summary>
    /// Registry of rule functions, looked up by the Name of an ActionRule.
    /// </summary>
    public class ActionRulesFuncs : NamedParamList
    {
        private static ActionRulesFuncs instance;

        /// <summary>
        /// Builds the registry on first use. The constructor stores itself in the static field, so
        /// later reads return that same object.
        /// </summary>
        public static ActionRulesFuncs Instance
        {
            get
            {
                ActionRulesFuncs actionRulesFuncs;
                if ((actionRulesFuncs = ActionRulesFuncs.instance) == null)
                {
                    actionRulesFuncs = new ActionRulesFuncs();
                }
                return actionRulesFuncs;
            }
        }

        private ActionRulesFuncs()
        {
            ActionRulesFuncs.instance = this;
            // Loads CheckExistID.js from the Interop.Arbitr assembly and calls its "check"
            // function in the current page with the given id. The script's result is returned as
            // is.
            base.Add(new NamedParam("CheckExistID", (Func<WebBrowser, string, object>)delegate (WebBrowser e, string f)
            {
                Utils instance = Utils.Instance;
                HtmlDocument document = e.Document;
                Assembly assemblyFromName = Assembly.Load("Interop.Arbitr");
                string text = Utils.Instance.LoadFileFromAssmblyByFName(assemblyFromName, "CheckExistID.js");
                string text2 = "check";
                string[] array = new string[]
                {
                        f
                };
                return instance.ExecScriptInPage(document, text, text2, array);
            }));
            base.Add(new NamedParam("CheckExistElByClass", (Func<WebBrowser, string, object>)delegate (WebBrowser e, string f)
            {
                Utils instance = Utils.Instance;
                HtmlDocument document = e.Document;
                Assembly assemblyFromName = Assembly.Load("Interop.Arbitr");
                string text = Utils.Instance.LoadFileFromAssmblyByFName(assemblyFromName, "CheckExistClass.js");
                string text2 = "check";
                string[] array = new string[]
                {
                        f
                };
                return instance.ExecScriptInPage(document, text, text2, array);
            }));
            // The delegate types fix the expected RuleParams. CheckLoadsCount needs two strings,
            // CheckHtmlInAtrByClassName needs a browser and two strings.
            base.Add(new NamedParam("CheckLoadsCount", (Func<string, string, bool>)((string a, string b) => ActionRulesFuncs.LoadCountCheck(a, b))));
            base.Add(new NamedParam("CheckHtmlInAtrByClassName", (Func<WebBrowser, string, string, object>)((WebBrowser a, string className, string innerHTML) => ActionRulesFuncs.CheckHtmlInAtrByClassName(a, className, innerHTML))));
            // Exact, case-sensitive comparison of the two strings.
            base.Add(new NamedParam("CheckUrl", (Func<string, string, object>)((string aActionUrl, string url) => string.Equals(aActionUrl, url))));
        }

        public static object CheckHtmlInAtrByClassName(WebBrowser brsr, string className, string innerHTML)
        {
            Utils instance = Utils.Instance;
            HtmlDocument document = brsr.Document;
            Assembly assemblyFromName = Assembly.Load("Interop.Arbitr");
            string text = Utils.Instance.LoadFileFromAssmblyByFName(assemblyFromName, "CheckHtmlInAtrByClassName.js");
            string text2 = "checkHTML";
            string[] array = new string[]
            {
                    className,
                    innerHTML
            };
            object obj = instance.ExecScriptInPage(document, text, text2, array);
            // A null script result becomes false.
            return obj ?? false;
        }

        /// <summary>
        /// Counts calls per sender under a key built by GetFuncParamName and returns true when this
        /// call's count equals countShoud. Trace with "3": the first call stores 1 and gives num 1,
        /// so false. The second reads 1, gives 2, stores 2, false. The third reads 2, gives 3,
        /// true, and leaves 2 stored, so every later call also yields true. Convert.ToInt32 throws
        /// for non-numeric countShoud.
        /// </summary>
        public static bool LoadCountCheck(string countShoud, string sender)
        {
            string funcParamName = Utils.Instance.GetFuncParamName(sender, "CheckLoadsCount", "LoadCount");
            int num = 0;
            if (ParamsVault.Instance.CheckExistParam(funcParamName))
            {
                num = (int)ParamsVault.Instance.GetParamValueByName(funcParamName);
            }
            else
            {
                ParamsVault.Instance.AddData(funcParamName, 1);
            }
            num++;
            bool result;
            if (Convert.ToInt32(countShoud) == num)
            {
                result = true;
            }
            else
            {
                ParamsVault.Instance.GetParamByName(funcParamName).value = num;
                result = false;
            }
            return result;
        }
    }

    /// <summary>
    /// ComVisible is needed for OpenFormWithAction to hand this object to the WebBrowser as
    /// ObjectForScripting. That is how page script reaches the JsCallble methods.
    /// </summary>
    [ComVisible(true)]
    public class ArbitrActionController
    {
        public string ConfigName;

        public ActionList AvailableActions;

        public ActionChain CurrentActionChain;


        public string AssemblyName
        {
            get
            {
                return "Interop.Arbitr";
            }
        }

        /// <summary>
        /// Hooks ExecuteJS only when a form already exists.
        /// </summary>
        public void InitController()
        {
            if (brwsrForm != null)
            {
                brwsrForm.m_browser.DocumentCompleted += new WebBrowserDocumentCompletedEventHandler(this.ExecuteJS);
            }
        }

        /// <summary>
        /// Replaces AvailableActions with the list deserialized from the embedded resource
        /// ConfigName in the AssemblyName assembly.
        /// </summary>
        public void InitController(string ConfigName)
        {
            AvailableActions =  ((new XmlSerializer(typeof(ActionList))).Deserialize(Utils.Instance.GetFStreamFromAssmblyByFName(Assembly.Load(AssemblyName), ConfigName)) as ActionList);
        }


        public string DefaultConfigName
        {
            get
            {
                return "ArbitrActionConfig.xml";
            }
        }

        public FormPostArbitrMessages brwsrForm;

        public bool ShowLogWindow = false;
        public bool AllowLoging = false;

        public int СountThenCurIsAuth;

        public int СountThenCurIsAppealSelection;

		public static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(ArbitrActionController));

		public ArbitrActionController(string ActionConfig)
        {
            InitController(ActionConfig);
            Utils.Instance.ChangeUserAgent("Mozilla/5.0 (Windows NT 6.3; Trident/7.0; rv:11.0) like Gecko");
        }
        public void DebugLog(string text)
        {
            if (AllowLoging)
            {
				_log.Info(text);
            }
        }

        /// <summary>
        /// Takes the id saved under funcName by JsCallbleSaveIntervalID and passes it to the
        /// "process" function of StopInterval.js.
        /// </summary>
        public void JsCallbleStopInterval(string funcName)
        {
            Utils.Instance.ExecScriptInPage(brwsrForm.m_browser.Document,
                Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("Interop.Arbitr"), "StopInterval.js"), "process", new object[] { ParamsVault.Instance.GetParamValueByName(funcName) });
        }

        public void JsCallbleSaveIntervalID(string id,string funcName)
        {
            ParamsVault.Instance.AddData(funcName, id);
        }

        /// <summary>
        /// A missing or null value stores 0 and returns "", so the next call for that name returns
        /// 0. Any exception is logged and also yields "".
        /// </summary>
        public object JsCallbleGetParamValueByName(string name)
        {
            try
            {
                object paramValueByName = ParamsVault.Instance.GetParamValueByName(name);
                if (paramValueByName != null)
                {
                    return paramValueByName;
                }
                ParamsVault.Instance.AddData(name, 0);
                return "";
            }
            catch (Exception ex)
            {
				_log.DebugFormat("Возникла ошибка при выполнении скрипта. Ошибка: {0}",ex);
                return "";
            }
        }

        public void JsCallbleSetParamValueByName(string name, object value)
        {
            ParamsVault.Instance.AddData(name, value);
        }

        public void JsCallblePrintInfoBox(string text)
        {
            brwsrForm.m_infoBox.Text = text;
        }

        /// <summary>
        /// ExecuteJS calls this with "WebBrowser", and other callers may pass their own sender. It
        /// either advances, or at the last action raises LastActionInChainComplete, which runs
        /// hideElement.
        /// </summary>
        public void ActnExecComplete(string sender)
        {
            DebugLog("Action " + CurrentActionChain.CurrentAction.SystemName + " exec complte, sedner is " + sender);
            if (!this.CurrentActionChain.IsLastActionInChain())
            {
                ExecNextAction();
            }
            else
            {
                CurrentActionChain.RaiseChainComplete();
            }
        }

		/// <summary>
		/// If the next action has a URL, the chain advances and navigates, and that page's
		/// DocumentCompleted runs ExecuteJS. Otherwise the chain advances and ExecuteJS runs at
		/// once on the current page with null args. At the end of the chain nothing happens.
		/// </summary>
		public void ExecNextAction()
		{
			Action nextAction = this.CurrentActionChain.GetNextAction();
			if (nextAction != null)
			{
				bool flag = !string.IsNullOrEmpty(nextAction.UrlForProcess);
				if (flag)
				{
					this.CurrentActionChain.SetNextAction();
					this.DebugLog("Begin execution of " + this.CurrentActionChain.CurrentAction.SystemName);
					this.brwsrForm.m_browser.Navigate(this.CurrentActionChain.CurrentAction.UrlForProcess);
				}
				else
				{
					this.CurrentActionChain.SetNextAction();
					this.DebugLog("Begin execution of " + this.CurrentActionChain.CurrentAction.SystemName);
					this.ExecuteJS(this.brwsrForm.m_browser, null);
				}
			}
		}

        public void ActnStatusChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Runs on every page load. sender must be the WebBrowser, because the browser and its URL
        /// are stored in ParamsVault for rules to read.
        /// </summary>
        public void ExecuteJS(object sender, EventArgs e)
        {
            brwsrForm.m_infoBox.Text = "";
            WebBrowser brsr = sender as WebBrowser;

            ParamsVault.Instance.AddData("BrowserUrl", brsr.Url.ToString());
			ParamsVault.Instance.AddData("WebBrowser", brsr);
			bool flag = true;
            // Before-rules are checked only while the action's script has not run. The first false
            // result blocks the script and the after-rules for this load.
            if (CurrentActionChain.CurrentAction.rules != null)
            {
                if (CurrentActionChain.CurrentAction.rules.Any(c => c.LaunchTime == LaunchMonent.BeforeScriptExecition))
                {
                    if (CurrentActionChain.CurrentAction.Status != ActionStatus.ProcessScriptExecComplete)
                    {
                        flag = false;
                        foreach (ActionRule item in this.CurrentActionChain.CurrentAction.rules.Where(c => c.LaunchTime == LaunchMonent.BeforeScriptExecition))
                        {
                            bool  flag2 = Convert.ToBoolean(item.Invoke());
                            if (!flag2)
                            {
                                flag = false;
                                break;
                            }
                            flag = flag2;
                        }
                    }
                }
                
            }
            if (!flag)
            {
                DebugLog("BeforeRules check faild");
            }
            else
            {
                DebugLog("BeforeRules check success");
            }
            if (flag)
            {
                // Once the status is ProcessScriptExecComplete, later loads of the same action
                // skip straight to the after-rules.
                if (CurrentActionChain.CurrentAction.Status != ActionStatus.ProcessScriptExecComplete)
                {
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
                    DebugLog("Processing of " + this.CurrentActionChain.CurrentAction.SystemName);
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
                    DebugLog("--------------------------------------------------------");
					string script;
					// An explicit ProcScriptName wins. Otherwise the process script is chosen by
					// the action's SystemName.
					bool flag3 = string.IsNullOrEmpty(this.CurrentActionChain.CurrentAction.ProcScriptName);
					if (flag3)
					{
						script = ScriptLoader.Instance(AssemblyName).LoadScriptByType(ScriptTypes.ProcessScript, this.CurrentActionChain.CurrentAction.SystemName);
					}
					else
					{
						script = ScriptLoader.Instance(AssemblyName).LoadScriptByName(this.CurrentActionChain.CurrentAction.ProcScriptName);
					}
					// execScript defines the script's functions in the page, and "process" is then
					// called with values in ScriptParamsNames order.
					brsr.Document.InvokeScript("execScript", new object[]
					{
						script,
						"JavaScript"
					});
					DebugLog(string.Concat(new string[]
					{
						"Execute script of ",
						CurrentActionChain.CurrentAction.SystemName,
						" on page ",
						brsr.Url?.ToString()
					}));
					brsr.Document.InvokeScript("process", ParamsVault.Instance.GetParamsValuesByNames(this.CurrentActionChain.CurrentAction.ScriptParamsNames));
					this.CurrentActionChain.CurrentAction.Status = ActionStatus.ProcessScriptExecComplete;
				}
                // Stays true when there are no after-rules. Any rule returning false makes it
                // false.
                bool flag2 = true;
                if (CurrentActionChain.CurrentAction.rules != null && CurrentActionChain.CurrentAction.rules.Any(c => c.LaunchTime == LaunchMonent.AfterScriptExecution))
                {
                    if (CurrentActionChain.CurrentAction.Status == ActionStatus.ProcessScriptExecComplete)
                    {
                        foreach (ActionRule item in this.CurrentActionChain.CurrentAction.rules.Where(c => c.LaunchTime == LaunchMonent.AfterScriptExecution))
                        {
                            bool PresentationPostProceessCheck = Convert.ToBoolean(item.Invoke());
                            if (PresentationPostProceessCheck == false)
                            {
                                flag2 = false;
                                break;
                            }
                        }
                    }
                }
                if (!flag2)
                {
                    DebugLog("Rules check faild");
                }
                else
                {
                    DebugLog("Rules check success");
                }
                Action nextAction = this.CurrentActionChain.GetNextAction();
                // The chain advances automatically only when the after-rules pass and the next
                // action has its own URL. Otherwise advancing waits for another ActnExecComplete
                // call.
                if (nextAction != null && flag2 && !string.IsNullOrEmpty(nextAction.UrlForProcess))
                {
                    ActnExecComplete("WebBrowser");
                }
                // With "ArbitrAuth" selected, every load that passes the after-rules raises chain
                // completion.
                if (flag2 && CurrentActionChain.UserSecelctedAction.SystemName == "ArbitrAuth")
                {
                    CurrentActionChain.RaiseChainComplete();
                }
            }
        }
        /// <summary>
        /// The chain and ObjectForScripting are set before Navigate because ExecuteJS reads
        /// CurrentActionChain on the first DocumentCompleted. Script errors are shown here,
        /// overriding the form's own suppression.
        /// </summary>
        public FormPostArbitrMessages OpenFormWithAction(string readbleName)
        {
            brwsrForm = new FormPostArbitrMessages(this.ExecuteJS);
            ParamsVault.Instance.AddData("CurrentWebBrowser", brwsrForm.m_browser);
            brwsrForm.m_Controller = this;
            brwsrForm.Closed += new EventHandler(this.OnClose);
            CurrentActionChain = new ActionChain(AvailableActions, AvailableActions.GetActionByReadbleName(readbleName));
            brwsrForm.m_browser.ScriptErrorsSuppressed = false;
            brwsrForm.m_browser.ObjectForScripting = this;
            CurrentActionChain.LastActionInChainComplete += new EventHandler(this.hideElement);
			brwsrForm.Show();
            brwsrForm.m_browser.Navigate(CurrentActionChain.CurrentAction.UrlForProcess);

            return brwsrForm;
        }
        /// <summary>
        /// Runs the "logout" function of Logout.js in the page still loaded when the form closes.
        /// </summary>
        public void OnClose(object sender, EventArgs e)
        {
            Utils.Instance.ExecScriptInPage(brwsrForm.m_browser.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load(this.AssemblyName), "Logout.js"), "logout", null);
        }

		/// <summary>
		/// On chain completion, runs HideElByClass from the GALRIRIX.WBI.Base assembly on
		/// ".b-main-stat".
		/// </summary>
		private void hideElement(object sender, EventArgs e)
		{
			Utils.Instance.ExecScriptInPage(brwsrForm.m_browser.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("GALRIRIX.WBI.Base"), "HideElByClass.js"), "HideElByClass", new string[]
			{
				".b-main-stat"
			});
		}
    }
}
