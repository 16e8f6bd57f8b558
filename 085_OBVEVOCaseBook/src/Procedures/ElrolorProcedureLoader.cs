/*
 * Loads a manager's bankruptcy procedures through the ЕФРСБ client and maps each one into a
 * Procedure model. The constructor points the client at the configured base address and sets the
 * license token. GetProcedures reads the manager's INN and registration number, requests that
 * manager's procedures, and keeps only those whose debtor has an INN. GetProcedureType turns
 * procedure type strings into type ids, and setting the id on a Procedure also fills its type
 * name. Web failures are logged in full and rethrown as plain Exceptions with short user-facing
 * messages.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Interop.Mimelio;
using Interop.Mimelio.efrsb;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;

namespace OBVEVO.CaseBook.Procedures
{
    /// <summary>
    /// Загрузчик процедур из ЕФИРСБ.
    /// </summary>
    public class ElrolorProcedureLoader
    {
        /// <summary>
        /// Клиент для ЕФРСБ.
        /// </summary>
        private Client _efrsbClient;
        /// <summary>
        /// Per-instance logger; it records the detailed web error text before the exception is
        /// rethrown.
        /// </summary>
        private ILog logger = LogManager.GetLogger(typeof(ElrolorProcedureLoader));

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="ElrolorProcedureLoader"/>. 
        /// </summary>
        public ElrolorProcedureLoader(string token)
        {
            _efrsbClient = new Client();
            // base_url is set through the type name, so it is static: every Client in the process
            // uses the address set by the most recently constructed loader.
            Client.base_url = Settings.Instance.BaseEfrsbUrl;
            _efrsbClient.license_token = token;
        }

        /// <summary>
        /// Загружает процедуры из ЕФИРСБ.
        /// </summary>
        /// <exception cref="System.Exception">Возникает в случае каких-либо проблем с интернетом, авторизацией на витрине данных и т.д.</exception>
        public List<Procedure> GetProcedures(ManagerDS.ManagerRow mngRow)
        {
            string manngerInn = string.Empty;
            if (!mngRow.IsinnNull())
            {
                manngerInn = mngRow.inn;
            }
            // Without an INN the method returns an empty list and never calls the client.
            if (string.IsNullOrEmpty(manngerInn))
                return new List<Procedure>();

            string efrsbNumber = string.Empty;
            if (!mngRow.Iselrolor_regnumNull())
            {
                efrsbNumber = mngRow.elrolor_regnum;
            }

            string mngName = StringUtils.ShortName(mngRow.firstname, mngRow.middlename, mngRow.lastname);
            mngName = mngName.Trim();

            // Список загруженных процедур.
            List<Procedure> procedures = new List<Procedure>();
            // Список процедур ЕФРСБ.
            try
            {
                List<Процедура> efrsbProcedures = new List<Процедура>();
                if (!string.IsNullOrEmpty(manngerInn) || !string.IsNullOrEmpty(efrsbNumber))
                {
                    // The INN and registration number are sent as they are, including an empty
                    // registration number.
                    efrsbProcedures = _efrsbClient.Процедуры_для_АУ(manngerInn, efrsbNumber, null);
                }
                foreach (Процедура efrsbProcedure in efrsbProcedures)
                {
                    Procedure p = CreateProcedure(efrsbProcedure, mngName, manngerInn);
                    // A procedure is kept only if its debtor has an ИНН, so a missing Должник or
                    // an empty ИНН drops it.
                    if (string.IsNullOrEmpty(p.Inn) == false)
                    {
                        procedures.Add(p);
                    }
                }
            }
            catch (WebException ex)
            {
                logger.ErrorFormat("Ошибка при загрузке списка процедур ЕФРСБ с mimelio.ru. {0}", GetWebExceptionText(ex));
                // Any HTTP response is reported as a server error whatever its status, so 401 and
                // 404 give the same message. No response means the connection failed.
                if (ex.Response != null && ex.Response is System.Net.HttpWebResponse)
                    throw new Exception("Внутренняя ошибка сервера", ex);
                else
                    throw new Exception("Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен", ex);
            }
            catch (Exception ex)
            {
                // Wraps everything else, including any mapping errors raised inside
                // CreateProcedure.
                string errMsg = string.Format("Ошибка при загрузке процедур, причина: {0}", ex.Message);
                // The new message embeds the original one, as in "Ошибка при загрузке процедур,
                // причина: <message>", and the caught exception is kept as the inner exception.
                throw new Exception(errMsg, ex);
            }

            return procedures;
        }

        /// <summary>
        /// Returns the first procedure, in list order, whose debtor matches by ИНН, then ОГРН, then
        /// СНИЛС, testing the three in that order within each procedure. An empty field on the
        /// procedure never matches. Returns null when nothing matches.
        /// </summary>
        private Процедура FindEfrsbProcedureEqualTo(string inn, string ogrn, string snils, List<Процедура> efrsbProcedure)
        {
            foreach (Процедура p in efrsbProcedure)
            {
                if (p.Должник != null)
                {
                    if (string.IsNullOrEmpty(p.Должник.ИНН) == false && p.Должник.ИНН == inn)
                    {
                        return p;
                    }
                    if (string.IsNullOrEmpty(p.Должник.ОГРН) == false && p.Должник.ОГРН == ogrn)
                    {
                        return p;
                    }
                    if (string.IsNullOrEmpty(p.Должник.СНИЛС) == false && p.Должник.СНИЛС == snils)
                    {
                        return p;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Only the first court case number is kept; a missing Должник leaves the debtor fields
        /// null, and a missing or empty Номера_судебных_дел gives an empty case number.
        /// </summary>
        private Procedure CreateProcedure(Процедура p, string mngName, string mngInn)
        {
            Procedure procedure = new Procedure
            {
                IsActive = true,
                ManagerName = mngName,
                ManagerInn = mngInn,
                DebtorName = p.Должник?.Наименование,
                Inn = p.Должник?.ИНН,
                Ogrn = p.Должник?.ОГРН,
                Snils = p.Должник?.СНИЛС,
                CaseNumber = p.Номера_судебных_дел?.FirstOrDefault() ?? string.Empty,
                ProcedureTypeId = GetProcedureType(p.Тип_процедуры),
                DebtorAddress = p.Должник?.Адрес,
                InAma = false
            };
            // RegistrationDate stays null unless the first ЕФРСБ message has a date.
            if (p.Сообщения_на_ефрсб != null && p.Сообщения_на_ефрсб.Первое.HasValue)
            {
                procedure.RegistrationDate = p.Сообщения_на_ефрсб.Первое;
            }
            return procedure;
        }

        /// <summary>
        /// Matching ignores case by calling ToLower with the current culture, and accepts either
        /// the full Russian name or its abbreviation; for example, "РИ" becomes "ри" and maps to
        /// PropertyRealization. Null, empty or unknown strings give null, and Procedure then shows
        /// an empty type name.
        /// </summary>
        private Guid? GetProcedureType(string value)
        {
            if (string.IsNullOrEmpty(value))
                return null;

            switch (value.ToLower())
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

        /// <summary>
        /// Uses the same format as the data mart loader: the address, then the status code and
        /// name, then non-HTML body text when a status is known. Without a response a fixed
        /// connection message is returned.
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
        /// Reads the full body once. A disposed stream gives an empty string, and an unreadable
        /// stream returns the empty default.
        /// </summary>
        private string GetTextFromResponse(HttpWebResponse ex)
        {
            string responseText = string.Empty;

            try
            {
                System.IO.Stream respBodyStream = ex.GetResponseStream();
                if (respBodyStream.CanRead)
                {
                    using (var readText = new System.IO.StreamReader(respBodyStream))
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
    }
}
