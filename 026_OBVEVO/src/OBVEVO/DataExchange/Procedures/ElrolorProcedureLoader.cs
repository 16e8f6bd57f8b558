/*
 * Loads a manager's procedures from the EFRSB service client with a license token and maps them to
 * active Procedure objects marked InAma false. GetProcedures needs a manager INN, asks the client
 * for procedures by INN and registry number, and keeps only procedures whose debtor has an INN.
 * Procedure type names or abbreviations are turned into the database's procedure type GUIDs.
 * WebExceptions are logged with GetWebExceptionText and rethrown with a connection or server
 * message, and other failures are wrapped with the original message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using OBVEVO.Data;
using System.Data;
using OBVEVO.Common;
using Interop.Mimelio.efrsb;
using log4net;
using System.Net;

namespace OBVEVO.DataExchange.Procedures
{
    public class ElrolorProcedureLoader
    {
        /// <summary>
        /// Each loader has its own client and token, but the base URL is held by the client class.
        /// </summary>
        global::Interop.Mimelio.efrsb.Client client;
        ILog log = LogManager.GetLogger(typeof(ElrolorProcedureLoader));
        public ElrolorProcedureLoader(string token)
        {
            client = new global::Interop.Mimelio.efrsb.Client();
            // base_url is static, so this assignment applies to every Client in the process,
            // including those created by other loaders.
            global::Interop.Mimelio.efrsb.Client.base_url = Settings.Instance.BaseEfrsbUrl;
            client.license_token = token;
        }

        public List<Procedure> GetProcedures(ManagerDS.ManagerRow mngRow)
        {
            string managerInn = string.Empty;

            if (!mngRow.IsinnNull())
            {
                managerInn = mngRow.inn;
            }

            // A manager without an INN gets an empty list and no request is sent.
            if (string.IsNullOrEmpty(managerInn))
                return new List<Procedure>();

            string efrsbRegnum = string.Empty;
            if (!mngRow.Iselrolor_regnumNull())
            {
                efrsbRegnum = mngRow.elrolor_regnum;
            }

            String managerName = StringUtils.ShortName(mngRow.firstname,
                mngRow.middlename, mngRow.lastname);
            managerName = managerName.Trim();

            List<Procedure> result = new List<Procedure>();
            try
            {
                List<Процедура> procedures = new List<Процедура>();
                // An empty INN has already returned above, so this test always passes at this
                // point.
                if (!String.IsNullOrEmpty(managerInn) || !String.IsNullOrEmpty(efrsbRegnum))
                {
                    procedures = client.Процедуры_для_АУ(managerInn, efrsbRegnum);
                }

                foreach (Процедура procedure in procedures)
                {
                    Procedure proc = GetProcedureFromDataRow(
                        procedure, managerName, managerInn);
                    // Procedures without a debtor INN are dropped. This includes those with no
                    // Должник at all, because the null-conditional access leaves Inn null.
                    if (!string.IsNullOrEmpty(proc.Inn))
                    {
                        result.Add(proc);
                    }
                }
            }
            catch (WebException ex)
            {
                log.ErrorFormat("Ошибка при загрузке списка процедур ЕФРСБ с mimelio.ru. {0}", GetWebExceptionText(ex));
                // Every HTTP response is reported as an internal server error whatever its status
                // code. A failure with no response is reported as a connection problem.
                if (ex.Response != null && ex.Response is HttpWebResponse)
                {
                    throw new Exception("Внутренняя ошибка сервера", ex);
                }
                else
                {
                    throw new Exception("Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен", ex);
                }
            }
            catch (Exception ex)
            {
                // Exceptions thrown by the WebException handler above do not reach this handler.
                // Only other failures are wrapped here, with the original message kept in the new
                // message.
                string details = string.Format("Ошибка при загрузке процедур, причина: {0}",
                    ex.Message);
                throw new Exception(details, ex);
            }
            return result;
        }

        private Procedure GetProcedureFromDataRow(Процедура row, string managerName, string managerInn)
        {
            // A missing Должник leaves all debtor fields null. CaseNumber takes the first court
            // case number, or the empty string when the list is null or empty.
            Procedure proc = new Procedure
            {
                IsActive = true,
                ManagerName = managerName,
                ManagerInn = managerInn,
                DebtorName = row.Должник?.Наименование,
                Inn = row.Должник?.ИНН,
                Ogrn = row.Должник?.ОГРН,
                Snils = row.Должник?.СНИЛС,
                CaseNumber = row.Номера_судебных_дел?.FirstOrDefault() ?? string.Empty,
                ProcedureTypeId = GetProcedureType(row.Тип_процедуры),
                DebtorAddress = row.Должник?.Адрес,
                InAma = false
            };

            // RegistrationDate is set only when a first EFRSB message date exists, and otherwise
            // keeps its default.
            if (row.Сообщения_на_ефрсб != null && row.Сообщения_на_ефрсб.Первое.HasValue)
            {
                proc.RegistrationDate = row.Сообщения_на_ефрсб.Первое;
            }
            return proc;
        }

        /// <summary>
        /// The match ignores case through ToLower with the current culture, and either the full
        /// name or the abbreviation is accepted. For example, "Реализация имущества" and "РИ" both
        /// give the PropertyRealization GUID. Empty, null or unknown names give null.
        /// </summary>
        private Guid? GetProcedureType(string procedure)
        {
            if (String.IsNullOrEmpty(procedure))
                return null;

            switch (procedure.ToLower())
            {
                case "реструктуризация долгов":
                case "рд":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);
                case "реализация имущества":
                case "ри":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization);
                case "наблюдение":
                case "н":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew);
                case "конкурсное производство":
                case "кп":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew);
                case "отсутствующий должник":
                case "од":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew);
                case "внешнее управление":
                case "ву":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew);
                default:
                    return null;
            }
        }

        public string GetWebExceptionText(System.Net.WebException ex)
        {   
            // A null Response means no reply arrived, so the fixed network text is returned.
            if (ex.Response != null)
            {
                string url = ex.Response.ResponseUri.ToString();
                HttpStatusCode code = 0;
                string errorText = null;
                if (ex.Response is System.Net.HttpWebResponse)
                {
                    HttpWebResponse resp = (HttpWebResponse)ex.Response;
                    code = resp.StatusCode;
                    // The body is added only for responses that are not text/html. A code of 0
                    // means the response was not HTTP, and then only the address is written.
                    if (!resp.ContentType.Contains(System.Net.Mime.MediaTypeNames.Text.Html))
                        errorText = GetHttpErrorText(resp);
                }

                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("Адрес: {0}", url);
                if (code != 0)
                {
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
        /// Reads the whole response body. If the stream has already been disposed, it returns an
        /// empty string.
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
    }
}
