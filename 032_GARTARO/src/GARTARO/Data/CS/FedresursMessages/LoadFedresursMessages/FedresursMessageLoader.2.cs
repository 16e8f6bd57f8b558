using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages.DataSet;
using App.Reporting.Meetings;
using c = Interop.Mimelio.efrsb;
using log4net;
using OBVEVO.Common;
using OBVEVO.Domain.Efrsb;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Text;
using Interop.Mimelio.efrsb;

namespace GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages
{
    /// <summary>
    /// Загрузчик сообщений фед ресурс, общая логика загрузки сообщений и сохранения их в бизнес уровне.
    /// </summary>
    public class FedresursMessageLoader
    {
        /// <summary>
        /// Логгер
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(FedresursMessageLoader));

        /// <summary>
        /// Ошибка при первоначальной загрузке информации о должниках из базы данных
        /// Аргументы:
        ///     Exceptio ex - выброшенная исключительная ситуация
        /// </summary>
        public event Action<Exception> FailedDebtorDataLoad;

        /// <summary>
        /// Ошибка при сохранении сообщений в базе данных
        /// Аргументы:
        ///     Exceptio ex - выброшенная исключительная ситуация
        /// </summary>
        public event Action<Exception> FailedMessagesSave;

        /// <summary>
        /// Непредвиденная ошибка в бизнес уровне
        /// Аргументы:
        ///     Exceptio ex - выброшенная исключительная ситуация
        /// </summary>
        public event Action<Exception> UnexpectedError;

        /// <summary>
        /// Ошибка загрузки сообщений с портала mimelio.ru
        /// Аргументы:
        ///     WebException ex - выброшенная исключительная ситуация
        /// </summary>
        public event Action<WebException> FailedLoadMessages;

        /// <summary>
        /// Событие, срабатывающее перед начала загрузки сообщений для должников
        /// Аргументы:
        ///     int debtorsCount - количество должников для которых осуществляется загрузка сообщений
        /// </summary>
        public event Action<int> StartLoadMessagesByDebtors;

        /// <summary>
        /// Событие, срабатывающее перед началом загрузки сообщений по пакетам
        /// </summary>
        public event Action<int> StartLoadMessages;

        /// <summary>
        /// Событие выполнения загрузки сообщений по пакетам
        /// </summary>
        public event Action FinishedLoadMessages;

        /// <summary>
        /// Событие выполнения загрузки сообщений для должников
        /// </summary>
        public event Action FinishedLoadMessagesByDebtors;

        /// <summary>
        /// Событие после сохранения пакета сообщений. 
        /// Передаются аргументы: int messagesCount - кол-во сохраненных сообщений для последнего сохраненного пакета messagesCount,
        /// string debtorName - кол-во сохраненных сообщений для должника
        /// </summary>
        public event Action<int, string> SavedMessages;

        /// <summary>
        /// Соединение с бд
        /// </summary>
        private readonly IDbConnection conn;

        public FedresursMessageLoader(IDbConnection conn)
        {
            this.conn = conn;
        }

        /// <summary>
        /// Загружает сообщения с портала mimelio.ru для конкретного должника и количество из них сохраняет в базе данных, с учетом прав пользователя
        /// </summary>
        /// <param name="debtorId">Идентификатор должника для которого необходимо загрузить сообщения</param>\
        /// <param name="managerId">Идентификатор менеджера</param>
        /// <param name="Token">Ключ подключения к api mimelio.ru</param>
        public void LoadMessages(Guid debtorId, Guid managerId, string token)
        {

            // The saved message count from the batch overload is discarded here.
            LoadMessages(new Guid[] { debtorId }, managerId, token);
        }


