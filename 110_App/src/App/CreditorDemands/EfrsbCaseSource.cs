/*
 * Fetches procedures for one manager row through EfrsbClient and maps them to CaseRecord objects,
 * resolving each procedure's type text to a GUID. The constructor sets the client's static base
 * URL from config and the per-instance token. GetCases then queries by Column30 and Column37 and
 * drops records that lack a debtor ИНН. Failures become exceptions with string-table messages, and
 * web errors are logged through DescribeWebError.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using AmaCore;
using App.Clients;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using Interop.Mimelio.efrsb;
using log4net;

namespace App.CreditorDemands
{
    public class EfrsbCaseSource
    {
        private EfrsbClient client;
        private ILog log = LogManager.GetLogger(typeof(EfrsbCaseSource));

        public EfrsbCaseSource(string token)
        {
            client = new EfrsbClient();
            // BaseUrl is static, so each construction resets it for every EfrsbClient instance in
            // the process.
            EfrsbClient.BaseUrl = AppConfig.Instance().EfrsbServiceUrl;
            client.Token = token;
        }

        public List<CaseRecord> GetCases(ManagerDataSet.ManagerRow manager)
        {
            var inn = string.Empty;

            if (!manager.IsColumn30Null())
                inn = manager.Column30;

            // An empty Column30 returns an empty list before any request is made.
            if (string.IsNullOrEmpty(inn))
                return new List<CaseRecord>();

            var efrsbNumber = string.Empty;

            if (!manager.IsColumn37Null())
                efrsbNumber = manager.Column37;

            var searchName = TextUtils.FormatNameInitials(manager.Column02, manager.Column04, manager.Column03);
            searchName = searchName.Trim();
            var cases = new List<CaseRecord>();

            try
            {
                var procedures = new List<Процедура>();

                if (!string.IsNullOrEmpty(inn) || !string.IsNullOrEmpty(efrsbNumber))
                    procedures = client.GetProcedures(inn, efrsbNumber, null);

                foreach (var procedure in procedures)
                {
                    var caseRecord = CreateCaseRecord(procedure, searchName, inn);

                    // Procedures whose debtor has an empty ИНН are dropped.
                    if (!string.IsNullOrEmpty(caseRecord.DebtorInn))
                        cases.Add(caseRecord);
                }
            }
            catch (WebException ex)
            {
                log.ErrorFormat(StringTable.LocalText575(), DescribeWebError(ex));

                // Any HTTP response maps to LocalText472 regardless of its status, while no
                // response at all, such as a timeout, maps to LocalText574.
                if (ex.Response != null && ex.Response is HttpWebResponse)
                    throw new Exception(StringTable.LocalText472(), ex);

                throw new Exception(StringTable.LocalText574(), ex);
            }
            catch (Exception ex)
            {
                // Also covers non-web failures in the loop, such as a null Должник reached in
                // CreateCaseRecord. The exceptions thrown from the WebException handler above are
                // not caught again here.
                throw new Exception(string.Format(StringTable.LocalText576(), ex.Message), ex);
            }

            return cases;
        }

        /// <summary>
        /// Marked active and not archived. Должник must be non-null, because its fields are read
        /// directly.
        /// </summary>
        private CaseRecord CreateCaseRecord(Процедура procedure, string searchName, string searchValue)
        {
            var caseRecord = new CaseRecord();
            caseRecord.IsActive = true;
            caseRecord.SearchName = searchName;
            caseRecord.SearchValue = searchValue;
            caseRecord.DebtorName = procedure.Должник.Наименование;
            caseRecord.DebtorInn = procedure.Должник.ИНН;
            caseRecord.DebtorOgrn = procedure.Должник.ОГРН;
            caseRecord.DebtorSnils = procedure.Должник.СНИЛС;
            // Only the first court case number is used. A procedure with no case numbers gets an
            // empty case number.
            caseRecord.CaseNumber = procedure.Номера_судебных_дел?.FirstOrDefault() ?? string.Empty;
            caseRecord.TypeId = ResolveProcedureType(procedure.Тип_процедуры);
            caseRecord.Address = procedure.Должник.Адрес;
            caseRecord.IsArchived = false;

            // StartDate stays null unless Сообщения_на_ефрсб exists and its Первое has a value.
            if (procedure.Сообщения_на_ефрсб != null && procedure.Сообщения_на_ефрсб.Первое.HasValue)
                caseRecord.StartDate = procedure.Сообщения_на_ефрсб.Первое;

            return caseRecord;
        }

        /// <summary>
        /// Lower-cases the text with the current culture and compares it with six pairs of
        /// string-table values. Each pair maps to one RecordHelper.OwnershipType2 member, which is
        /// turned into a GUID. Null, empty or unmatched text gives null, which leaves TypeName
        /// empty.
        /// </summary>
        private Guid? ResolveProcedureType(string procedureType)
        {
            if (string.IsNullOrEmpty(procedureType))
                return null;

            var key = procedureType.ToLower();

            if (key == StringTable.LocalText577() || key == StringTable.LocalText578())
                return RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint);

            if (key == StringTable.LocalText579() || key == StringTable.LocalText580())
                return RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Shared);

            if (key == StringTable.LocalText581() || key == StringTable.LocalText582())
                return RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Common);

            if (key == StringTable.LocalText583() || key == StringTable.LocalText584())
                return RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary);

            if (key == StringTable.LocalText585() || key == StringTable.LocalText586())
                return RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Individual);

            if (key == StringTable.LocalText587() || key == StringTable.LocalText588())
                return RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Other);

            return null;
        }

        /// <summary>
        /// Works the same way as DatamartCaseSource.DescribeWebError: the URL always comes first,
        /// then the status and any non-HTML body for HTTP responses. A null response gives the
        /// no-response text.
        /// </summary>
        public string DescribeWebError(WebException ex)
        {
            if (ex.Response == null)
                return StringTable.NoResponseText();

            var responseUri = ex.Response.ResponseUri.ToString();
            HttpStatusCode statusCode = 0;
            string body = null;

            if (ex.Response is HttpWebResponse)
            {
                var response = (HttpWebResponse)ex.Response;
                statusCode = response.StatusCode;

                if (!response.ContentType.Contains(StringTable.HtmlContentType()))
                    body = ReadResponseBody(response);
            }

            var description = new StringBuilder();
            description.AppendFormat(StringTable.RequestUrlFormat(), responseUri);

            if (statusCode != 0)
            {
                description.AppendFormat(StringTable.StatusCodeFormat(), (int)statusCode, statusCode);

                if (!string.IsNullOrEmpty(body))
                    description.AppendFormat(StringTable.ResponseBodyFormat(), body);
            }

            return description.ToString();
        }

        /// <summary>
        /// Reading disposes the response stream, so the body is available only once; an already
        /// disposed response gives an empty string.
        /// </summary>
        private string ReadResponseBody(HttpWebResponse response)
        {
            var body = string.Empty;

            try
            {
                Stream stream = response.GetResponseStream();

                if (stream.CanRead)
                {
                    using (var reader = new StreamReader(stream))
                    {
                        body = reader.ReadToEnd();
                    }
                }

                return body;
            }
            catch (ObjectDisposedException)
            {
                return string.Empty;
            }
        }
    }
}
