using System.Linq;
using System.Windows.Forms;
using log4net;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using OBVEVO.Data.BO;
using OBVEVO.Data;
using OBVEVO.Model.DataExchange;
using GARTARO.DBHelpers;
using System.Data;
using System.ComponentModel;
using System;
using System.Text;

namespace OBVEVO.CaseBook.DataTransferForm
{
    internal class DisableDataExchangeHandler
    {
        #region Fields

        private IWin32Window parentWindow;

        private Guid managerId;

        private Guid userId;

        private ILog log = null;

        private Progress progress = null;

        private BackgroundWorker worker = null;

        #endregion

        #region Constructor

        /// <summary>
        /// Создание обработчика логики выключения обмена данными с КМ
        /// </summary>
        /// <param name="managerId">Guid обрабатываемого менеджера</param>
        /// <param name="userId">Guid обрабатываемого пользователя</param>
        /// <param name="parentWindow">IWin32Window родительского окна необходимый для корректного отображения диалога выполнения и сообщения об ошибке</param>
        public DisableDataExchangeHandler(Guid managerId, Guid userId, IWin32Window parentWindow = null)
        {
            this.managerId = managerId;
            this.userId = userId;
            this.parentWindow = parentWindow;
            this.log = LogManager.GetLogger(typeof(DisableDataExchangeHandler));
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Публичный метод обработки логики отключения обмена данными с КМ, по группам и процедурам
        /// </summary>
        public void Process()
        {
            // Предотвращаем возможность вызова второго обработчика
            if (worker != null || progress != null)
                throw new InvalidOperationException("Обработчик уже используется, дождитесь завершения.");

            // Выводим диалог отключения обмена
            var approved = ShowDisableDataExchangeDialog();
            // Если отключение не подтверждено выходим
            if (!approved)
                return;

            // Подготавливаем обработчик с выводом окна со статусом отключения обмена
            worker = new BackgroundWorker();
            //включаем отображение прогресса и возможность его отмены
            worker.WorkerReportsProgress = true;
            // Cancellation is cooperative: the work loop checks CancellationPending between steps,
            // so a step already running is never interrupted.
            worker.WorkerSupportsCancellation = true;
            //при старте работы выполяняем функцию обработки
            worker.DoWork += worker_DoWork;
            //при получении прогресса выводим его в прогрессБар
            worker.ProgressChanged += worker_ProgressChanged;

            // The finally block resets the fields even if showing the progress window or running
            // the worker throws.
            try
            {
                // Оборачиваем обработку в using для вызова Dispose если что-то пойдет не так
                using (worker)
                {
                    const string caption = @"Применение изменений согласия на взаимодействие с информационными системами";
                    const string cancelCaption = @"Снятие разрешения на взаимодействие с ИС Bankro.TECH..";
                    //создаем окно прогресса выполнения обработки
                    progress = Progress.Start(parentWindow, caption, cancelCaption, true, false);
                    //подключаем события закрытия
                    progress.FormClosing += progress_FormClosing;

                    // Оборачиваем обработку в using для вызова Dispose если что-то пойдет не так
                    using (progress)
                    {
                        // Запускаем обработчик и ждем пока он закончит отработку
                        worker.RunWorkerAsync();
                        // This pumps the UI message loop while the worker runs, so progress
                        // updates and the window-close cancellation are still processed. Process
                        // does not return until the worker is no longer busy.
                        while (worker.IsBusy)
                        {
                            Application.DoEvents(); // дожидаемся пока работа обработчика будет закончена в фоновом режиме
                        }
                        //выгружаем обработчики событий закрытия
                        worker.DoWork -= worker_DoWork;
                        worker.ProgressChanged -= worker_ProgressChanged;
                        progress.FormClosing -= progress_FormClosing;
                        Progress.CloseP();
                    }
                }
            }
            finally
            {
                // Чистим обработчик
                worker = null;
                progress = null;
            }
        }

        #endregion

        #region Private methods        

        /// <summary>
        /// Событие закрытия прогресса выполнения логики обновления данных
        /// </summary>
        private void progress_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Производим отмену обработки
            worker.CancelAsync();
        }

        /// <summary>
        /// Метода вызова диалога с подтверждением отключения обмена данными с КМ
        /// </summary>
        private bool ShowDisableDataExchangeDialog()
        {
            var message = CreateDisableDataExchangeMessage();
            var approved = Alert.YesNo(parentWindow, message);
            return approved;
        }

        /// <summary>
        /// Метод формирования сообщения для диалога отключения обмена данными с КМ
        /// </summary>
        private string CreateDisableDataExchangeMessage()
        {
            StringBuilder mess = new StringBuilder();
            mess.Append("В результате недавних обновлений данных, которые проводились на этом компьютере были ");
            mess.AppendLine("замечены периодические ошибки, при загрузке судебных актов и черновиков с Bankro.TECH.");
            mess.Append("Для ускорения процесса обновления данных и уменьшения количества ошибок рекомендуем ");
            mess.AppendLine("отключить загрузку информации из системы Bankro.TECH.");
            mess.AppendLine();
            mess.Append("Отключить обмен данными с Bankro.TECH?");
            return mess.ToString();
        }

