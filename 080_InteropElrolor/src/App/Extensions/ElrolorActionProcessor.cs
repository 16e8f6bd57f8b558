/*
 * Drives automated form filling in an embedded browser by reading the current action of the
 * controller's action chain and running the matching fill script against WebView.
 * DispatchActionAsync is the entry point and hands the page address to ExecuteActionAsync, which
 * picks a handler by the action's SystemName. Each handler sets the action to ActionExecuted,
 * calls SetNextAction on the chain, and clears the info text, so the chain's current action is the
 * only state carried between page loads. Choosing the message type takes two page loads, tracked
 * through the action's Status, while the manager-info and message-text steps re-enter the
 * dispatcher at once to run the next action on the same page.
 */
using Answers;
using Interop.Elrolor;
using Interop.Elrolor.Controller.MessageActions;
using Interop.Elrolor.Controller.MessageActions.Bases;
using Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree;
using Interop.Elrolor.Controller.MessageActions.Messages.CreateCreditorsMeetingMessage;
using Interop.Elrolor.Controller.MessageActions.Messages.ReceivingCreditorDemand;
using Interop.Elrolor.Model.CreditorClaim;
using log4net;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace App.Extensions
{
    /// <summary>
    /// <para>Обработчик браузера, который обрабатывает автозаполнения ЕФРСБ </para>
    /// </summary>
    internal class ElrolorActionProcessor : EfrsbBrowserController
    {
        /// <summary>
        /// The logger is keyed to the base EfrsbBrowserController type, so entries from this class
        /// appear under that logger's name.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(EfrsbBrowserController));

        #region Private Methods

        /// <summary>
        /// Returns null for a null action, so the address comparisons below are simply false
        /// instead of throwing.
        /// </summary>
        private string GetCheckActionUrl(ElrolorAction action)
        {
            return action?.CheckUrl;
        }

        private string GetProcessActionUrl(ElrolorAction action)
        {
            return action?.UrlForProcess;
        }

        /// <summary>
        /// Callers cannot await an async void method or observe its errors, so every exception from
        /// the action run is caught and logged here. This includes the one the Uri constructor
        /// throws for a null or malformed address.
        /// </summary>
        internal override async void DispatchActionAsync(string url, ElrolorActionController controller)
        {
            try
            {
                await this.ExecuteActionAsync(url, controller);
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
        }

        /// <summary>
        /// Определяет текущее действие и выполняет его обработку
        /// </summary>
        /// <param name="url">Адрес текущей страницы</param>
        /// <param name="currentModel">Принимаемая модель данных</param>
        private async Task ExecuteActionAsync(string url, ElrolorActionController currentModel)
        {
            // Parsing once gives the AbsoluteUri form that the message-type step compares against
            // the action's stored addresses.
            Uri targetUrl = new Uri(url);
            ElrolorAction action = currentModel.CurrentActionChain.CurrentAction;

            // Only the first matching SystemName check runs. An action that matches none of them
            // is left untouched and the chain does not advance.
            if (this.IsLogin(action))
            {
                // A login step needs no page work here, so it is marked done and the chain moves
                // on.
                this.CompleteCurrentAction(currentModel);
            }
            else if (this.IsMessageTypeChoose(action))
            {
                // This step acts only when the page address matches one of the action's two stored
                // addresses, so on other page loads nothing happens.
                await this.ProcessingArbitrationAccount(targetUrl, currentModel);
            }
            else if (this.IsFillManagerInfo(action))
            {
                await this.DoReceivingRequestFromEfrsb(targetUrl, currentModel);
                // SetNextAction has already run, so this call reads the chain's new current action
                // on the same page. For example, FillManagerInfo followed by FillMessageText fills
                // both forms from one page load without another navigation.
                await this.ExecuteActionAsync(url, currentModel);
            }
            else if (this.IsFillMessageText(action))
            {
                await this.DoInputMessageFromEfrsb(targetUrl, currentModel);
                // Same re-entry as above: whatever action follows the message text is processed
                // immediately for this page.
                await this.ExecuteActionAsync(url, currentModel);
            }
            else if (this.IsReceivingCreditorDemand(action))
            {
                await this.DoReceivingCreditorDemand(targetUrl, currentModel);
            }
            else if (this.IsCreateCreditorsMeetingMessage(action))
            {
                await this.DoCreateCreditorsMeetingMessage(targetUrl, currentModel);
            }
            else if (this.IsJudicialActOrArbitralDecree(action))
            {
                await this.DoJudicialActOrArbitralDecree(targetUrl, currentModel);
            }
        }

        /// <summary>
        /// Обрабатывает действия внутри вкладки ЕФРСБ
        /// </summary>
        private async Task ProcessingArbitrationAccount(Uri targetUrl, ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            ElrolorAction action = actionChain.CurrentAction;

            // Stage one: the check page has loaded for an action not yet started. The status moves
            // to CheckScriptBeforeExecution so that stage two can recognise the next page load.
            if (targetUrl.AbsoluteUri == this.GetCheckActionUrl(action) && action.Status == ElrolorActionStatus.NonExecuted)
            {
                action.Status = ElrolorActionStatus.CheckScriptBeforeExecution;

                // Если есть еще один скрипт, который нужно выполнить
                string bufScript = this.GetProcessActionUrl(action);
                if (!string.IsNullOrEmpty(bufScript))
                {
                    // Navigating to the process address raises a later page load, which then
                    // enters the second branch below.
                    this.RaiseBrowserNavigating(bufScript);
                }
            }
            else if (targetUrl.AbsoluteUri == this.GetProcessActionUrl(action) &&
                action.Status == ElrolorActionStatus.CheckScriptBeforeExecution)
            {
                // The status is changed before the script is awaited, so a page load that arrives
                // while the script runs matches neither branch and does not start the script a
                // second time.
                action.Status = ElrolorActionStatus.ProcessScriptExecution;

                // These three values come from the controller model and are passed straight to the
                // message type chooser script.
                string caseNumber = ParamHelper.GetCaseNumber(currentModel);
                string debtorInn = ParamHelper.GetDebtorInn(currentModel);
                string messageName = ParamHelper.GetMessageName(currentModel);

                await MessageTypeChoose.RunAllAsync(this.WebView, caseNumber, debtorInn, messageName);

                action.Status = ElrolorActionStatus.ActionExecuted;
                // Advancing only after the script completes keeps the action current if the script
                // throws. The exception then reaches DispatchActionAsync, which logs it.
                actionChain.SetNextAction();

                this.RaiseInfoTextChanged(string.Empty);
            }
        }

        /// <summary>
        /// Finishes the current action without touching the page: it marks the action executed,
        /// advances the chain and clears the info text.
        /// </summary>
        private void CompleteCurrentAction(ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            actionChain.CurrentAction.Status = ElrolorActionStatus.ActionExecuted;
            actionChain.SetNextAction();
            this.RaiseInfoTextChanged(string.Empty);
        }

        #region Methods to Determine Messages

        /// <summary>
        /// Вход в личный кабинет
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsLogin(ElrolorAction action) => action.SystemName == "Login";

        /// <summary>
        /// Выбор типа сообщения ЕФРСБ
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsMessageTypeChoose(ElrolorAction action) => action.SystemName == "MessageTypeChoose";
        #endregion

        #region Method for Identify Action Types
        /// <summary>
        /// Метод проверяет входит ли действия в действия с заполнением сведений об управляющем
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsFillManagerInfo(ElrolorAction action)
        {
            // The comparison is ordinal and case-sensitive, so the SystemName must match exactly.
            if (action.SystemName == "FillManagerInfo")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Метод проверяет входит ли действия в действия с заполнением текста сообщения
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsFillMessageText(ElrolorAction action)
        {
            if (action.SystemName == "FillMessageText")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Метод проверяет входит ли действия в действия с сообщением о заявленных кредиторами требованиях
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsReceivingCreditorDemand(ElrolorAction action)
        {
            if (action.SystemName == "ReceivingCreditorDemand")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Метод проверяет входит ли действия в действия с сообщением о проведении собрания кредиторов
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsCreateCreditorsMeetingMessage(ElrolorAction action)
        {
            if (action.SystemName == "CreateCreditorsMeetingMessage")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Метод проверяет входит ли действия в действия с сообщениями о введении и продлении процедуры, завершении процедуры, судебном акте и неприменении правил об освобождении от обязательств
        /// </summary>
        /// <param name="action">Принимаемое действие</param>
        private bool IsJudicialActOrArbitralDecree(ElrolorAction action)
        {
            // Five different system names share one handler, because all of them are filled
            // through the arbitral decree message script.
            if (action.SystemName == "CreateProcedureIntroduceMessage" ||
                action.SystemName == "CreateProcedureExtensionMessage" ||
                action.SystemName == "CompletionOfProceduresMessage" ||
                action.SystemName == "JudicialAct" ||
                action.SystemName == "FailureToApplyRulesOnExemption")
            {
                return true;
            }

            return false;
        }
        #endregion

        #region DoSendKeysAndMethods`
        #region DoReceivingRequestFromEfrsb
        private async Task DoReceivingRequestFromEfrsb(Uri targetUrl, ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            ElrolorAction action = actionChain.CurrentAction;

            // Грузим необходимые данные
            string managerAddress = ParamHelper.GetManagerAddress(currentModel);
            string managerEMail = ParamHelper.GetManagerEMail(currentModel);

            // There is no status guard here, unlike the creditor handlers below, so the manager
            // address and e-mail are filled every time this action is dispatched.
            await FillManagerInfo.RunAllAsync(this.WebView, managerAddress, managerEMail);

            action.Status = ElrolorActionStatus.ActionExecuted;
            actionChain.SetNextAction();

            this.RaiseInfoTextChanged(string.Empty);
        }
        #endregion

        #region DoInputMessageFromEfrsb
        private async Task DoInputMessageFromEfrsb(Uri targetUrl, ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            ElrolorAction action = actionChain.CurrentAction;

            string messageText = ParamHelper.GetMessageText(currentModel);

            // The model's message text is typed into the page in one script run, and then the
            // action is completed just as in the manager-info step.
            await FillMessageText.RunAllAsync(this.WebView, messageText);

            action.Status = ElrolorActionStatus.ActionExecuted;
            actionChain.SetNextAction();

            this.RaiseInfoTextChanged(string.Empty);
        }
        #endregion

        #region DoReceivingCreditorDemand
        private async Task DoReceivingCreditorDemand(Uri targetUrl, ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            ElrolorAction action = actionChain.CurrentAction;

            // If the current action is already marked executed, the whole handler does nothing, so
            // the form is not filled a second time for the same action.
            if (action.Status != ElrolorActionStatus.ActionExecuted)
            {
                // Claims come from the model as a list of debt records, and the fill script
                // receives the whole list in one call.
                List<global::Declension.Helpers.DebtInfo> receivingClaims = ParamHelper.GetReceivingClaims(currentModel);

                await FillReceivingCreditorDemand.RunAllAsync(this.WebView, receivingClaims);

                action.Status = ElrolorActionStatus.ActionExecuted;
                actionChain.SetNextAction();

                this.RaiseInfoTextChanged(string.Empty);
            }
        }
        #endregion

        #region DoCreateCreditorsMeetingMessage
        private async Task DoCreateCreditorsMeetingMessage(Uri targetUrl, ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            ElrolorAction action = actionChain.CurrentAction;

            if (action.Status != ElrolorActionStatus.ActionExecuted)
            {
                // The meeting message model is built from the controller's data and handed to the
                // fill script as a single object.
                MeetingCreditorMessageModel meetingCreditor = ParamHelper.GetMeetingCreditorMessageModel(currentModel);

                await FillMeetingCreditorMessage.RunAllAsync(this.WebView, meetingCreditor);

                action.Status = ElrolorActionStatus.ActionExecuted;
                actionChain.SetNextAction();

                this.RaiseInfoTextChanged(string.Empty);
            }
        }
        #endregion

        #region DoJudicialActOrArbitralDecree
        private async Task DoJudicialActOrArbitralDecree(Uri targetUrl, ElrolorActionController currentModel)
        {
            ElrolorActionChain actionChain = currentModel.CurrentActionChain;
            ElrolorAction action = actionChain.CurrentAction;

            if (action.Status != ElrolorActionStatus.ActionExecuted)
            {
                // All five decree-type system names use the same model and script. Any difference
                // between them has to come from the model that ParamHelper returns.
                ArbitralDecreeMessageModel arbitralDecreeMessageModel = ParamHelper.GetArbitralDecreeMessageModel(currentModel);
                await FillArbitralDecreeMessage.RunAllAsync(this.WebView, arbitralDecreeMessageModel);

                action.Status = ElrolorActionStatus.ActionExecuted;
                // As in the other handlers, the chain advances only after the awaited script
                // returns without an exception.
                actionChain.SetNextAction();

                this.RaiseInfoTextChanged(string.Empty);
            }
        }
        #endregion
        #endregion
        #endregion
    }
}
