using valvinia.rams;
using log4net;
using System;
using System.Threading;

namespace MIRENOR.App.Core.RAMS
{
    /// <summary>
    /// Класс для отправки статистики на витрину
    /// </summary>
    internal class RAMSStatisticSender
    {
        /// <summary>
        /// Логгер
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(RAMSStatisticSender));
        /// <summary>
        /// Единственный экземпляр
        /// </summary>
        private static RAMSStatisticSender _instance;

        /// <summary>
        /// Lazy singleton without locking; two threads reading at the same time may each create an
        /// instance.
        /// </summary>
        public static RAMSStatisticSender Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new RAMSStatisticSender();
                }
                return _instance;
            }
        }

        /// <summary>
        /// URL витрины
        /// </summary>
        public string RamsUrl { private get; set; } = "https://rams.example/";
        /// <summary>
        /// Клиент для работы с витриной
        /// </summary>
        private Client _ramsClient;

        /// <summary>
        /// РАМСС токен
        /// </summary>
        public string Token { private get; set; }
        /// <summary>
        /// Номер контракта
        /// </summary>
        public string ContractNumber { private get; set; }

        /// <summary>
        /// Отправка статистики
        /// </summary>
        /// <param name="dInn">Дополнительный ИНН</param>
        /// <param name="dOgrn">Дополнительный ОГРН</param>
        /// <param name="dSnils">Дополнительный СНИЛС</param>
        /// <param name="section">Раздел из которого происходит запрос</param>
        public void SendStatistic(string dInn, string dOgrn, string dSnils,
            RAMSStatisticsSections section)
        {
            try
            {
                // The send runs on a pool thread so the UI is not blocked; this catch only covers
                // failures to queue the work, not failures while sending.
                ThreadPool.QueueUserWorkItem(obj =>
                    SendStatisticToDatamart(dInn, dOgrn, dSnils, section));
            }
            catch (Exception ex)
            {
                _log.Debug($"Произошла ошибка при отправке статистики на витрину данных", ex);
            }
        }

        /// <summary>
        /// Отправляем запрос на RAMS
        /// </summary>
        /// <param name="dInn">Дополнительный ИНН</param>
        /// <param name="dOgrn">Дополнительный ОГРН</param>
        /// <param name="dSnils">Дополнительный СНИЛС</param>
        /// <param name="section">Раздел из которого происходит запрос</param>
        private void SendStatisticToDatamart(string dInn, string dOgrn, string dSnils, 
            RAMSStatisticsSections section)
        {
            try
            {
                // The client is made once on first send with the RamsUrl current at that moment;
                // changing RamsUrl afterwards does not affect it.
                if (_ramsClient == null)
                {
                    _ramsClient = new Client(RamsUrl);
                }

                var sectionStr = ((int)section).ToString();
                _log.DebugFormat("Отправка статистики на витрину, ИНН: \"{0}\", ОГРН: \"{1}\", СНИЛС: \"{2}\", Код раздела: \"{3}\", Ссылка на витрину: \"{4}\"",
                        dInn, dOgrn, dSnils, sectionStr, RamsUrl);
                // ContractNumber and Token are read when the work item runs, not when
                // SendStatistic was called.
                _ramsClient.UsingProcedure(dInn, dOgrn, dSnils, ContractNumber, Token, sectionStr);
                _log.Debug($"Отправка статистики завершилась успешно");
            } 
            catch (Exception ex)
            {
                // Sending errors are logged at Debug level only and never reach the user or the
                // caller.
                _log.Debug($"Произошла ошибка при отправке статистики на витрину данных", ex);
            }
        }
    }
}
