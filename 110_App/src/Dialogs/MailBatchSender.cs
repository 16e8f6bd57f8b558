namespace Dialogs
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;
    using AmaCore;
    using App.Dialogs2;
    using OBVEVO.Domain.Mails;
    using OBVEVO.Domain.Mail.RPSS;
    using OBVEVO.Domain.PacketRequest;

    /// <summary>
    /// Отправитель документов.
    /// </summary>
    public class MailBatchSender
    {
        /// <summary>
        /// Изменение состояния UI.
        /// </summary>
        private readonly Action<string> updateState;

        /// <summary>
        /// Отправка запроса.
        /// </summary>
        private readonly Func<SendLetterRequest, ApiAuthData, SendLetterResponse> apiSendFunction;

        /// <summary>
        /// Аутентификация.
        /// </summary>
        private ApiAuthData apiAuthData;

        /// <summary>
        /// Задачи обработки.
        /// </summary>
        private readonly List<MailSendTask> senderTasks = new List<MailSendTask>();

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="MailBatchSender"/>.
        /// </summary>
        /// <param name="updateState">Изменение состояния UI.</param>
        /// <param name="apiSendFunction">Отправка запроса.</param>
        public MailBatchSender(Action<string> updateState, Func<SendLetterRequest, ApiAuthData, SendLetterResponse> apiSendFunction)
        {
            this.updateState = updateState;
            this.apiSendFunction = apiSendFunction;
        }

        /// <summary>
        /// Метод добавления писем на отправку.
        /// </summary>
        /// <param name="email">Отправляемое письмо.</param>
        /// <param name="managerInfo">Информация по отправителю.</param>
        public void Enqueue(MailOutInfo email, ManagerInfo managerInfo)
        {
            // Credentials are taken from the first enqueued manager only and shared by every later
            // task; later managerInfo credentials are ignored.
            if (this.apiAuthData == null)
            {
                this.apiAuthData = new ApiAuthData
                {
                    ID = managerInfo.RpssApiId,
                    Token = AuthDialogService.Decrypt(managerInfo.RpssApiToken)
                };
            }

            MailSendTask senderTask = new MailSendTask(
                email, managerInfo, this.apiAuthData, this.apiSendFunction, this.senderTasks.Count + 1);

            this.senderTasks.Add(senderTask);
        }

        /// <summary>
        /// Метод отправки писем.
        /// </summary>
        public void SendAll()
        {
            this.updateState(this.GetStartLog());

            List<Task> sendTasks = new List<Task>();

            foreach (MailSendTask sender in this.senderTasks)
            {
                // The continuation is attached before Start so its logging is in place when the
                // send finishes; WaitAll waits on the continuations, so all result logs are
                // written before the summary.
                sendTasks.Add(sender.ContinueWith(this.UploadSend));
                this.updateState(this.GetSendCurrentLog(sender.GetIndex(), sender.GetMailOut().DocumentName));
                // Tasks start one after another without waiting, so sends run concurrently and
                // their result lines may interleave in any order.
                sender.Start();
            }

            Task.WaitAll(sendTasks.ToArray());

            this.updateState(Environment.NewLine);
            this.updateState(
                this.GetCompleteLog(
                this.senderTasks.Count(sender => !sender.IsFaulted && sender.Result != null && sender.Result.IsOK),
                this.senderTasks.Count(sender => sender.IsFaulted || sender.Result == null || !sender.Result.IsOK)));
        }

        /// <summary>
        /// Получение формы слова для количества.
        /// </summary>
        /// <param name="index">Количество.</param>
        /// <returns>Форма слова.</returns>
        private string GetLogIndex(int index)
        {
            // The three forms follow the usual pattern of one, few and many, chosen by count.
            return TextUtils.SelectPluralForm(index, new[] { "Часть 1c", "Часть 1c", "Частей 1c" });
        }

        /// <summary>
        /// Получение текущего лога запуска.
        /// </summary>
        /// <returns>Текст лога.</returns>
        private string GetStartLog()
        {
            return this.GetTimeAndText("Старт процесса", string.Format("отправим {0} писем", this.senderTasks.Count));
        }

        /// <summary>
        /// Получение текущего лога запуска.
        /// </summary>
        /// <param name="index">Порядковый номер.</param>
        /// <param name="documentName">Имя документа.</param>
        /// <returns>Текст лога.</returns>
        private string GetSendCurrentLog(int index, string documentName)
        {
            return this.GetTimeAndText("Начали обработку", string.Format("письмо {0}: {1}", index, documentName));
        }

        /// <summary>
        /// Получение успешного лога.
        /// </summary>
        /// <param name="index">Порядковый номер.</param>
        /// <returns>Текст лога.</returns>
        private string GetSendOkLog(int index)
        {
            return this.GetTimeAndText("Удачно отправлено", string.Format("письмо {0}", index));
        }

        /// <summary>
        /// Получение ошибочного лога.
        /// </summary>
        /// <param name="index">Порядковый номер.</param>
        /// <param name="error">Ошибка.</param>
        /// <returns>Текст лога.</returns>
        private string GetSendErrorLog(int index, string error)
        {
            return this.GetTimeAndText("Ошибка отправки", string.Format("письмо {0}: {1}", index, error));
        }

        /// <summary>
        /// Итоговый лог.
        /// </summary>
        /// <param name="successCount">Количество успешных.</param>
        /// <param name="errorCount">Количество с ошибками.</param>
        /// <returns>Текст лога.</returns>
        private string GetCompleteLog(int successCount, int errorCount)
        {
            return string.Format(
                "{0} {1} отправлено успешно, {2} {3} завершилось с ошибками",
                successCount,
                this.GetLogIndex(successCount),
                errorCount,
                this.GetLogIndex(errorCount));
        }

        /// <summary>
        /// Метод получения текста для отображения в журнале.
        /// </summary>
        /// <param name="type">Тип сообщения.</param>
        /// <param name="text">Текст сообщения.</param>
        /// <returns>Текст.</returns>
        private string GetTimeAndText(string type, string text)
        {
            return string.Format("{0}. {1} - {2}", DateTime.Now, type, text);
        }

        /// <summary>
        /// Завершение загрузки.
        /// </summary>
        /// <param name="t">Результат задачи.</param>
        private void UploadSend(Task<SendLetterResponse> t)
        {
            // Only continuations of MailSendTask carry an index to log; other tasks are ignored.
            if (null == t as MailSendTask)
            {
                return;
            }

            MailSendTask sender = (MailSendTask)t;

            if (sender.IsCanceled)
            {
                return;
            }

            // Ошибки
            if (sender.IsFaulted)
            {
                // The logged text is the AggregateException message, not that of the inner
                // exception.
                this.updateState(this.GetSendErrorLog(sender.GetIndex(), t.Exception.Message));
                return;
            }

            if (t.Result.IsOK)
            {
                this.updateState(this.GetSendOkLog(sender.GetIndex()));
            }
            else
            {
                this.updateState(this.GetSendErrorLog(sender.GetIndex(), t.Result.Message));
            }
        }
    }
}
