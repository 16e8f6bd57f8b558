using Interop.Mimelio.Base;
using Interop.Mimelio.RegulationContact.Model;
using log4net;
using System;
using System.Net;
using System.Text;
using Newtonsoft.Json;

namespace Interop.Mimelio.RegulationContact
{
    /// <summary>
    /// Контакты органов регулирования
    /// </summary>
    public sealed class RegulationContactAPI : BaseAPI
    {
        /// <summary>
        /// Путь запросов для работы с Органами регулирования
        /// </summary>
        readonly string regulatorPath = "api2";

        /// <summary>
        /// Endpoint name for looking up the regulatory bodies of one debtor.
        /// </summary>
        readonly string requestOrgRegltn = "ko";

        /// <summary>
        /// Endpoint name for listing regulatory bodies of a given type. The type is sent in the
        /// query string.
        /// </summary>
        readonly string requestOrgRegltnByType = "koList";

        /// <summary>
        /// Endpoint name for sending a correction to a regulatory body's data.
        /// </summary>
        readonly string sendCorrectData = "feedback";

        /// <summary>
        /// Окно логов
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(RegulationContactAPI));

        public RegulationContactAPI() : base() { }

        /// <summary>
        /// <param name="token">Ключ использования API</param>
        /// </summary>
        public RegulationContactAPI(string token)
            : base(string.Empty, token, null)
        { }

        /// <summary>
        /// <param name="server">Адрес сервера API</param>
        /// <param name="token">Ключ использования API</param>
        /// </summary>
        public RegulationContactAPI(string server, string token)
            : base(server, token, null)
        { }

        /// <summary>
        /// All three endpoints are appended under Server/api2.
        /// </summary>
        protected override string GetUrl()
        {
            return string.Format("{0}/{1}", Server, regulatorPath);
        }

        /// <summary>
        /// Запрос на корректировку контролирующего органа
        /// </summary>
        /// <param name="type">Тип</param>
        /// <param name="title">Описание корректировки</param>
        /// <param name="address">контактный адрес</param>
        /// <param name="debtor">Информация о должнике</param>
        /// <param name="manager">Информация о арбитражном управляющем</param>
        /// <param name="uid">Уникальный код корректировки</param>
        /// <param name="inn">ИНН отправителя корректировки</param>
        /// <returns>Результат отправки запроса</returns>
        public string SendRegulationContactCorrection(string type, string title, string address, Debtor debtor, Manager manager, string uid, string inn)
        {
            // Never throws. Failures are logged and returned as a Russian error text in place of
            // the server reply, so callers must recognise that text to detect an error.
            try
            {
                string url = string.Format("{0}/{1}", GetUrl(), sendCorrectData);
                string path = string.Format("/?token={0}", this.Token);
                StringBuilder requestString = new StringBuilder();
                // Fields are joined into a form body with their values URL-encoded. ver
                // always comes last, so it has no trailing ampersand.
                requestString.AppendFormat("type={0}&", WebUtility.UrlEncode(type));
                requestString.AppendFormat("title={0}&", WebUtility.UrlEncode(title));
                requestString.AppendFormat("address={0}&", WebUtility.UrlEncode(address));
                // Json.NET honours DataContract, so only DataMember properties are sent, under
                // their Name values.
                requestString.AppendFormat("debtor={0}&", WebUtility.UrlEncode(JsonConvert.SerializeObject(debtor)));
                requestString.AppendFormat("au={0}&", WebUtility.UrlEncode(JsonConvert.SerializeObject(manager)));
                requestString.AppendFormat("uid={0}&", WebUtility.UrlEncode(uid));
                requestString.AppendFormat("inn={0}&", WebUtility.UrlEncode(inn));
                requestString.AppendFormat("ver={0}", Version);
                return this.SendRequest(url, path, requestString.ToString());
            }
            catch (WebException ex)
            {
                // A WebException is logged in full, while any other exception is logged by its
                // message only.
                if(log.IsErrorEnabled)
                    log.ErrorFormat("Ошибка при отправке запроса: {0}", ex);
                return "Ошибка при отправке запроса на корректировку данных контролирующего органа";
            }
            catch (Exception ex)
            {
                if (log.IsErrorEnabled)
                    log.ErrorFormat("Ошибка при отправке запроса: {0}", ex.Message);
                return "Ошибка при отправке запроса на корректировку данных контролирующего органа";
            }
        }

        /// <summary>
        /// Выполняет запрос к API для получения контролируещего органа должника
        /// </summary>
        /// <param name="debtor">Информация о должнике</param>
        /// <returns>Результат выполнения запроса</returns>
        public string GetRegulationContactByDebtor(Debtor debtor)
        {
            try
            {
                string url = string.Format("{0}/{1}", GetUrl(), requestOrgRegltn);
                string path = string.Format("/?token={0}", this.Token);
                StringBuilder requestString = new StringBuilder();
                requestString.AppendFormat("debtor={0}&", WebUtility.UrlEncode(JsonConvert.SerializeObject(debtor)));
                requestString.AppendFormat("ver={0}", Version);
                return this.SendRequest(url, path, requestString.ToString());
            }
            catch (WebException ex)
            {
                if (log.IsErrorEnabled)
                    log.ErrorFormat("Ошибка при отправке запроса: {0}", ex);
                return "Ошибка при отправке запроса на получение данных контролирующих органов для должника";
            }
            catch (Exception ex)
            {
                if (log.IsErrorEnabled)
                    log.ErrorFormat("Ошибка при отправке запроса: {0}", ex.Message);
                return "Ошибка при отправке запроса на корректировку данных контролирующего органа для должника";
            }
        }

        /// <summary>
        /// Выполняет запрос списка контролирующих органов для заданного должника с определённым типом
        /// </summary>
        /// <param name="debtor">Должник</param>
        /// <param name="type">Тип Орг. Регулирования, </param>
        /// <returns>Результат выполнения запроса</returns>
        public string GetRegulationContactByType(Debtor debtor, string type)
        {
            try
            {
                string url = string.Format("{0}/{1}", GetUrl(), requestOrgRegltnByType);
                // Unlike the other calls, type is passed in the query string next to the token
                // rather than in the body.
                string path = string.Format("/?token={0}&type={1}", this.Token, type);
                StringBuilder requestString = new StringBuilder();
                requestString.AppendFormat("debtor={0}&", WebUtility.UrlEncode(JsonConvert.SerializeObject(debtor)));
                requestString.AppendFormat("ver={0}", Version);
                return this.SendRequest(url, path, requestString.ToString());
            }
            catch (WebException ex)
            {
                if (log.IsErrorEnabled)
                    log.ErrorFormat("Ошибка при отправке запроса: {0}", ex);
                return "Ошибка при отправке запроса на получение контроллирующих органов подобных заданному типу";
            }
            catch (Exception ex)
            {
                if (log.IsErrorEnabled)
                    log.ErrorFormat("Ошибка при отправке запроса: {0}", ex.Message);
                return "Ошибка при отправке запроса на получение контролирующих органов подобных заданному типу";
            }
        }
    }
}
