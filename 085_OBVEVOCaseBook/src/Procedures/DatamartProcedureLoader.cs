/*
 * Loads one manager's bankruptcy procedures from the data mart and turns them into Procedure
 * models. GetProcedures calls ReadProcedureStartes, which authenticates through AuthDatamart and
 * then fetches procedure starts. GetProcedures then filters the starts by the manager's identity
 * and maps each through CreateProcedure. In enterprise mode, when password login is not available,
 * the first non-empty result is cached in the instance and reused on later calls. Network and
 * authorization failures are logged and rethrown as plain Exception objects whose messages are
 * chosen from the HTTP status.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using Interop.Datamart;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using ProcedureStart = gartaro.datamart.Client.ProcedureStart;

namespace OBVEVO.CaseBook.Procedures
{
    /// <summary>
    /// Загрузчик процедур с витрины данных.
    /// </summary>
    public class DatamartProcedureLoader
    {
        /// <summary>
        /// Адрес API с витрины данных.
        /// </summary>
        private readonly string datamartApiLink;
        /// <summary>
        /// Токен электронной лицензии.
        /// </summary>
        private string m_licenseToken;
        /// <summary>
        /// Номер контракта(соглашения) на обслуживание в ОТ "Финансовый управляющий" 
        /// </summary>
        string m_contractNumber;
        /// <summary>
        /// Признак лицензии 'Ассоциация Менеджеров Корпоративная'
        /// </summary>
        bool isEnterprise;
        /// <summary>
        /// Кэшированный результат запроса к вычитке к витрине данных при использовании корпоративной версии приложения.
        /// </summary>
        private ProcedureStart[] corporateCachedDatamartProcedures = null;

        /// <summary>
        /// Shared by every instance; it logs the detailed web error text before the user-facing
        /// exception is thrown.
        /// </summary>
        private static ILog logger = LogManager.GetLogger(typeof(DatamartProcedureLoader));

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="DatamartProcedureLoader"/>. 
        /// </summary>
        /// <param name="licenseToken">Токен электронной лицензии.</param>
        public DatamartProcedureLoader(string licenseToken, string contractNumber, bool isEnterprise)
        {
            // The API address is read from settings once, at construction, so a later settings
            // change does not reach an existing loader.
            this.datamartApiLink = Settings.Instance.DatamartAPILink;
            this.m_licenseToken = licenseToken;
            this.m_contractNumber = contractNumber;
            this.isEnterprise = isEnterprise;
        }

        /// <summary>
        /// Загружает процедуры с витрины данных.
        /// </summary>
        /// <exception cref="System.Exception">Возникает в случае каких-либо проблем с интернетом, авторизацией на витрине данных и т.д.</exception>
        public List<Procedure> GetProcedures(ManagerDS.ManagerRow mngRow)
        {
            // Any authorization or network failure surfaces here as the Exception built in
            // ReadProcedureStartes or AuthDatamart.
            IEnumerable<ProcedureStart> datamartProcedures = ReadProcedureStartes(mngRow); // Загружаем случаи с витрины данных
            string manngerInn = string.Empty;
            if (!mngRow.IsinnNull())
            {
                manngerInn = mngRow.inn;
            }
            // A manager without an INN gets an empty list, not an error.
            if (string.IsNullOrEmpty(manngerInn))
                return new List<Procedure>();

            // The registration number stays empty when the row has none; in enterprise mode only
            // starts with an equal m_efrsbNumber can then match.
            string efrsbNumber = string.Empty;
            if (!mngRow.Iselrolor_regnumNull())
            {
                efrsbNumber = mngRow.elrolor_regnum;
            }

            string mngName = StringUtils.ShortName(mngRow.firstname, mngRow.middlename, mngRow.lastname);
            mngName = mngName.Trim();

            List<Procedure> procedure = new List<Procedure>();
            foreach (var ps in datamartProcedures)
            {
                // In both modes, starts whose debtor identification carries no ИНН are skipped.
                if (string.IsNullOrEmpty(((gartaro.datamart.Client.Идентифицирующие_реквизиты_должника)ps).ИНН))
                    continue;
                // In enterprise mode only starts whose m_INN and m_efrsbNumber equal this
                // manager's INN and registration number are kept; otherwise every start with a
                // debtor ИНН is kept.
                if (isEnterprise)
                {
                    if (ps.m_INN == manngerInn && ps.m_efrsbNumber == efrsbNumber)
                    {
                        Procedure p = CreateProcedure(ps, mngName, manngerInn);
                        procedure.Add(p);
                    }
                }
                else
                {
                    Procedure p = CreateProcedure(ps, mngName, manngerInn);
                    procedure.Add(p);
                }
            }
            return procedure;
        }

        /// <summary>
        /// Чтение случаев с витрины данных.
        /// </summary>
        private ProcedureStart[] ReadProcedureStartes(ManagerDS.ManagerRow mngRow)
        {
            var client = new gartaro.datamart.Client(datamartApiLink);

            var authHelper = new DatamartAuthHelper(DB.g_Connection);
            // needAuth is true when the manager cannot log in by password. Only that case is
            // cached.
            bool needAuth = !authHelper.CanAuthByPassword(mngRow.manager_id);

            // Returns the cached array without contacting the server. The cache lives as long as
            // this loader and nothing in this class clears it.
            if (needAuth && isEnterprise == true && corporateCachedDatamartProcedures != null)
            {
                return corporateCachedDatamartProcedures;
            }
            else
            {
                // Authentication must happen on this client before GetProcedureStarts. Its
                // failures are thrown from AuthDatamart and never reach the catch below.
                AuthDatamart(mngRow, client, authHelper);
                ProcedureStart[] procedureStarts = null;
                
                try
                {
                    procedureStarts = client.GetProcedureStarts();
                }
                catch (WebException ex)
                {
                    logger.ErrorFormat("Ошибка при загрузке списка процедур с витрины данных. {0}", GetWebExceptionText(ex));

                    // With no HTTP response the request got no answer, so the generic connection
                    // message is used.
                    if (ex.Response == null || ex.Response is HttpWebResponse == false)
                    {
                        string reason = string.Format("{0}.", GetOtherWebExceptionStatusText());
                        throw new Exception(reason, ex);
                    }
                    HttpWebResponse response = (HttpWebResponse)ex.Response;
                    string text = string.Empty;
                    // Status mapping, for example: 401 gives the authorization text, 404 the
                    // bad-arguments text and 503 the server-error text. A code outside 400–599
                    // leaves the reason empty.
                    if (response.StatusCode == HttpStatusCode.Unauthorized)
                    {
                        text = "Ошибка во время авторизации";
                    }
                    else
                    {
                        if ((int)response.StatusCode >= 400 && ((int)response.StatusCode) <= 499)
                            text = "Неверные аргументы запроса";
                        else
                        {
                            if ((int)response.StatusCode >= 500 && ((int)response.StatusCode) <= 599)
                                text = "Внутренняя ошибка сервера";
                        }
                    }

                    string errMsg = string.Format("Ошибка при загрузке списка процедур с витрины данных, причина: {0}.", text);
                    throw new Exception(errMsg, ex);
                }
                
                // Only a non-empty result is cached, so an empty answer makes the next call query
                // the server again.
                if (isEnterprise && needAuth && procedureStarts.Length > 0)
                {
                    corporateCachedDatamartProcedures = procedureStarts;
                }
                return procedureStarts;
            }
        }

        /// <summary>
        /// Аутентификация на витрине данных.
        /// </summary>
        private void AuthDatamart(ManagerDS.ManagerRow mngRow, gartaro.datamart.Client datamartClient, DatamartAuthHelper authHelper)
        {
            // Every failure is rethrown as a plain Exception. The message depends on the HTTP
            // status and on whether password login is configured for the manager.
            try
            {
                authHelper.AuthBySettings(datamartClient, mngRow.manager_id, m_licenseToken, m_contractNumber, isEnterprise);
            }
            catch (WebException ex)
            {
                if (ex.Response != null && ex.Response is HttpWebResponse)
                {
                    HttpWebResponse resp = (HttpWebResponse)ex.Response;
                    if (resp.StatusCode == HttpStatusCode.Unauthorized)
                    {
                        // A 401 is blamed on the login and password when password login is
                        // available, and otherwise on the license token.
                        if (authHelper.CanAuthByPassword(mngRow.manager_id))
                        {
                            throw new Exception("Не удалось авторизоваться на витрине данных, причина: \"Неверные логин или пароль\".", ex);
                        }
                        else
                        {
                            throw new Exception("Не удалось авторизоваться на витрине данных с помощью токена электронной лицензии.", ex);
                        }
                    }
                    else
                    {
                        // Any HTTP status other than 401 is reported as a server error, and this
                        // exception carries no inner exception.
                        throw new Exception("Ошибка при авторизации на витрине данных, причина: Внутренняя ошибка сервера");
                    }
                }
                // Reached when the WebException carries no HTTP response.
                string reason = string.Format("{0}.", GetOtherWebExceptionStatusText());
                throw new Exception(reason, ex);
            }
            catch (Exception ex)
            {
                // Exceptions thrown inside the WebException handler are not caught here, because
                // C# matches catch clauses only against exceptions from the try block. This clause
                // handles every other failure of AuthBySettings.
                if (authHelper.CanAuthByPassword(mngRow.manager_id))
                {
                    throw new Exception("Не удалось авторизоваться на витрине данных, причина: \"Неверные логин или пароль\".", ex);
                }
                else
                {
                    throw new Exception("Не удалось авторизоваться на витрине данных с помощью токена электронной лицензии.", ex);
                }
            }
        }

        /// <summary>
        /// Конвертация DTO процесуры в полноценную модель.
        /// </summary>
        private Procedure CreateProcedure(ProcedureStart p, string mngName, string mngInn)
        {
            // The debtor identity fields come from explicit conversions of the start to the debtor
            // and debtor-identification types. Every fresh load gets InAma false and IsActive
            // true.
            Procedure procedure = new Procedure
            {
                CaseNumber = p.CaseNumber,
                DebtorName = ((gartaro.datamart.Client.Должник)p).Наименование,
                Inn = ((gartaro.datamart.Client.Идентифицирующие_реквизиты_должника)p).ИНН,
                Snils = ((gartaro.datamart.Client.Идентифицирующие_реквизиты_должника)p).СНИЛС,
                Ogrn = ((gartaro.datamart.Client.Идентифицирующие_реквизиты_должника)p).ОГРН,
                InAma = false,
                IsActive = true,
                ManagerName = mngName,
                ManagerInn = mngInn,
                DebtorAddress = p.Адрес,
                CourtName = p.Суд
            };

            return procedure;
        }

        /// <summary>
        /// Builds a log line such as "Адрес: &lt;uri&gt;, Код ответа: 404 NotFound, Текст ответа:
        /// &lt;body&gt;". The status part is dropped when no HTTP status is known (the default, 0).
        /// The body is left out for HTML responses or when it is empty.
        /// </summary>
        public string GetWebExceptionText(WebException ex)
        {
            if (ex.Response != null)
            {
                string sourceUri = ex.Response.ResponseUri.ToString();
                System.Net.HttpStatusCode httpStatusCode = default;
                string description = null;
                if (ex.Response is System.Net.HttpWebResponse)
                {
                    var resp = (System.Net.HttpWebResponse)ex.Response;
                    httpStatusCode = resp.StatusCode;
                    // HTML bodies are skipped, which keeps error pages out of the log text.
                    if (!resp.ContentType.Contains("text/html"))
                    {
                        description = GetTextFromResponse(resp);
                    }
                }
                var strBuilder = new System.Text.StringBuilder();
                strBuilder.AppendFormat("Адрес: {0}", sourceUri);
                if (httpStatusCode != default)
                {
                    strBuilder.AppendFormat(", Код ответа: {0} {1}", (int)httpStatusCode, httpStatusCode);
                    if (!string.IsNullOrEmpty(description))
                    {
                        strBuilder.AppendFormat(", Текст ответа: {0}", description);
                    }
                }
                return strBuilder.ToString();
            }

            return "Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.";
        }

        /// <summary>
        /// Reads the whole response body as text; a stream that is already disposed yields an empty
        /// string.
        /// </summary>
        private string GetTextFromResponse(HttpWebResponse ex)
        {
            string responseText = string.Empty;

            try
            {
                Stream respBodyStream = ex.GetResponseStream();
                // If the stream cannot be read, the empty default is returned.
                if (respBodyStream.CanRead)
                {
                    using (var readText = new StreamReader(respBodyStream))
                    {
                        responseText = readText.ReadToEnd();
                    }
                }
                return responseText;
            }
            catch (ObjectDisposedException)
            {
                return string.Empty;
            }
        }

        private string GetOtherWebExceptionStatusText()
        {
            return "Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен";
        }
    }
}