        /// <summary>
        /// Метод обработки запуска обработки через BackgroudWorker для вынесения долгих операций из основного потока
        /// </summary>
        private void worker_DoWork(object sender, DoWorkEventArgs e)
        {
            IDbConnection connection = null;
            IDbTransaction transaction = null;

            try
            {
                // Открываем соединение с БД
                using (connection = DbConnectionUtils.GetConnectionByConfig())
                {
                    // Подключаемся к бд
                    connection.Open();
                    // All three changes share one transaction: either everything is committed or
                    // everything is rolled back.
                    transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);

                    // ReportProgress runs on the worker thread, and the worker raises
                    // ProgressChanged through the context it was started from.
                    worker.ReportProgress(0, @"Отключение загрузки информации с ИС Bankro.TECH по процедурам, отображающихся на форме настроек обмена данных..");
                    SetFalseGaltenor(transaction, worker);

                    SetFalseInfoBancrotech(transaction, worker);

                    // The steps run in a fixed order. A cancellation check between them skips the
                    // remaining steps but still commits the ones already done.
                    SetFalseShouldSaveClaims(transaction, worker);
                    worker.ReportProgress(100, @"..Отключение загрузки информации с ИС Bankro.TECH завершено.");

                    // This point is also reached after cancellation, so the changes made up to
                    // that moment are committed.
                    transaction.Commit();
                }

                // The result is never read by Process, and errors reach the user only as a
                // progress message.
                e.Result = true;
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при отключении загрузки информации с ИС Bankro.TECH.", ex);
                // The connection may fail before a transaction exists, hence the null-conditional
                // call.
                try
                {
                    transaction?.Rollback();
                }
                catch (Exception rollbackEx)
                {
                    // The connection is already disposed here, which ends the open transaction.
                    log.Warn(rollbackEx.Message, rollbackEx);
                }
                worker.ReportProgress(0, "Ошибка: \"" + ex.Message + "\".");
                e.Result = false;
            }
        }

        /// <summary>
        /// Событие циклического обновления прогрессБара подготовки обработки данных
        /// </summary>
        private void worker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Если отмена обработки не запрошена - выводим сообщение
            if (!worker.CancellationPending)
                Progress.ShowMessage(e.UserState.ToString());
        }

        /// <summary>
        /// Метод отключения обмена с ИС Bankro.TECH для процедуры
        /// </summary>
        private void SetFalseGaltenor(IDbTransaction transaction, BackgroundWorker worker)
        {
            worker.ReportProgress(0, @"  Загрузка списка процедур..");
            // Only procedures returned for this manager are changed, and an empty list skips the
            // loop.
            var manprocGuids = DataExchangeBO.GetManprocIdListByManagerAndGaltenor(managerId, null, transaction);
            worker.ReportProgress(0, @"  ..Загрузка списка процедур прошла успешно.");
            //перебираем GUID процедур
            for (int i = 0; i < manprocGuids.Count; ++i)
            {
                // Checked per procedure, so cancelling stops before the next procedure and leaves
                // the earlier ones already changed within the transaction.
                if (worker.CancellationPending)
                    return;

                Guid manprocGuid = manprocGuids[i];
                worker.ReportProgress(0, $@"  отключение загрузки по процедурам [{i + 1} из {manprocGuids.Count}]..");
                DataExchangeBO.SetFalseGaltenor(manprocGuid, null, transaction);
                worker.ReportProgress(0, @"  ..успешно");
            }
        }

        /// <summary>
        /// Метод отключения согласия с офертой для менеджера
        /// </summary>
        private void SetFalseInfoBancrotech(IDbTransaction transaction, BackgroundWorker worker)
        {
            if (worker.CancellationPending)
                return;

            worker.ReportProgress(0, @"  Загрузка согласий об офертах АУ..");
            DataExchangeDS managerDataExchange = ManagerDataExchangeBO.GetByManagerId(managerId, transaction: transaction);
            worker.ReportProgress(0, @"  ..Загрузка согласий об офертах АУ прошла успешно.");

            // A manager with no row has nothing to switch off.
            if (!managerDataExchange.ManagerDataExchange.Any())
                return;

            // Only the first row is changed.
            DataExchangeDS.ManagerDataExchangeRow managerDataExchangeRow = managerDataExchange.ManagerDataExchange[0];
            managerDataExchangeRow.is_accept_access = false;

            worker.ReportProgress(0, @"  Отключение согласия с офертой на взаимодействие с ИС Bankro.TECH..");
            ManagerDataExchangeBO.UpdateAcceptStatusByManagerId(managerDataExchangeRow, transaction: transaction);
            worker.ReportProgress(0, @"  ..Отключение согласия с офертой на взаимодействие с ИС Bankro.TECH прошло успешно.");
        }

        /// <summary>
        /// Метод отключения загрузки судебных актов для пользователя
        /// </summary>
        private void SetFalseShouldSaveClaims(IDbTransaction transaction, BackgroundWorker worker)
        {
            if (worker.CancellationPending)
                return;

            worker.ReportProgress(0, @"  Загрузка данных пользователя LORDATEC..");
            UserDS user = UserBO.GetById(userId, transaction);
            worker.ReportProgress(0, @"  ..Загрузка данных пользователя LORDATEC прошла успешно.");

            // An unknown user is skipped without error.
            if (!user.User.Any())
                return;

            UserDS.UserRow userRow = user.User[0];

            // With no stored settings there is nothing to switch off, so nothing is written.
            if (userRow.Isdata_exchange_settingsNull() || String.IsNullOrEmpty(userRow.data_exchange_settings))
                return;
            var settings = DataExchangeSettingsSerializer.DeserializeSettings(userRow.data_exchange_settings);
            // Both flags are cleared together, then the whole settings object is serialized back
            // into the same field.
            settings.SkipClaimsWithoutContactData = false;
            settings.ShouldSaveClaims = false;

            userRow.data_exchange_settings = DataExchangeSettingsSerializer.SerializeSettings(settings);

            worker.ReportProgress(0, @"  Отключение загрузки судебных актов и черновиков требований..");
            UserBO.Update(user, transaction, null);
            worker.ReportProgress(0, @"  Отключение загрузки судебных актов и черновиков требований прошло успешно.");
        }

        #endregion
    }
}
