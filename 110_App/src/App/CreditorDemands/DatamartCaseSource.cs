/*
 * Reads procedure starts from the datamart service and turns them into CaseRecord objects for one
 * manager row. GetCases calls LoadProcedureStarts, which first runs EnsureAuthorized to sync or
 * upload credentials through AuthStore and then reads the latest sequence. Web failures are logged
 * through DescribeWebError and rethrown as plain exceptions with string-table messages. The
 * cachedProcedures field persists across calls on the same instance and can replace the service
 * read in strict mode.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using log4net;

namespace App.CreditorDemands
{
    public class DatamartCaseSource
    {
        private static ILog log = LogManager.GetLogger(typeof(DatamartCaseSource));

        private readonly string serviceUrl;
        private string login;
        private string password;
        private bool strictMatch;
        /// <summary>
        /// Filled only in strict mode, when stored auth was incomplete and the read returned at
        /// least one procedure. It is read back only under that same strict, incomplete-auth
        /// condition.
        /// </summary>
        private gartaro.datamart.Client.ProcedureStart[] cachedProcedures;

        public DatamartCaseSource(string login, string password, bool strictMatch)
        {
            serviceUrl = AppConfig.Instance().DatamartServiceUrl;
            this.login = login;
            this.password = password;
            this.strictMatch = strictMatch;
        }

        /// <summary>
        /// Procedures are loaded before Column30 is checked. Service and auth errors are therefore
        /// raised even for a manager whose Column30 is empty, although in that case the list comes
        /// back empty anyway.
        /// </summary>
        public List<CaseRecord> GetCases(ManagerDataSet.ManagerRow manager)
        {
            IEnumerable<gartaro.datamart.Client.ProcedureStart> procedures = LoadProcedureStarts(manager);
            var inn = string.Empty;

            if (!manager.IsColumn30Null())
                inn = manager.Column30;

            if (string.IsNullOrEmpty(inn))
                return new List<CaseRecord>();

            var efrsbNumber = string.Empty;

            if (!manager.IsColumn37Null())
                efrsbNumber = manager.Column37;

            var searchName = TextUtils.FormatNameInitials(manager.Column02, manager.Column04, manager.Column03);
            searchName = searchName.Trim();
            var cases = new List<CaseRecord>();

            foreach (var procedure in procedures)
            {
                // Procedures with an empty ИНН are never returned. In strict mode a procedure must
                // also match the manager on both m_INN against Column30 and m_efrsbNumber against
                // Column37; otherwise every remaining procedure is kept.
                if (string.IsNullOrEmpty(procedure.ИНН))
                    continue;

                if (strictMatch)
                {
                    if (procedure.m_INN == inn && procedure.m_efrsbNumber == efrsbNumber)
                        cases.Add(CreateCaseRecord(procedure, searchName, inn));
                }
                else
                {
                    cases.Add(CreateCaseRecord(procedure, searchName, inn));
                }
            }

            return cases;
        }

        private gartaro.datamart.Client.ProcedureStart[] LoadProcedureStarts(ManagerDataSet.ManagerRow manager)
        {
            var client = new gartaro.datamart.Client(serviceUrl);
            var authStore = new AuthStore(DbConnectionManager.Connection);
            // Checked before EnsureAuthorized runs, so the flag describes the stored auth as it
            // was on entry, not after syncing.
            bool authIncomplete = !authStore.HasCompleteAuth(manager.Column01);

            // When a cache is present, strict mode skips both the auth sync and the network read.
            if (authIncomplete && strictMatch && cachedProcedures != null)
                return cachedProcedures;

            EnsureAuthorized(manager, client, authStore);
            gartaro.datamart.Client.ProcedureStart[] procedures = null;

            try
            {
                procedures = client.ReadLastSequence();
            }
            catch (WebException ex)
            {
                log.ErrorFormat(StringTable.LocalText567(), DescribeWebError(ex));

                if (ex.Response != null && ex.Response is HttpWebResponse)
                {
                    var reason = string.Empty;
                    var response = (HttpWebResponse)ex.Response;

                    // The status code picks the reason text. 401 has its own message, any other
                    // 4xx such as 403 gets the client-error text, 5xx gets the server text, and
                    // anything else, such as a 3xx, leaves the reason empty.
                    if (response.StatusCode == HttpStatusCode.Unauthorized)
                        reason = StringTable.LocalText568();
                    else if ((int)response.StatusCode >= 400 && (int)response.StatusCode <= 499)
                        reason = StringTable.LocalText569();
                    else if ((int)response.StatusCode >= 500 && (int)response.StatusCode <= 599)
                        reason = StringTable.LocalText472();

                    throw new Exception(string.Format(StringTable.LocalText570(), reason), ex);
                }

                // Reached when the failure carries no HTTP response, such as a timeout, and
                // reported as the service being unreachable.
                throw new Exception(string.Format(StringTable.ServiceUnreachableFormat(), GetServiceName()), ex);
            }

            if (strictMatch && authIncomplete && procedures.Length != 0)
                cachedProcedures = procedures;

            return procedures;
        }

        /// <summary>
        /// Exceptions thrown inside the WebException handler are not caught by the general handler
        /// below it, since a catch clause handles only exceptions from its own try block. A 401, or
        /// any non-web failure, is reported with one of two messages, chosen by whether AuthStore
        /// holds complete auth for Column01 after the failure. Any other HTTP status gives
        /// LocalText573 without an inner exception.
        /// </summary>
        private void EnsureAuthorized(ManagerDataSet.ManagerRow manager, gartaro.datamart.Client client, AuthStore authStore)
        {
            try
            {
                authStore.SyncOrUpload(client, manager.Column01, login, password, strictMatch);
            }
            catch (WebException ex)
            {
                if (ex.Response != null && ex.Response is HttpWebResponse)
                {
                    if (((HttpWebResponse)ex.Response).StatusCode == HttpStatusCode.Unauthorized)
                    {
                        if (authStore.HasCompleteAuth(manager.Column01))
                            throw new Exception(StringTable.LocalText571(), ex);

                        throw new Exception(StringTable.LocalText572(), ex);
                    }

                    throw new Exception(StringTable.LocalText573());
                }

                throw new Exception(string.Format(StringTable.ServiceUnreachableFormat(), GetServiceName()), ex);
            }
            catch (Exception ex)
            {
                if (authStore.HasCompleteAuth(manager.Column01))
                    throw new Exception(StringTable.LocalText571(), ex);

                throw new Exception(StringTable.LocalText572(), ex);
            }
        }

        /// <summary>
        /// Copies the debtor fields from the procedure. TypeId and StartDate are left unset, so
        /// TypeName stays empty. Records from this source are marked active and not archived.
        /// </summary>
        private CaseRecord CreateCaseRecord(gartaro.datamart.Client.ProcedureStart procedure, string searchName, string searchValue)
        {
            var caseRecord = new CaseRecord();
            caseRecord.CaseNumber = procedure.CaseNumber;
            caseRecord.DebtorName = procedure.Наименование;
            caseRecord.DebtorInn = procedure.ИНН;
            caseRecord.DebtorSnils = procedure.СНИЛС;
            caseRecord.DebtorOgrn = procedure.ОГРН;
            caseRecord.IsArchived = false;
            caseRecord.IsActive = true;
            caseRecord.SearchName = searchName;
            caseRecord.SearchValue = searchValue;
            caseRecord.Address = procedure.Адрес;
            caseRecord.Court = procedure.Суд;
            return caseRecord;
        }

        /// <summary>
        /// The result always starts with the response URL. The status code and body are added only
        /// for HTTP responses, and the body only when the content type does not contain the HTML
        /// marker and reading produced text. A null response yields the no-response text.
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
        /// The StreamReader disposes the response stream, so the body can be read only once. A
        /// response or stream that is already disposed gives an empty body instead of an exception.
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

        private string GetServiceName()
        {
            return StringTable.LocalText574();
        }
    }
}