        /// <summary>
        /// Загружает сообщения с портала mimelio.ru для для должников и количество из них сохраняет в базе данных, с учетом прав пользователя
        /// </summary>
        /// <param name="debtorId">Идентификаторы должников для которого необходимо загрузить сообщения</param>
        /// <param name="managerId">Идентификатор менеджера</param>
        /// <param name="Token">Ключ подключения к api mimelio.ru</param> 
        public int LoadMessages(IEnumerable<Guid> debtorIds, Guid managerId, string token)
        {
            var c = new Client();
            c.license_token = token;
            // base_url is static, so this sets the address for every Client in the process, not
            // only this instance.
            Client.base_url = OBVEVO.Common.Settings.Instance.BaseEfrsbUrl;

            var savedMessageCount = 0;
            // A batch of exactly this size means the server may hold more, so the loop asks again.
            // A smaller batch is taken as the last one.
            var packageSize = 100;

            var fedresursMessageDAO = new EfrsbMessageDao(conn);
            FedresursDebtorDS fedresursDebtorDataSet = null;
            string managerINN = string.Empty;
            List<Запрос_сообщений_по_должнику> fedresursDebtorCriteriesList = null;
            try
            {
                // Any DAOException from these three calls ends the run at once with 0, before any
                // start or finish event is raised.
                fedresursDebtorDataSet = fedresursMessageDAO.LoadDebtors(debtorIds);
                managerINN = fedresursMessageDAO.GetManagerInn(managerId);
                fedresursDebtorCriteriesList = ConvertDebtorDataSetInCriteriesList(fedresursDebtorDataSet);
            }
            catch (DAOException e)
            {
                log.Error("Произошла ошибка при загрузке информации о должниках, для загрузки объявлений ЕФРСБ с сайта mimelio.ru", e);
                FailedDebtorDataLoad?.Invoke(e);
                return 0;
            }

            try
            {
                // Starts equal to packageSize so the loop always runs at least once.
                var requestsCount = packageSize;

                StartLoadMessagesByDebtors?.Invoke(fedresursDebtorCriteriesList.Count);

                while (requestsCount == packageSize)
                {
                    StartLoadMessages?.Invoke(packageSize);

                    Dictionary<string, List<ProcedurePlainMessage>> debtorAndMessages = null;

                    // The literal 100 is the batch size and has to match packageSize, or the loop
                    // condition no longer detects the last batch.
                    debtorAndMessages = c.GetNewMessages2(fedresursDebtorCriteriesList, 100);


                    FinishedLoadMessages?.Invoke();

                    // Counts every message returned, including those dropped later by the manager
                    // filter, so filtering never ends paging early.
                    requestsCount = debtorAndMessages.Sum(m => m.Value.Count);

                    foreach (var сriterion in fedresursDebtorCriteriesList)
                    {
                        var maxClientRevision = -1;
                        List<ProcedurePlainMessage> messages = null;
                        debtorAndMessages.TryGetValue(сriterion.id, out messages);

                        var fedMessages = new List<FedresursMessageRecord>();
                        if (messages != null)
                        {
                            maxClientRevision = messages.Max(m => m.Revision);
                            // Moves the cursor past the newest revision received, before
                            // filtering, so the next request skips this batch. Example: revisions
                            // 5, 9 and 7 make the next request ask for revisions greater than 9.
                            сriterion.revision_greater_than = maxClientRevision;

                            var debtorIdGuid = new Guid(сriterion.id);

                            fedMessages = ConvertProcedurePlainMessagesInFedresursMessages(debtorIdGuid, messages, managerINN);
                        }

                        // Nothing is saved and no event is raised when no message matched the
                        // manager.
                        if (fedMessages.Count > 0)
                        {
                            // A failed save returns 0 and raises FailedMessagesSave. The loop goes
                            // on with the next debtor.
                            var count = SaveFedresursMessagesToDatabase(fedresursMessageDAO, fedMessages);
                            savedMessageCount += count;

                            if (SavedMessages != null)
                            {
                                var debtorId = new Guid(сriterion.id);

                                var debtor = fedresursDebtorDataSet.FedresursDebtor.FirstOrDefault(d => d.debtor_id == debtorId);
                                var debtorName = debtor.debtor_name;

                                SavedMessages?.Invoke(count, debtorName);
                            }
                        }
                    }
                }
            }
            catch (WebException e)
            {
                LogLoadWebException(e);

                FailedLoadMessages?.Invoke(e);
            }
            catch (Exception e)
            {
                log.Error("Произошла непредвиденная ошибка при загрузке объявлений ЕФРСБ с сайта mimelio.ru.", e);
                UnexpectedError?.Invoke(e);
            }

            // Raised after success and after either caught error, but not after the early return
            // on debtor load failure.
            FinishedLoadMessagesByDebtors?.Invoke();

            return savedMessageCount;
        }

        /// <summary>
        /// Преобразоать набор данных с информацией о должниках в список запросов должника, для отправки на сервер для получения новых сообщений
        /// </summary>
        /// <param name="fedresursDebtorDataSet">Набор данных с информацией о должниках</param>
        private List<c.Запрос_сообщений_по_должнику> ConvertDebtorDataSetInCriteriesList(FedresursDebtorDS fedresursDebtorDataSet)
        {
            var requests = new List<c.Запрос_сообщений_по_должнику>();
            foreach (var debtorRow in fedresursDebtorDataSet.FedresursDebtor)
            {
                var request = new c.Запрос_сообщений_по_должнику()
                {
                    id = debtorRow.debtor_id.ToString(),
                    ИНН = debtorRow.inn,
                    ОГРН = debtorRow.ogrn,
                    СНИЛС = debtorRow.snils.Replace("-", "").Replace(" ", ""),
                    revision_greater_than = debtorRow.revision
                };
                requests.Add(request);
            }
            return requests;
        }

