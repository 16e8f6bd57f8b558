/*
 * Starts a background collection of control-person data for the current procedure when the page
 * asks for it, and answers the page through window.externalObj.success or fail.
 * LoadControlPersonsByDataExchange creates a BackgroundWorker, stores its BwArgs in
 * _controlPersonsWorkerArgs and returns a fresh callback id at once. The work handler checks the
 * subscription and the saved task state, then marshals StartDataTransfer to the form's thread. The
 * completion handler reports to the page with that id and removes the worker's entry.
 */
using OBVEVO.Common;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Model;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms
{
    public partial class FormSubsidiaryMain : WebBrowserFormBase
    {
        /// <summary>
        /// Keyed by worker so the completion handler can find the callback id even when the work
        /// threw; each entry lives from start until completion.
        /// </summary>
        private readonly Dictionary<BackgroundWorker, BwArgs> _controlPersonsWorkerArgs = new Dictionary<BackgroundWorker, BwArgs>();
        /// <summary>
        /// Метод, вызываемый из браузера. Инициирует обмен данными о КДЛ с внешним приложением
        /// </summary>
        public string LoadControlPersonsByDataExchange()
        {
            Guid callbackId = Guid.NewGuid();

            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += LoadControlPersonsByDataExchange_Work;
            worker.RunWorkerCompleted += LoadControlPersonsByDataExchange_RunWorkerCompleted;
            BwArgs workerArgs = new BwArgs(callbackId, null);
            // Stored before RunWorkerAsync, so the entry exists even if the work fails
            // immediately.
            _controlPersonsWorkerArgs[worker] = workerArgs;
            worker.RunWorkerAsync(workerArgs);

            // The page gets this id now and later matches it against the success or fail call made
            // on completion.
            return callbackId.ToString();
        }

        /// <summary>
        /// Основной метод, выполняющийся асинхронно
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LoadControlPersonsByDataExchange_Work(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;
            BwArgs arguments = (BwArgs)e.Argument;

            // Set before any check, so every early return still hands the arguments, with Data
            // null, to the completion handler, which then calls success.
            e.Result = arguments;

            if (!_subsidiaryBridge.HasMimelioSubscription())
            {
                Alert.Warning(this, "Отсутствует подписка на Пробили.ру.");
                return;
            }

            /**
            Проверяем, был ли уже вызыван сбор данных о КДЛ.
            Успешный сбор данных по актуальным данным должника сохраняется и в повторном запросе нет необходимости
            **/
            try
            {
                var mimelioDebtorData = _mimelioControlPersonDocumentBO.GetMimelioDebtorData(_manProcId);

                if (mimelioDebtorData != null)
                {
                    var savedData = _mimelioControlPersonDocumentBO.GetMimelioControlPersonSavedTaskData(_manProcId);

                    bool needToLoadDebtorData = false;
                    // Data counts as loaded only when a saved record exists and carries a task id.
                    bool isControlPersonsLoaded = savedData != null
                                                    && savedData.TaskId.HasValue;

                    if (isControlPersonsLoaded
                            && !String.IsNullOrEmpty(savedData.InnOgrnHash))
                    {
                        // With an empty or missing hash the saved data is treated as current, so
                        // needToLoadDebtorData stays false.
                        needToLoadDebtorData = !_mimelioControlPersonDocumentBO.IsCurrentDebtorDataActual(
                                                                                    savedData.InnOgrnHash,
                                                                                    mimelioDebtorData);
                    }

                    // Skipping the transfer needs all three: current debtor data, a task id and a
                    // load date. For example, a saved task with a matching hash but no LoadDate
                    // still falls through to the transfer.
                    if (!needToLoadDebtorData && isControlPersonsLoaded && savedData.LoadDate.HasValue)
                    {
                        Alert.Info(this,
                            "Все обнаруженные лица были внесены в список ранее.");
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                // After an error the check is abandoned and execution continues to the transfer
                // below.
                _log.Error("Произошла ошибка при проверке загружались ли КДЛ ранее.", ex);
                Alert.Error(this, "Произошла ошибка при проверке загружались ли список КДЛ ранее.", ex);
            }

            // Invoke runs the bridge call on the form's thread and blocks this worker until it
            // returns.
            this.Invoke(new Action(StartDataTransfer));
        }

        /// <summary>
        /// Запуск обмена данными о КДЛ с внешним приложением
        /// </summary>
        private void StartDataTransfer()
        {
            _subsidiaryBridge.StartLoadControlPersons(_manProcId, this);
        }

        /// <summary>
        /// Метод, вызываемый асинхронным методром работы с КДЛ
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LoadControlPersonsByDataExchange_RunWorkerCompleted(
            object sender, RunWorkerCompletedEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            if (e.Error != null)
            {
                string errorMessage = e.Error.Message;
                // Result cannot be read on failure, so the arguments passed to the worker are used.
                var arguments = _controlPersonsWorkerArgs[worker];

                Alert.Warning(this, $"Необработанная ошибка во время загрузки списка КДЛ. Причина: \"{errorMessage}\".");
                // The fail call passes the stored Data, which is null for this operation.
                BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.fail", arguments.CallbackId, arguments.Data);
            }
            else
            {
                var arguments = (BwArgs)e.Result;
                BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", arguments.CallbackId, arguments.Data);
            }

            // Detaching the handlers and dropping the dictionary entry before Dispose keeps
            // finished workers out of the dictionary.
            worker.DoWork -= LoadControlPersonsByDataExchange_Work;
            worker.RunWorkerCompleted -= LoadControlPersonsByDataExchange_RunWorkerCompleted;
            _controlPersonsWorkerArgs.Remove(worker);
            worker.Dispose();
        }
    }
}
