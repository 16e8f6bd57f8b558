/*
 * Drives a chain of scripted browser steps one page load at a time: the view calls
 * FillMessageAsync with each URL it reaches, and that method picks a step handler by the current
 * action's SystemName or the page path. Handlers compare the page URL with the step's URL from
 * GetUrlForActionAction and move the action's Status from NonExecuted through
 * ProcessScriptExecution and CheckScriptExecutionAfterProcess to ActionExecuted, or to
 * ActionError. Scripts run only through the ProcessScriptExecuting event, and navigation requests
 * and status text go out through BrowserNavigating and InfoTextChanged, so the class holds no
 * reference to the browser. All step state lives in the controller's current action chain, which
 * persists across calls.
 */
using System;
using System.Threading.Tasks;
using System.Text;
using log4net;
using Interop.Elrolor;

namespace Classifiers
{
    // Реализует бизнес-логику сценариев ЕФРСБ и полей ввода.
    // Контроллер не обладает связью с объектами отображения
    // (тобишь браузером и вводными полями).
    // Взаимодействие идёт через события.
    // Реализованы события:
    // На изменение адреса страницы -
    //     Интерфейс должен сообщить об этом контроллеру, после чего
    //     тот обработает событие в соответствии с логикой системы
    //     и вернёт процесс контроля, ждав нового неблокирущего
    //     запроса, к примеру - изменения адреса страницы.
    internal class BrowserActionHandler
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(BrowserActionHandler));

        /// <summary>
        /// Raised with a URL the view should load: the host name after an error page, or the next
        /// step's URL after login.
        /// </summary>
        internal delegate void UrlNavigatedHandler(String url);

        internal event UrlNavigatedHandler BrowserNavigating;

        #region Инфозона

        /// <summary>
        /// Carries status text for the view: the controller's message text while a step is pending,
        /// or an empty string right after a step completes.
        /// </summary>
        internal delegate void InfoTextHandler(String text);

        internal event InfoTextHandler InfoTextChanged;

        #endregion 

        /// <summary>
        /// If several handlers subscribe to ProcessScriptExecuting, all of them run, but only the
        /// task from the last one is awaited and decides the step's outcome.
        /// </summary>
        internal delegate Task<Boolean> ScriptExecutor(String code, Object[] parameters);
        /// <summary>
        /// Обработчик события должен выполнить скрипт и вернуть true, в случае успеха и false в случае провала.
        /// </summary>
        internal event ScriptExecutor ProcessScriptExecuting;

        /// <summary>
        /// Entry point for every page load. It is async void, so the caller cannot await it, and
        /// any exception, including a UriFormatException from a malformed url, lands in the catch
        /// block and is only logged.
        /// </summary>
        internal async void FillMessageAsync(String url, ElrolorActionController controller)
        {
            try
            {
                var eUri = new Uri(url);
                var ActionChain = controller.CurrentActionChain;
                var caction = ActionChain.CurrentAction;
                // The loop repeats only when a handler leaves a CurrentAction different from
                // caction, so a step reached by advancing the chain is dispatched again against
                // the same URL without waiting for a new page load.
                do
                {
                    if (caction != ActionChain.CurrentAction)            
                        caction = ActionChain.CurrentAction;
                
                    //Если попали на недопустимую страницу ЕФРСБ
                    if (url.ToLower().Contains("error"))
                    {
                        // Any URL containing "error" in any letter case counts, for example a path
                        // like /Error.aspx; the step is marked failed and the browser is sent to
                        // the host name.
                        caction.Status = ElrolorActionStatus.ActionError;
                
                        var strBld = new StringBuilder();
                        strBld.Append("Произошла ошибка при попытке заполнить сообщение ЕФРСБ.");
                        strBld.AppendFormat(" Ссылка: {0}", url);
                        strBld.AppendFormat(", Этап на котором произошла ошибка: {0}", caction?.SystemName);
                        strBld.AppendFormat(", Конечный этап: {0}", ActionChain?.UserSelectedAction?.SystemName);
                        strBld.Append(".");
                        log.Error(strBld.ToString());  
                    
                        BrowserNavigating?.Invoke(controller.HostName);
                        // continue jumps to the while condition; since caction was just synced
                        // with CurrentAction, the loop ends unless the navigation handler changed
                        // the chain.
                        continue;
                    }

                    // A failed step skips all dispatching, so nothing in this class moves it out
                    // of ActionError from here, and continue again ends the loop.
                    if (caction.Status == ElrolorActionStatus.ActionError)                
                        continue;
                
                    // Branch order matters: the CreateMessage.aspx path test comes before the
                    // FinalReportNew name test, so a FinalReportNew step on that page goes to
                    // FillDateFormAsync, and any step not listed ends in AppendTextAreaFieldAsync.
                    if(caction.SystemName == "LoginNew")
                        await EnterLoginDataAsync(eUri, controller);
                    else if (IsChooseMessageType(caction))                
                        await EnterDataInFieldsAsync(eUri, controller);
                                    
                    else if (caction.SystemName == "FillManagerInfoOnEFRSBNew")                
                        await FillDefaultManagerInfoAsync(controller);                
                    else if (eUri.LocalPath.Equals("/BACKOFFICE/ArbitrManager/CreateMessage.aspx", StringComparison.OrdinalIgnoreCase))                
                        await FillDateFormAsync(eUri, controller);                
                    else if (caction.SystemName == "FinalReportNew")                
                        await UncheckRegistry(eUri, controller);                            
                    else                
                        await AppendTextAreaFieldAsync(eUri, controller);

                } while (caction != ActionChain.CurrentAction);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }

        private Boolean IsChooseMessageType(ElrolorAction caction)
        {
            return caction.SystemName == "MessageTypeChooseNew" || caction.SystemName == "MessageTypeChoosePhyzNew";
        }

        /// <summary>
        /// Login takes three page loads: the login page runs the script, MessagesList.aspx triggers
        /// navigation to the next step's URL, and arriving there completes the step and advances
        /// the chain. URL matches here use exact string equality, and the MessagesList.aspx path
        /// comparison is case-sensitive.
        /// </summary>
        private async Task EnterLoginDataAsync(Uri eUri, ElrolorActionController controller)
        {
            var ActionChain = controller.CurrentActionChain;
            var caction = ActionChain.CurrentAction;
            if (eUri.AbsoluteUri == GetUrlForActionAction(caction) && caction.Status == ElrolorActionStatus.NonExecuted)
            {  
                // A false script result leaves ProcessScriptExecution in place; later loads then
                // reach only the final branch, which can reset the step to NonExecuted.
                caction.Status = ElrolorActionStatus.ProcessScriptExecution;
                var scriptText = caction.LoadScriptByType(ScriptTypes.ProcessScript);
                var parameters = ActionChain.GetCurActionParams(controller.ParamsVault);
                //Заполняем данные для логина
                var scriptResult = await ProcessScriptExecuting?.Invoke(scriptText, parameters);
                //После выполнения нужно перейти на новую страницу
                if (scriptResult)
                    caction.Status = ElrolorActionStatus.CheckScriptExecutionAfterProcess;
            }
            else if (eUri.LocalPath == "/BackOffice/ArbitrManager/MessagesList.aspx" && caction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
            {
                // GetNextAction returning null yields a null URL, so no navigation is requested.
                var url = GetUrlForActionAction(ActionChain.GetNextAction());
                if(!String.IsNullOrEmpty(url))
                    BrowserNavigating?.Invoke(url);
            }
            else if (eUri.AbsoluteUri == GetUrlForActionAction(ActionChain.GetNextAction()) && caction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
            {
                caction.Status = ElrolorActionStatus.ActionExecuted;
                ActionChain.SetNextAction();
                InfoTextChanged?.Invoke(String.Empty);
            }
            else
            {
                // Scheme, host and path, without query, for example "https://host/Login.aspx". It is
                // compared with the step's URL to detect a redirect back to the login page
                // carrying a ReturnUrl, which resets the step so the login script runs again.
                string host = eUri.GetLeftPart(UriPartial.Path);
                var query = eUri.Query;
                if (host == GetUrlForActionAction(caction) && query.ToLower().Contains("returnurl="))
                    caction.Status = ElrolorActionStatus.NonExecuted;

                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
            }
        }
        
        private async Task EnterDataInFieldsAsync(Uri eUri, ElrolorActionController controller)
        {
            var ActionChain = controller.CurrentActionChain;
            var caction = ActionChain.CurrentAction;
            var nextAction = ActionChain.GetNextAction();
            if (eUri.AbsoluteUri == GetUrlForActionAction(caction) && caction.Status == ElrolorActionStatus.NonExecuted)
            {               
                // On a false result the status stays ProcessScriptExecution, so the script is not
                // rerun on later loads of the same page.
                caction.Status = ElrolorActionStatus.ProcessScriptExecution;
                var scriptText = caction.LoadScriptByType(ScriptTypes.ProcessScript);
                var parameters = ActionChain.GetCurActionParams(controller.ParamsVault);
                var scriptResult = await ProcessScriptExecuting?.Invoke(scriptText, parameters);
                //После выполнения нужно перейти на новую страницу
                if (scriptResult)
                    caction.Status = ElrolorActionStatus.CheckScriptExecutionAfterProcess;
            }
            else
            {
                var absoluteUri = eUri.AbsoluteUri.ToLower();
                // GetNextAction returning null makes GetUrlForActionAction return null, and the
                // step is then never completed here.
                var nextUri = GetUrlForActionAction(nextAction)?.ToLower();
                if (!string.IsNullOrEmpty(nextUri) && absoluteUri.Contains(nextUri) && caction.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
                {
                    caction.Status = ElrolorActionStatus.ActionExecuted;
                    ActionChain.SetNextAction();
                    InfoTextChanged?.Invoke(String.Empty);
                }
                else
                    InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
            }
        }

        /// <summary>
        /// Both tests use lower-cased substring matching, and the status text is published before
        /// the script runs, so the view shows it while the script executes.
        /// </summary>
        private async Task AppendTextAreaFieldAsync(Uri eUri, ElrolorActionController controller)
        {
            var chain = controller.CurrentActionChain;
            var action = chain.CurrentAction;
            var nextAction = chain.GetNextAction();
            var localUrl = GetUrlForActionAction(action).ToLower();
            var pageUrl = eUri.AbsoluteUri.ToLower();
            // The next step's URL is computed only when a next action exists; otherwise it stays
            // null and the completion branch cannot match.
            var localUrlNext = nextAction == null ? null : GetUrlForActionAction(nextAction).ToLower();
            if (pageUrl.Contains(localUrl) && action.Status == ElrolorActionStatus.NonExecuted)
            {  
                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
                action.Status = ElrolorActionStatus.ProcessScriptExecution;
                var scriptText = action.LoadScriptByType(ScriptTypes.ProcessScript);
                var parameters = chain.GetCurActionParams(controller.ParamsVault);
                var scriptResult = await ProcessScriptExecuting?.Invoke(scriptText, parameters);
                if (scriptResult)
                    action.Status = ElrolorActionStatus.CheckScriptExecutionAfterProcess;
            }
            else if (!string.IsNullOrEmpty(localUrlNext) && pageUrl.Contains(localUrlNext) && action.Status == ElrolorActionStatus.CheckScriptExecutionAfterProcess)
            {
                action.Status = ElrolorActionStatus.ActionExecuted;
                chain.SetNextAction();
                InfoTextChanged?.Invoke(String.Empty);
            }
            else
                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
        }

        /// <summary>
        /// Ignores the page URL: the script runs on the first page load dispatched while this step
        /// is NonExecuted, and ProcessStepActionAsync records failure as ActionError, which
        /// FillMessageAsync then skips on later loads.
        /// </summary>
        private async Task FillDefaultManagerInfoAsync(ElrolorActionController controller)
        {
            if (controller.CurrentActionChain.CurrentAction.Status == ElrolorActionStatus.NonExecuted)                
                await ProcessStepActionAsync(controller, ScriptTypes.ProcessScript);

            // The chain advances only after the script succeeded, so a failed manager info step
            // stays marked ActionError. On the last step the chain stays put
            // and only the status text is refreshed.
            if (controller.CurrentActionChain.CurrentAction.Status == ElrolorActionStatus.ActionExecuted)
                GotoNextActionAfterProcess(controller);
        }

        /// <summary>
        /// Success sets ActionExecuted without advancing the chain, so later loads fall into the
        /// else branch and only refresh the message text; a false result leaves
        /// ProcessScriptExecution with the same effect.
        /// </summary>
        private async Task FillDateFormAsync(Uri eUri, ElrolorActionController controller)
        {
            var chain = controller.CurrentActionChain;
            var action = chain.CurrentAction;
            var localUrl = GetUrlForActionAction(action).ToLower();
            if (eUri.AbsoluteUri.ToLower().Contains(localUrl) && action.Status == ElrolorActionStatus.NonExecuted)
            {                
                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
                action.Status = ElrolorActionStatus.ProcessScriptExecution;
                var scriptText = action.LoadScriptByType(ScriptTypes.ProcessScript);
                var parameters = chain.GetCurActionParams(controller.ParamsVault);
                var scriptResult = await ProcessScriptExecuting?.Invoke(scriptText, parameters);
                if (scriptResult)
                    action.Status = ElrolorActionStatus.ActionExecuted;
            }
            else
                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
        }

        /// <summary>
        /// Same state handling as FillDateFormAsync; it is reached for the FinalReportNew step on
        /// pages other than CreateMessage.aspx.
        /// </summary>
        private async Task UncheckRegistry(Uri eUri, ElrolorActionController controller)
        {
            var chain = controller.CurrentActionChain;
            var action = chain.CurrentAction;
            var localUrl = GetUrlForActionAction(action).ToLower();
            if (eUri.AbsoluteUri.ToLower().Contains(localUrl) && action.Status == ElrolorActionStatus.NonExecuted)
            {
                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
                action.Status = ElrolorActionStatus.ProcessScriptExecution;
                var scriptText = action.LoadScriptByType(ScriptTypes.ProcessScript);
                var parameters = chain.GetCurActionParams(controller.ParamsVault);
                var scriptResult = await ProcessScriptExecuting?.Invoke(scriptText, parameters);
                if (scriptResult)
                    action.Status = ElrolorActionStatus.ActionExecuted;
            }
            else
                InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
        }
        
        /// <summary>
        /// Unlike the URL-checked handlers, this one always ends in a final status: ActionExecuted
        /// on a true script result, ActionError on false. The type parameter picks which of the
        /// action's scripts is loaded; its only caller passes ProcessScript.
        /// </summary>
        private async Task ProcessStepActionAsync(ElrolorActionController controller, ScriptTypes type = ScriptTypes.ProcessScript)
        {
            var chain = controller.CurrentActionChain;
            var action = chain.CurrentAction;
            action.Status = ElrolorActionStatus.ProcessScriptExecution;
            var scriptText = action.LoadScriptByType(type);
            var parameters = chain.GetCurActionParams(controller.ParamsVault);
            var result = await ProcessScriptExecuting?.Invoke(scriptText, parameters);
            if (result)
                action.Status = ElrolorActionStatus.ActionExecuted;
            else
                action.Status = ElrolorActionStatus.ActionError;
        }

        private void GotoNextActionAfterProcess(ElrolorActionController controller)
        {
            if (controller.CurrentActionChain.GetNextAction() != null)
                controller.CurrentActionChain.SetNextAction();

            // The status text is read after the chain may have moved, so it comes from the
            // controller's state for the new current step.
            InfoTextChanged?.Invoke(controller.GetMsgTextToShow());
        }

        private String GetUrlForActionAction(ElrolorAction caction)
        {
            return caction != null ? !string.IsNullOrEmpty(caction.CheckUrl) ? caction.CheckUrl : caction.UrlForProcess : null;
        }
    }
}
