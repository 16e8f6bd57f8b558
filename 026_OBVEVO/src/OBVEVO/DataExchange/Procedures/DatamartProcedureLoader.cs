/*
 * Downloads a manager's procedures from the data mart web API and maps them to active Procedure
 * objects with InAma false. GetProcedures calls GetProcedureStarts, which authenticates through
 * DatamartAuthHelper and then requests the procedure starts. Any WebException becomes an Exception
 * with a Russian message chosen by HTTP status. In enterprise mode, when the helper reports that
 * password authentication is not possible, a non-empty download is cached in the instance and
 * returned by later calls without contacting the server. GetWebExceptionText formats the URL,
 * status and response body of the failure for the log.
 */
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using AMAdmClient = gartaro.datamart.Client;
using System.Net;
using System.Web.Script.Serialization;
using System.Linq;
using System.Text;
using Interop.Datamart;

namespace OBVEVO.DataExchange.Procedures
{
    public class DatamartProcedureLoader
    {
        /// <summary>
        /// The API address is read from Settings once, in the constructor, so a later change to the
        /// setting does not reach an existing loader.
        /// </summary>
        readonly string datamartAPI;
        private string _licenseToken;
        private string _contractNumber;
        private bool _isEnterprise;

        static ILog log = LogManager.GetLogger(typeof(DatamartProcedureLoader));

        public DatamartProcedureLoader(string licenseToken, string contractNumber, bool isEnterprise)
        {
            datamartAPI = Settings.Instance.DatamartAPILink;
            _licenseToken = licenseToken;
            _contractNumber = contractNumber;
            _isEnterprise = isEnterprise;
        }

        /// <summary>
        /// Lives as long as the loader instance. It is written and read only under the enterprise
        /// and non-password condition described below.
        /// </summary>
        private AMAdmClient.ProcedureStart[] cashedProcedureStarts = null;

        public List<Procedure> GetProcedures(ManagerDS.ManagerRow mngRow)
        {
            // The download runs before the INN check below, so a manager without an INN still
            // causes authentication and a request, and then gets an empty list.
            var procStarts = GetProcedureStarts(mngRow);
            string managerInn = string.Empty;
            if (!mngRow.IsinnNull())
			{
                managerInn = mngRow.inn;
			}
            if (String.IsNullOrEmpty(managerInn))
                return new List<Procedure>();

            string efrsbRegnum = string.Empty;
            if (!mngRow.Iselrolor_regnumNull())
			{
                efrsbRegnum = mngRow.elrolor_regnum;
			}
            String managerName = StringUtils.ShortName(mngRow.firstname, mngRow.middlename, mngRow.lastname);
            managerName = managerName.Trim();
            List<Procedure> result = new List<Procedure>();
            foreach (AMAdmClient.ProcedureStart item in procStarts)
            {
                // Entries with no debtor INN are always skipped, in both modes.
                if(String.IsNullOrEmpty(item.ИНН))
                {
                    continue;
                }

                // Enterprise mode keeps an entry only when both its manager INN and its EFRSB
                // number equal the row's values. A row with no registry number compares against
                // the empty string. Other modes keep every entry that has a debtor INN.
                if (_isEnterprise)
                {
                    if (item.m_INN == managerInn && item.m_efrsbNumber == efrsbRegnum)
                    {
                        Procedure procedure = GetProcedureFromDataRow(item, managerName, managerInn);
                        result.Add(procedure);
                    }
                }
                else
                {
                    Procedure procedure = GetProcedureFromDataRow(item, managerName, managerInn);
                    result.Add(procedure);
                }
            }
            return result;
        }

        private AMAdmClient.ProcedureStart[] GetProcedureStarts(ManagerDS.ManagerRow mngRow)
        {
            var client = new AMAdmClient(datamartAPI);
            var datamartAuthHelper = new DatamartAuthHelper(DB.g_Connection);
            // This variable holds the negation of CanAuthByPassword. It is true when the helper
            // reports that password authentication is not available, and the cache is used only
            // then.
            var canAuthByPassWord = !datamartAuthHelper.CanAuthByPassword(mngRow.manager_id);
            // On a cache hit it returns before authenticating, so no network call is made.
            if (canAuthByPassWord && _isEnterprise && cashedProcedureStarts != null)
                return cashedProcedureStarts;

            // AuthDataMart throws on every failure, so the request below is sent only after a
            // successful authentication.
            AuthDataMart(mngRow, client, datamartAuthHelper);

            AMAdmClient.ProcedureStart[] procStarts = null;
            try
            {
                procStarts = client.GetProcedureStarts();
            }
            catch (WebException ex)
            {
                log.ErrorFormat("Ошибка при загрузке списка процедур с витрины данных. {0}", GetWebExceptionText(ex));
                // A WebException without an HTTP response, such as a failed connection, gets the
                // generic network message.
                if (!((ex.Response != null) && (ex.Response is System.Net.HttpWebResponse)))
                {
                    string details = string.Format("{0}.", GetInternetExceptionText());
                    throw new Exception(details, ex);
                }
                
                string causeText = string.Empty;
                HttpWebResponse response = (HttpWebResponse)ex.Response;
                // 401 reports an authorization error, any other 4xx reports bad request arguments,
                // and 5xx reports a server error. Other codes, such as a 3xx, leave causeText
                // empty, so the message ends with an empty cause. For example, 404 gives "Неверные
                // аргументы запроса".
                if (response.StatusCode == HttpStatusCode.Unauthorized)
                {
                    causeText = "Ошибка во время авторизации";
                }
                else if (((int)response.StatusCode >= 400) && ((int)response.StatusCode <= 499))
                {
                    causeText = "Неверные аргументы запроса";
                }
                else if (((int)response.StatusCode >= 500) && ((int)response.StatusCode <= 599))
                {
                    causeText = "Внутренняя ошибка сервера";
                }
                string details1 = string.Format("Ошибка при загрузке списка процедур с витрины данных, причина: {0}.", causeText);
                throw new Exception(details1, ex);
            }

            if (_isEnterprise && canAuthByPassWord)
            {
                // An empty download is not cached, so the next call asks the server again.
                if (procStarts.Length != 0)
                    cashedProcedureStarts = procStarts;
            }
            return procStarts;
        }

