/*
 * Runs a chain of scripted steps in an embedded browser, one page load at a time. Each navigation
 * goes to DispatchActionAsync with the action controller, which picks a handler for the chain's
 * current action by its system name or the URL path. Handlers compare the loaded URL with the
 * action's check URL and run its process script through the ProcessScriptExecuting event. They
 * move the action's status from NonExecuted through ProcessScriptExecution and
 * CheckScriptExecutionAfterProcess to ActionExecuted, or to ActionError. The chain state lives in
 * the controller's CurrentActionChain and carries over between navigations, while navigation
 * requests and info text go out only as events.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading.Tasks;

using Interop.Elrolor;

namespace Answers
{
    internal class EfrsbBrowserController
    {
        internal GARTARO.WebView2Adapter.UCWebView2Container WebView;
        /// <summary>
        /// One logger is shared by all instances; it records failed dispatches and URLs that
        /// contain "error".
        /// </summary>
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(EfrsbBrowserController));

        internal event UrlNavigatingHandler BrowserNavigating;
        internal event InfoTextHandler InfoTextChanged;
        internal event ScriptExecutingHandler ProcessScriptExecuting;

        /// <summary>
        /// Both raisers do nothing when no handler is attached.
        /// </summary>
        internal void RaiseBrowserNavigating(string message) { if (BrowserNavigating != null) BrowserNavigating(message); }
        internal void RaiseInfoTextChanged(string infoText) { if (InfoTextChanged != null) InfoTextChanged(infoText); }
        /// <summary>
        /// Every caller awaits this result, so a ProcessScriptExecuting subscriber must be attached
        /// before dispatching; its task should end true when the script succeeded.
        /// </summary>
        internal Task<bool> InvokeProcessScript(string code, object[] parameters) { if (ProcessScriptExecuting != null) return ProcessScriptExecuting(code, parameters); else return null; }

        internal delegate void UrlNavigatingHandler(string url);
        internal delegate Task<bool> ScriptExecutingHandler(String code, object[] parameters);
        internal delegate void InfoTextHandler(string text);

        /// <summary>
        /// Being async void, the caller cannot await it, so every exception is caught and logged
        /// here. The loop repeats while a handler has moved the chain on, so one navigation can
        /// drive several actions. For example, when login completes on the next action's URL, that
        /// action becomes current and its handler runs on the same URL.
        /// </summary>
        internal virtual async void DispatchActionAsync(string URL, ElrolorActionController ActionBinding)
        {
            try
            {
                // A relative or malformed URL throws here, and the catch only logs it, so no
                // handler runs.
                var targetUrl = new Uri(URL);
                ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
                ElrolorAction currentAction = actionContainer.CurrentAction;

                do
                {
                    // On later passes this picks up the action that the previous pass advanced to.
                    if (currentAction != actionContainer.CurrentAction)
                        currentAction = actionContainer.CurrentAction;

                    // The check ignores case and matches anywhere in the URL. The action becomes
                    // ActionError, and the next branch then skips it on every later navigation.
                    // The chain does not advance, so the loop ends after this pass.
                    if (URL.ToLower().Contains("error"))
                    {
                        currentAction.Status = ElrolorActionStatus.ActionError;

                        StringBuilder sb = new StringBuilder();
                        sb.Append("Произошла ошибка при попытке заполнить сообщение ЕФРСБ.");
                        sb.AppendFormat(" Ссылка: {0}", URL);
                        sb.AppendFormat(", Этап на котором произошла ошибка: {0}", currentAction?.SystemName);
                        sb.AppendFormat(", Конечный этап: {0}", actionContainer?.UserSelectedAction?.SystemName);
                        sb.Append(".");

                        log.Error(sb.ToString());

                        RaiseBrowserNavigating(ActionBinding.HostName);
                    }
                    else if (currentAction.Status != ElrolorActionStatus.ActionError)
                    {
                        // Order matters: the system-name checks come first, and then the
                        // CreateMessage path check catches any other action on that page. A
                        // FinalReportNew action loaded on CreateMessage.aspx therefore goes to
                        // HandleCreateMessageAsync.
                        if (currentAction.SystemName == "LoginNew")
                            await HandleLoginAsync(targetUrl, ActionBinding);
                        else if (IsMessageTypeAction(currentAction))
                            await HandleMessageTypeAsync(targetUrl, ActionBinding);
                        else if(currentAction.SystemName == "FillManagerInfoOnEFRSBNew")
                            await RunActionScriptAsync(ActionBinding);
                        else if (targetUrl.LocalPath.Equals("/BACKOFFICE/ArbitrManager/CreateMessage.aspx", StringComparison.OrdinalIgnoreCase))
                            await HandleCreateMessageAsync(targetUrl, ActionBinding);
                        else if (currentAction.SystemName == "FinalReportNew")
                            await HandleFinalReportAsync(targetUrl, ActionBinding);
                        else
                            await HandleChainNavigationAsync(targetUrl, ActionBinding);
                    }
                }
                while (currentAction != actionContainer.CurrentAction);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }

        /// <summary>
        /// The script runs only from NonExecuted, and the chain advances only once the action has
        /// been executed.
        /// </summary>
        internal async Task RunActionScriptAsync(ElrolorActionController ActionBinding)
        {        
            if (ActionBinding.CurrentActionChain.CurrentAction.Status == ElrolorActionStatus.NonExecuted)
                await ProcessScript(ActionBinding);

            // This runs after the script within the same call, so a script that succeeded here
            // advances at once; ActionError leaves the chain where it is.
            if (ActionBinding.CurrentActionChain.CurrentAction.Status == ElrolorActionStatus.ActionExecuted)
                ProcessSuccess(ActionBinding);
        }

        /// <summary>
        /// The chain advances only when a next action exists, so on the last action it stays put
        /// and the dispatch loop stops.
        /// </summary>
        private void ProcessSuccess(ElrolorActionController ActionBinding)
        {
            if (ActionBinding.CurrentActionChain.GetNextAction() != null)
                ActionBinding.CurrentActionChain.SetNextAction();

            RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
        }

        /// <summary>
        /// The status is set before awaiting the script, so a navigation that arrives meanwhile no
        /// longer sees NonExecuted and does not start the script a second time.
        /// </summary>
        private async Task ProcessScript(ElrolorActionController ActionBinding, ScriptTypes ST = ScriptTypes.ProcessScript)
        {
            ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
            ElrolorAction currentAction = actionContainer.CurrentAction;

            currentAction.Status = ElrolorActionStatus.ProcessScriptExecution;
            string Script = currentAction.LoadScriptByType(ST);
            string[] parameters = actionContainer.GetCurActionParams(ActionBinding.ParamsVault);

            if (await InvokeProcessScript(Script, parameters))
                currentAction.Status = ElrolorActionStatus.ActionExecuted;
            else
                currentAction.Status = ElrolorActionStatus.ActionError;
        }

        /// <summary>
        /// Login takes three stages. It runs the script on the exact check URL, then on the
        /// messages list it requests navigation to the next action's URL, and it completes once
        /// that URL loads. Being redirected back to the login page with a return URL resets the
        /// action so that the script runs again.
        /// </summary>
        private async Task HandleLoginAsync(Uri url, ElrolorActionController ActionBinding)
        {
            ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
            ElrolorAction currentAction = actionContainer.CurrentAction;

            // The URI must match exactly, unlike the substring matching in the other handlers, so
            // a different query string or letter case does not start the script.
            if (url.AbsoluteUri == GetCheckUrl(currentAction) && currentAction.Status == ElrolorActionStatus.NonExecuted)
            {
                currentAction.Status = ElrolorActionStatus.ProcessScriptExecution;
                string script = currentAction.LoadScriptByType(ScriptTypes.ProcessScript);
                string[] parameters = actionContainer.GetCurActionParams(ActionBinding.ParamsVault);

                // A false result leaves the status at ProcessScriptExecution; only the return-URL
                // case below resets it.
                if (await InvokeProcessScript(script, parameters))
                    currentAction.Status = ElrolorActionStatus.CheckScriptExecutionAfterProcess;
            }
            else
            {
                // This path comparison is case-sensitive.
                if (url.LocalPath == "/BackOffice/ArbitrManager/MessagesList.aspx" && currentAction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
                {
                    // This is null when there is no next action, and then no navigation is
                    // requested.
                    var url_second = GetCheckUrl(actionContainer.GetNextAction());

                    if (!string.IsNullOrEmpty(url_second))
                        RaiseBrowserNavigating(url_second);
                }
                else if (url.AbsoluteUri == GetCheckUrl(actionContainer.GetNextAction()) && currentAction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
                {
                    currentAction.Status = ElrolorActionStatus.ActionExecuted;
                    actionContainer.SetNextAction();
                    RaiseInfoTextChanged(string.Empty);
                }
                else
                {
                    // The value is scheme, host and path with no query, the form the check URL is
                    // stored in.
                    string onlyUrl = url.GetLeftPart(UriPartial.Path);
                    string queryString = url.Query;

                    // For example, the check URL with "?ReturnUrl=..." appended has the same left
                    // part and a matching query, so the login is retried.
                    if (onlyUrl == GetCheckUrl(currentAction) && queryString.ToLower().Contains("returnurl="))
                        currentAction.Status = ElrolorActionStatus.NonExecuted;

                    RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
                }
            }
        }

        /// <summary>
        /// This is a one-step action. Success sets ActionExecuted directly, with no check stage,
        /// and the chain is not advanced here.
        /// </summary>
        internal async Task HandleCreateMessageAsync(Uri url, ElrolorActionController ActionBinding)
        {
            ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
            ElrolorAction currentAction = actionContainer.CurrentAction;
            string actionTargetUrl = GetCheckUrl(currentAction).ToLower();

            // The match ignores case and accepts any URL that contains the check URL, such as the
            // same page with a query string added.
            if (url.AbsoluteUri.ToLower().Contains(actionTargetUrl) && currentAction.Status == ElrolorActionStatus.NonExecuted)
            {
                RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
                currentAction.Status = ElrolorActionStatus.ProcessScriptExecution;
                string script = currentAction.LoadScriptByType(ScriptTypes.ProcessScript);
                string[] parameters = actionContainer.GetCurActionParams(ActionBinding.ParamsVault);

                // A false result leaves the status at ProcessScriptExecution, and later calls fall
                // into the else branch.
                if (await InvokeProcessScript(script, parameters))
                    currentAction.Status = ElrolorActionStatus.ActionExecuted;
            }
            else
                RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
        }

        /// <summary>
        /// This is the default two-phase step. It runs the script when the page contains the
        /// action's URL, then completes and advances once the browser reaches a URL containing the
        /// next action's check URL.
        /// </summary>
        internal async Task HandleChainNavigationAsync(Uri url, ElrolorActionController ActionBinding)
        {
            ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
            ElrolorAction currentAction = actionContainer.CurrentAction;
            ElrolorAction nextAction = actionContainer.GetNextAction();
            string actionTargetUrl = GetCheckUrl(currentAction).ToLower();
            string currentUrl = url.AbsoluteUri.ToLower();
            // For the last action nextUrl is null, so this handler never completes it; it stays at
            // CheckScriptExecutionAfterProcess.
            string nextUrl = nextAction == null ? null : GetCheckUrl(nextAction).ToLower();

            if (currentUrl.Contains(actionTargetUrl) && currentAction.Status == ElrolorActionStatus.NonExecuted)
            {
                RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
                currentAction.Status = ElrolorActionStatus.ProcessScriptExecution;
                string script = currentAction.LoadScriptByType(ScriptTypes.ProcessScript);
                string[] parameters = actionContainer.GetCurActionParams(ActionBinding.ParamsVault);

                if (await InvokeProcessScript(script, parameters))
                    currentAction.Status = ElrolorActionStatus.CheckScriptExecutionAfterProcess;
            }
            else
            {
                if (!string.IsNullOrEmpty(nextUrl) && currentUrl.Contains(nextUrl) && currentAction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
                {
                    currentAction.Status = ElrolorActionStatus.ActionExecuted;
                    actionContainer.SetNextAction();
                    RaiseInfoTextChanged(string.Empty);
                }
                else
                    RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
            }
        }

        /// <summary>
        /// The start needs an exact URI match, but completion only needs the current URL to contain
        /// the next action's check URL, ignoring case.
        /// </summary>
        private async Task HandleMessageTypeAsync(Uri url, ElrolorActionController ActionBinding)
        {
            ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
            ElrolorAction currentAction = actionContainer.CurrentAction;
            ElrolorAction nextAction = actionContainer.GetNextAction();

            if (url.AbsoluteUri == GetCheckUrl(currentAction) && currentAction.Status == ElrolorActionStatus.NonExecuted)
            {
                currentAction.Status = ElrolorActionStatus.ProcessScriptExecution;
                string script = currentAction.LoadScriptByType(ScriptTypes.ProcessScript);
                string[] parameters = actionContainer.GetCurActionParams(ActionBinding.ParamsVault);

                if (await InvokeProcessScript(script, parameters))
                    currentAction.Status = ElrolorActionStatus.CheckScriptExecutionAfterProcess;
            }
            else
            {
                string url_current = url.AbsoluteUri.ToLower();
                // The null-conditional covers the case where there is no next action.
                string url_start = GetCheckUrl(nextAction)?.ToLower();

                if (!string.IsNullOrEmpty(url_start) && url_current.Contains(url_start) && currentAction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
                {
                    currentAction.Status = ElrolorActionStatus.ActionExecuted;
                    actionContainer.SetNextAction();
                    RaiseInfoTextChanged(string.Empty);
                }
                else
                    RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
            }
        }

        /// <summary>
        /// This has the same one-step behaviour as HandleCreateMessageAsync: a successful script
        /// marks the action executed without advancing the chain.
        /// </summary>
        internal async Task HandleFinalReportAsync(Uri url, ElrolorActionController ActionBinding)
        {
            ElrolorActionChain actionContainer = ActionBinding.CurrentActionChain;
            ElrolorAction currentAction = actionContainer.CurrentAction;
            string actionTargetUrl = GetCheckUrl(currentAction).ToLower();

            if (url.AbsoluteUri.ToLower().Contains(actionTargetUrl) && currentAction.Status == ElrolorActionStatus.NonExecuted)
            {
                RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
                currentAction.Status = ElrolorActionStatus.ProcessScriptExecution;
                string script = currentAction.LoadScriptByType(ScriptTypes.ProcessScript);
                string[] parameters = actionContainer.GetCurActionParams(ActionBinding.ParamsVault);

                if (await InvokeProcessScript(script, parameters))
                    currentAction.Status = ElrolorActionStatus.ActionExecuted;
            }
            else
                RaiseInfoTextChanged(ActionBinding.GetMsgTextToShow());
        }

        #region Вспомогательные методы

        /// <summary>
        /// CheckUrl wins when it is set, and an empty one falls back to UrlForProcess. A null
        /// action, such as the missing next action after the last step, yields null.
        /// </summary>
        private string GetCheckUrl(ElrolorAction Action)
        {
            return Action != null ? (String.IsNullOrEmpty(Action.CheckUrl) ? Action.UrlForProcess : Action.CheckUrl) : null;
        }

        internal bool IsMessageTypeAction(ElrolorAction action)
        {
            // The names are compared case-sensitively, and only these two names route to
            // HandleMessageTypeAsync.
            return action.SystemName == "MessageTypeChooseNew" || action.SystemName == "MessageTypeChoosePhyzNew";
        }

        #endregion
    }
}