        /// <summary>
        /// Преобразовать информацию сообщения моделей, для сохранения в бд
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="messages">Сообщения объявлений, полученных с mimelio.ru</param>
        /// <param name="managerInn">ИНН менеджера</param>
        private List<FedresursMessageRecord> ConvertProcedurePlainMessagesInFedresursMessages(Guid debtorId, List<ProcedurePlainMessage> messages, string managerInn)
        {
            var fedresursMessages = new List<FedresursMessageRecord>();
            foreach (var m in messages)
            {
                var mData = MessageData.ReadFromXmlText(m.Body);
                var managerINNOnMessage = false;

                // Обрабатываем особо случай сообщений о ликвидации. Когда в них нет информации о менеджере и менеджер проставлен только в информации о лице, опубликовавшем сообщение.
                managerINNOnMessage = CheckManagerInnOnMessage(mData, managerInn);

                // Отфильтровываем сообщения, чтобы сохранились только для конкретного менеджера
                if (managerINNOnMessage)
                {
                    var message = new FedresursMessageRecord();
                    message.Revision = m.Revision;
                    message.Body = m.Body;
                    // The arbitral decree type is parsed from the raw XML body, not from mData.
                    message.MessageArbitralDecreeType = (short)EfrsbMessageParseHelper.GeTArbitralDecreeTypeFromXML(message.Body);
                    message.MessageGuid = mData.MessageGUID;
                    message.PublishDate = mData.PublishDate;
                    message.MessageType = mData.MessageInfo.MessageType;
                    message.MessageNumber = mData.Number;

                    message.DebtorId = debtorId;
                    fedresursMessages.Add(message);
                }
            }

            return fedresursMessages;
        }

        /// <summary>
        /// Проверяет наличие данных менеджера в сообщении
        /// </summary>
        /// <param name="messageData">Данные сообщения с mimelio.ru</param>
        /// <param name="managerInn">ИНН менеджера</param>
        private bool CheckManagerInnOnMessage(MessageData messageData, string managerInn)
        {
            if (messageData != null)
            {
                bool managerOnMessage = false;
                if (messageData.PublisherInfo != null && messageData.PublisherInfo.ArbitrManager != null)
                {
                    managerOnMessage = messageData.PublisherInfo.ArbitrManager.INN == managerInn;
                }

                bool managerInfoOnMessage = false;
                if (messageData.ManagerPublisher != null)
                {
                    managerInfoOnMessage = messageData.ManagerPublisher.Inn == managerInn;
                }

                // Either source matching is enough. When mData is null, the message is always
                // rejected.
                return managerOnMessage || managerInfoOnMessage;
            }
            else
                return false;
        }

        /// <summary>
        /// Сохраняет сообщения в базе данных
        /// </summary>
        /// <param name="dao">Dao сообщений</param>
        /// <param name="messages">Сообщения для сохрангения</param>
        /// <returns>Количество сохраненных успешно сообщений в базе данных</returns>
        private int SaveFedresursMessagesToDatabase(EfrsbMessageDao dao, List<FedresursMessageRecord> messages)
        {
            try
            {
                dao.SaveMessages(messages);
                return messages.Count;
            }
            catch (DAOException e)
            {
                log.Error(e.Message, e);
                FailedMessagesSave?.Invoke(e);
                return 0;
            }
        }

        /// <summary>
        /// Записывает в лог ошибку
        /// </summary>
        /// <param name="ex">Исключение, которое произошло при загрузке сообщений с сайта mimelio.ru</param>
        private void LogLoadWebException(WebException ex)
        {
            // No response means the server never replied, so only a connectivity message is
            // logged.
            if (ex.Response != null)
            {
                var response = (HttpWebResponse)ex.Response;
                var responseUri = response.ResponseUri.ToString();
                var responseStatusCode = (int)response.StatusCode;

                var message = new StringBuilder();
                message.Append("Ошибка при загрузке объявлений ЕФРСБ. ");
                message.AppendFormat(" Ссылка: {0}", responseUri);
                message.AppendFormat(", Код ответа: {0}", responseStatusCode);
                var responseContent = GetRespoonseContent(response);
                message.AppendFormat(", Ответ: {0}", responseContent);
                message.Append(".");

                log.Error(message.ToString(), ex);
            }
            else
            {
                var message = "Ошибка при загрузке объявлений ЕФРСБ. Проблемы с подключением к сети \"Интернет\".";
                log.Error(message, ex);
            }
        }

        /// <summary>
        /// Получить ответ с сервера в виде строки
        /// </summary>
        /// <param name="response">Ответ с сервера</param>
        private string GetRespoonseContent(HttpWebResponse response)
        {
            var builder = new StringBuilder();
            try
            {
                // Caps the logged body at 100 lines, so a large error page cannot flood the log.
                const int MAX_CONTENT_LINE = 100;
                using (var reader = new System.IO.StreamReader(response.GetResponseStream()))
                {
                    for (var i = 0; !reader.EndOfStream && i < MAX_CONTENT_LINE; i++)
                    {
                        // ReadLine drops line breaks, so the lines are joined with no separator.
                        builder.Append(reader.ReadLine());
                    }
                }
            }
            catch (Exception)
            { }
            return builder.ToString();
        }
    }
}