        private void AuthDataMart(ManagerDS.ManagerRow mngRow, AMAdmClient client, DatamartAuthHelper datamartAuthHelper)
        {
            try
            {
                // Authentication is handled entirely by the helper, using the stored license
                // token, contract number and mode.
                datamartAuthHelper.AuthBySettings(client, mngRow.manager_id, _licenseToken, _contractNumber, _isEnterprise);
            }
            catch (WebException ex)
            {
                // On a 401, the message depends on whether password authentication was possible:
                // bad login or password, or a rejected license token. Any other HTTP status gets
                // the fixed server-error message, and that exception has no inner exception.
                if (ex.Response != null && ex.Response is System.Net.HttpWebResponse)
                {
                    HttpWebResponse response = (HttpWebResponse)ex.Response;
                    if (response.StatusCode == HttpStatusCode.Unauthorized)
                    {
                        if (datamartAuthHelper.CanAuthByPassword(mngRow.manager_id))
                        {
                            throw new Exception("Не удалось авторизоваться на витрине данных, причина: \"Неверные логин или пароль\".", ex);
                        }
                        throw new Exception("Не удалось авторизоваться на витрине данных с помощью токена электронной лицензии.", ex);
                    }

                    throw new Exception("Ошибка при авторизации на витрине данных, причина: Внутренняя ошибка сервера");
                }
                string details = string.Format("{0}.", GetInternetExceptionText());
                throw new Exception(details, ex);
            }
            catch (Exception ex)
            {
                // This handler catches only non-WebException failures from AuthBySettings, because
                // exceptions thrown inside the sibling catch block are not caught here. Every such
                // failure is reported as a credential or token failure.
                if (datamartAuthHelper.CanAuthByPassword(mngRow.manager_id))
                {
                    throw new Exception("Не удалось авторизоваться на витрине данных, причина: \"Неверные логин или пароль\".", ex);
                }
                throw new Exception("Не удалось авторизоваться на витрине данных с помощью токена электронной лицензии.", ex);
            }
        }

        private Procedure GetProcedureFromDataRow(AMAdmClient.ProcedureStart row, string managerName, string managerInn)
        {
            // ProcedureTypeId and RegistrationDate are not set from the data mart, and IsActive is
            // always true.
            return new Procedure
            {
                CaseNumber = row.CaseNumber,
                DebtorName = row.Наименование,
                Inn = row.ИНН,
                Snils = row.СНИЛС,
                Ogrn = row.ОГРН,

                InAma = false,
                IsActive=true,

                ManagerName = managerName,
                ManagerInn = managerInn,
                DebtorAddress = row.Адрес, 
                CourtName=row.Суд
            };
        }

        public string GetWebExceptionText(System.Net.WebException ex)
        {   
            // A null Response means no reply arrived, so only the fixed network text is returned.
            if (ex.Response != null)
            {
                string url = ex.Response.ResponseUri.ToString();
                // A code of 0 marks a response that is not an HTTP response, and then only the
                // address is written.
                HttpStatusCode code = 0;
                string errorText = null;
                if (ex.Response is System.Net.HttpWebResponse)
                {
                    HttpWebResponse resp = (HttpWebResponse)ex.Response;
                    code = resp.StatusCode;
                    // The body is read only when the content type is not text/html, so error pages
                    // are left out of the log.
                    if (!resp.ContentType.Contains(System.Net.Mime.MediaTypeNames.Text.Html))
                        errorText = GetHttpErrorText(resp);
                }

                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("Адрес: {0}", url);
                if (code != 0)
                {
                    // The code is written both as a number and as the enum name. For example, 503
                    // gives ", Код ответа: 503 ServiceUnavailable".
                    sb.AppendFormat(", Код ответа: {0} {1}", (int)code, code);
                    if (!string.IsNullOrEmpty(errorText))
                        sb.AppendFormat(", Текст ответа: {0}", errorText);
                }
                return sb.ToString();
            }
            else
            {
                return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
            }
        }

        /// <summary>
        /// Reads the whole response body as text. If the stream has already been disposed, it
        /// returns an empty string instead of throwing.
        /// </summary>
        private string GetHttpErrorText(HttpWebResponse resp)
        {
            string errorText = string.Empty;
            try
            {
                System.IO.Stream respStream = resp.GetResponseStream();
                if (respStream.CanRead)
                {
                    using (System.IO.StreamReader reader = new System.IO.StreamReader(respStream))
                    {
                        errorText = reader.ReadToEnd();
                    }
                }
                return errorText;
            }
            catch (ObjectDisposedException)
            {
                return string.Empty;
            }
        }
        private string GetInternetExceptionText()
        {
            return "Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен";
        }
    }
}
