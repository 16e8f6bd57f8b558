/*
 * Wraps a generated web service client for a remote case-records service. The constructor logs on,
 * and each query builds a request object and sends it through InvokeApiMethod. InvokeApiMethod
 * retries too-many-requests faults and turns any remaining fault into a CaseBookException with a
 * parsed HTTP status. The retry count and pause are per-instance state that both InvokeApi
 * overloads read on every call. GetCaseCardsByInn pages through search results, and
 * GetCreditorClaims splits each creditor claim into separate CourtCreditorClaim rows by amount
 * category. GetCaseDocumentsArbitrEx maps one page of document metadata into CaseBookPageData.
 * Login closes and replaces the client that every query uses.
 */
using GARTARO.Domain;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;

namespace OBVEVO.CaseBook
{
    public class CaseBookAPIService
    {
        /// <summary>
        /// Created by Login and used by every query method; Login closes or aborts the previous
        /// instance before replacing it.
        /// </summary>
        private CaseBook.WebServiceClient _client;

        /// <summary>
        /// Creditor identity for one claim, filled from the claim's own fields. It is copied into
        /// each CourtCreditorClaim built from that claim, or written to the log when the claim is
        /// skipped.
        /// </summary>
        private class DocWrongRecordInfo
        {
            public string Name { get; set; }
            
            public string Address { get; set; }

            public string INN { get; set; }
            
            public string OGRN { get; set; }
        }

        private static readonly ILog log = LogManager.GetLogger(typeof(CaseBookAPIService));

        /// <summary>
        /// Total number of calls made for one request, counting the first, while the service keeps
        /// answering with a too-many-requests fault; 3 means at most two retries.
        /// </summary>
        private int requestAttempts = 3;
        /// <summary>
        /// Passed to Thread.Sleep, so it is a pause in milliseconds between attempts. With the
        /// defaults, a request that hits the limit three times blocks about twenty seconds before
        /// the fault is rethrown.
        /// </summary>
        private int requestTimeout = 10000;

        /// <summary>
        /// Установить количество попыток при получении ответа 429
        /// </summary>
        public void SetRepeatAttempts(int repeatAttempts)
        {
            // Non-positive values are ignored, which keeps requestAttempts at least 1, so the
            // retry loops always make one call.
            if (repeatAttempts > 0)
            {
                requestAttempts = repeatAttempts;
            }
        }

        /// <summary>
        /// Установить таймаут между попытками
        /// </summary>
        public void SetRepeatTimeoutTicks(int repeatTimeout)
        {
            // Non-positive values are ignored and the previous pause stays in effect.
            if (repeatTimeout > 0)
            {
                requestTimeout = repeatTimeout;
            }
        }

        /// <summary>
        /// Logs on at construction, so a failed logon surfaces as an exception from the constructor
        /// and no instance is returned.
        /// </summary>
        internal CaseBookAPIService(string user, string password)
        {
            Login(user, password);
        }

        /// <summary>
        /// Sends the case number and optional date range in one request; the returned stream is
        /// handed back as is and not read or disposed here.
        /// </summary>
        public Stream GetCaseDocumentsArbitr(string caseNumber, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            return InvokeApiMethod(_client.GetCaseDocumentsArbitr, 
                new CaseBook.GetArbitrSessionsRequest()
                {
                    CaseNumber = caseNumber,
                    DateFrom = dateFrom,
                    DateTo = dateTo
                });
        }

        /// <summary>
        /// Fetches a document by identifier through the same retry and fault-mapping path; the
        /// stream is not read or disposed here.
        /// </summary>
        public Stream GetPdfDocument(Guid documentId)
        {
            return InvokeApiMethod(_client.GetPdfDocument, documentId);
        }

        public CaseBook.CaseCard GetCaseCardByCaseNumber(string caseNumber)
        {
            return InvokeApiMethod(_client.GetCaseCard, new CaseBook.CaseCardRequest()
            {
                CaseNumber = caseNumber
            });
        }

        /// <summary>
        /// Возвращает идентификатор карточки дела
        /// </summary>
        /// <param name="caseNumber">Номер дела в виде: А40-58567/13</param>
        public Guid GetCaseCardId(string caseNumber)
        {
            // Makes one GetCaseCard call through GetCaseCardByCaseNumber and keeps only the card's
            // Id.
            var card = GetCaseCardByCaseNumber(caseNumber);
            return card.Id;
        }

        public List<CaseBook.ShortCaseInfo> GetCaseCardsByInn(string inn)
        {
            // Searches by a single side identified by INN, with Type sent as -1 and Count asking
            // for up to 100 items per page.
            var req = new CaseBook.SearchCaseArbitrRequest()
            {
                Count = 100,
                Sides = new CaseBook.CaseSide[]
                    {
                        new CaseBook.CaseSide()
                        {
                            Inn = inn,
                            Type = -1
                        }
                    }
            };

            var caseCard = new List<CaseBook.ShortCaseInfo>();
            // pagesCount starts at 1 so page 1 is always requested, then each response's
            // PagesCount replaces it. For example, a first response with PagesCount 3 makes the
            // loop fetch pages 2 and 3, while PagesCount 0 ends it after page 1. i lives outside
            // the loop so the catch blocks can log the page that failed.
            int pagesCount = 1;
            int i = 1;
            try
            {
                for (i = 1; i <= pagesCount; i++)
                {
                    req.Page = i;
                    var res = InvokeApiMethod(_client.SearchCaseArbitr, req);

                    if (pagesCount != res.PagesCount)
                    {
                        pagesCount = res.PagesCount;
                    }

                    caseCard.AddRange(res.Items);
                }
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (CaseBookException ex)
            {
                // A 400 response ends paging silently; any other service error is logged. In both
                // cases the items gathered so far are still returned.
                if (!ex.Code.HasValue || ex.Code.Value != HttpStatusCode.BadRequest)
                {
                    // The full exception is logged only when debug logging is on; otherwise only
                    // the INN and page number go to the log.
                    if (log.IsDebugEnabled)
                    {
                        log.Error($"Произошла ошибка во время загрузки процедур с Bankro.TECH (инн: {inn}, страница: {i})", ex);
                    }
                    else
                    {
                        log.ErrorFormat("Произошла ошибка во время загрузки процедур с Bankro.TECH (инн: {0}, страница: {1})", inn, i);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any other exception is logged the same way but rethrown only when no page has
                // succeeded, so partial results are returned in place of the error.
                if (log.IsDebugEnabled)
                {
                    log.Error($"Произошла ошибка во время загрузки процедур с Bankro.TECH (инн: {inn}, страница: {i})", ex);
                }
                else
                {
                    log.ErrorFormat("Произошла ошибка во время загрузки процедур с Bankro.TECH (инн: {0}, страница: {1})", inn, i);
                }

                if (caseCard.Count == 0)
                {
                    throw;
                }
            }

            // Distinct drops repeated entries according to ShortCaseInfo's equality before the
            // list is returned.
            return caseCard.Distinct().ToList();
        }

        /// <summary>
        /// Loads claim amounts for the case in one call and expands each claim into zero or more
        /// rows. Each row carries the document id, creditor identity, queue number, part and a
        /// category label.
        /// </summary>
        internal List<CourtCreditorClaim> GetCreditorClaims(string caseNo)
        {
            var req = new CaseBook.ClaimAmountsRequest();
            req.CaseNumber = caseNo;
            
            var claims = InvokeApiMethod(_client.GetCreditorClaimAmounts, req);

            var res = new List<CourtCreditorClaim>();

            foreach (var claim in claims.ClaimsAmounts)
            {
                DocWrongRecordInfo bankcInfo = new DocWrongRecordInfo() 
                { 
                    Name = string.Empty, 
                    INN = claim.CreditorInn, 
                    OGRN = claim.CreditorOgrn, 
                    Address = claim.CreditorAddress 
                };

                if (!string.IsNullOrEmpty(claim.Creditor))
                {
                    // The name is trimmed only when present; otherwise it stays empty so the
                    // identity check below treats it as missing.
                    bankcInfo.Name = claim.Creditor.Trim();
                }

                // With no decision document id a row cannot be linked, so the claim is logged and
                // skipped before the identity check runs.
                if (!claim.DocumentId.HasValue)
                {
                    HandleClaimWithNoDocId(bankcInfo);
                    continue;
                }

                var docId = claim.DocumentId.Value;

                // A claim with none of name, INN or OGRN is logged with its ids and skipped; an
                // address alone is not enough.
                if (string.IsNullOrEmpty(bankcInfo.Name) && 
                    string.IsNullOrEmpty(bankcInfo.INN) && 
                    string.IsNullOrEmpty(bankcInfo.OGRN))
                {
                    HandleClaimWithNoCreditorInfo(docId, claim.Id);
                    continue;
                }

                // Handles claims where only the total is filled: every component amount is absent
                // or zero and TotalAmount is positive. A null TotalAmount makes the lifted
                // comparison false, so such a claim falls through and, with no positive component,
                // yields no rows.
                if ((!claim.WellProvidedAmount.HasValue || claim.WellProvidedAmount == decimal.Zero) &&
                    (!claim.DebtAmount.HasValue || claim.DebtAmount == decimal.Zero) &&
                    (!claim.FineAmount.HasValue || claim.FineAmount == decimal.Zero) &&
                    (!claim.ForfeitAmounts.HasValue || claim.ForfeitAmounts == decimal.Zero) &&
                    claim.GovernmentDutyAmount == decimal.Zero && 
                    claim.JudicalExpensesAmount == decimal.Zero && 
                    claim.MoralInjuryAmount == decimal.Zero && 
                    (!claim.PenaltyAmount.HasValue || claim.PenaltyAmount == decimal.Zero) &&
                    claim.PercentsAmount == decimal.Zero && 
                    (!claim.TaxAmount.HasValue || claim.TaxAmount == decimal.Zero) && 
                    claim.TotalAmount > decimal.Zero)
                {
                    // A missing queue defaults to 3; queue 3 gets part 2 and any other queue gets
                    // part 1. Example: Queue null and TotalAmount 1500 give one main-debt row with
                    // queue 3, part 2, sum 1500.
                    byte queue = claim.Queue.HasValue ? (byte)claim.Queue.Value : (byte)3;
                    decimal total = claim.TotalAmount.Value;
                    byte part = queue == 3
                        ? (byte)2 
                        : (byte)1;

                    var item = GetCourtCreditorClaim(docId, bankcInfo, queue, part, total, "Основной долг");
                    res.Add(item);

                    continue;
                }

                // From here each category adds its own row, so one claim can yield several. The
                // pledge row is added whenever IsWellProvided is true, always at queue 3, part 1,
                // with a zero sum if WellProvidedAmount is missing.
                if (claim.IsWellProvided.HasValue && claim.IsWellProvided.Value)
                {
                    var total = claim.WellProvidedAmount ?? decimal.Zero;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 1, total, "Залоговые обязательства");
                    res.Add(item);
                }

                // Null amounts compare as false in these lifted comparisons, so only positive
                // values add rows. Main debt uses the claim's queue with the same part rule as
                // above; for example, queue 2 gives part 1.
                if (claim.DebtAmount > 0)
                {
                    var queue = claim.Queue.HasValue ? (byte)claim.Queue.Value : (byte)3;
                    var part = queue == 3 ? (byte)2 : (byte)1;
                    var total = claim.DebtAmount.Value;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, queue, part, total, "Основной долг");
                    res.Add(item);
                }

                // Fines, forfeits, penalties and interest go to queue 3, part 4; duty, judicial
                // expenses, moral damages and tax go to queue 3, part 2. Example: DebtAmount 1000
                // and PenaltyAmount 50 with no queue give two rows, (3, 2, 1000) and (3, 4, 50).
                if (claim.FineAmount > decimal.Zero)
                {
                    var total = claim.FineAmount.Value;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 4, total, "Штрафные санкции");
                    res.Add(item);
                }

                if (claim.ForfeitAmounts > decimal.Zero)
                {
                    var total = claim.ForfeitAmounts.Value;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 4, total, "Неустойка");
                    res.Add(item);
                }

                if (claim.GovernmentDutyAmount > decimal.Zero)
                {
                    var total = claim.GovernmentDutyAmount;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 2, total, "Гос. пошлина");
                    res.Add(item);
                }

                if (claim.JudicalExpensesAmount > decimal.Zero)
                {
                    var total = claim.JudicalExpensesAmount;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 2, total, "Судебные издержки");
                    res.Add(item);
                }

                if (claim.MoralInjuryAmount > decimal.Zero)
                {
                    var total = claim.MoralInjuryAmount;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 2, total, "Моральный ущерб");
                    res.Add(item);
                }

                if (claim.PenaltyAmount > decimal.Zero)
                {
                    var total = claim.PenaltyAmount.Value;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 4, total, "Пени");
                    res.Add(item);
                }

                if (claim.PercentsAmount > decimal.Zero)
                {
                    var total = claim.PercentsAmount;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 4, total, "Проценты");
                    res.Add(item);
                }

                if (claim.TaxAmount > decimal.Zero)
                {
                    var total = claim.TaxAmount.Value;
                    var item = GetCourtCreditorClaim(docId, bankcInfo, 3, 2, total, "Налог");
                    res.Add(item);
                }
            }

            return res;
        }

        /// <summary>
        /// Builds a fresh row per call from the shared creditor identity plus the per-category
        /// queue, part, sum and label.
        /// </summary>
        private CourtCreditorClaim GetCourtCreditorClaim(Guid docId, DocWrongRecordInfo bankcInfo, byte queue, byte part, decimal total, string commitment)
        {
            return new CourtCreditorClaim()
            {
                CasebookDocId = docId,
                CreditorINN = bankcInfo.INN,
                CreditorAdress = bankcInfo.Address,
                CreditorName = bankcInfo.Name,
                CreditorOGRN = bankcInfo.OGRN,
                QueueNumber = queue,
                Part = part,
                ClaimSum = total,
                Commitment = commitment
            };
        }

        /// <summary>
        /// Only writes an Info log entry with the document and claim ids; the caller skips the
        /// claim.
        /// </summary>
        private void HandleClaimWithNoCreditorInfo(Guid docId, int claimId)
        {
            var strBuilder = new System.Text.StringBuilder();
            strBuilder
                .AppendLine("Найдено требование без ФИО кредитора, ИНН и ОГРН.")
                .AppendFormat("Идентификатор документа: {0}\r\n", docId)
                .AppendFormat("Идентификатор требования банкротеч: {0}\r\n", claimId);


            log.Info(strBuilder.ToString());
        }

        /// <summary>
        /// Writes the creditor's name, INN, OGRN and address at Info so the skipped draft claim can
        /// be traced; nothing else happens.
        /// </summary>
        private void HandleClaimWithNoDocId(DocWrongRecordInfo bankcInfo)
        {
            log.InfoFormat("Черновик требования по Кредитору: (ФИО: {0}, ИНН: {1}, ОГРН: {2}, Адрес: {3}) пропускается так как отсутствует идентификатор соответсвующего ему определения на CaseBook",
                bankcInfo.Name,
                bankcInfo.INN,
                bankcInfo.OGRN,
                bankcInfo.Address);
        }

        /// <summary>
        /// Requests a single page of document metadata and does not loop, so callers page by
        /// calling again with the next page number up to PagesCount. DateFrom is set only when
        /// fromDate is given.
        /// </summary>
        public CaseBookPageData GetCaseDocumentsArbitrEx(string caseNumber, int page, int count = 100, DateTime? fromDate = null)
        {
            CaseBook.GetShortDocumentsRequest req = null;
           
            req = new CaseBook.GetShortDocumentsRequest();
            req.CaseNumber = caseNumber;
            if (fromDate.HasValue)
                req.DateFrom = fromDate.Value;

            req.Count = count;
            req.Page = page;

            var res = InvokeApiMethod(_client.GetCaseDocumentsArbitrEx, req);
            var response = new CaseBookPageData()
            {
                Page = res.Page,
                PagesCount = res.PagesCount,
                PageSize = res.PageSize,
                TotalCount = (int)res.TotalCount
            };

            List<CaseBookInfo> list = new List<CaseBookInfo>();
            // A null Items collection yields an empty list in the result rather than null.
            if (res.Items != null)
            {
                foreach (var item in res.Items)
                {
                    var cb = GetCaseBookInfo(item);
                    list.Add(cb);
                }
            }
            response.Items = list;
            return response;
        }

        /// <summary>
        /// Copies fields one to one, storing FileName as FilePath and appending each content type
        /// to ContentNames.
        /// </summary>
        private CaseBookInfo GetCaseBookInfo(CaseBook.DocumentInfo item)
        {
            var cb = new CaseBookInfo();
            cb.Date = item.Date;
            cb.FilePath = item.FileName;
            cb.Id = item.Id;
            cb.HearingDate = item.HearingDate;
            cb.HearingPlace = item.HearingPlace;
            cb.Court = item.Court;
            cb.Type = item.Type;
            cb.PublishDate = item.PublishDate;
            foreach (var ct in item.ContentTypes)
                cb.ContentNames.Add(ct);

            return cb;
        }

        /// <summary>
        /// Aborts the current client if it is faulted, because Close throws on a faulted channel;
        /// otherwise it closes it. It then creates a new client and sends the credentials both as
        /// client credentials and inside the logon request.
        /// </summary>
        public void Login(string user, string password)
        {
            if (_client != null)
            {
                if (_client.State == CommunicationState.Faulted)
                    _client.Abort();
                else
                    _client.Close();
            }

            try
            {
                _client = new CaseBook.WebServiceClient();
                var request = new CaseBook.LogonRequest();
                _client.ClientCredentials.UserName.UserName = user;
                _client.ClientCredentials.UserName.Password = password;

                request.Username = user;
                request.Password = password;

                // Logon goes through the retrying InvokeApi overload, so a too-many-requests fault
                // is retried like any other call.
                InvokeApi<CaseBook.LogonRequest>(_client.Logon, request);
            }
            catch (FaultException ex)
            {
                // The logging helper gets a null request, so the credentials are never serialized
                // into the log.
                InvokeApiMethod((CaseBook.LogonRequest)null, ex, "Logon");

                // Holds the ru or en-us fault reason text, or an empty string, and travels on the
                // thrown CaseBookException.
                string faultMessage = GetFaultCode(ex);

                int statusCode;
                // When the fault code parses as a status, 401 and 503 get their own messages and
                // any other status is passed through; otherwise a generic error is thrown.
                // Non-fault exceptions are not caught here.
                if (TryParseStatusCode(ex, out statusCode))
                {
                    switch ((HttpStatusCode)statusCode)
                    {
                        case HttpStatusCode.Unauthorized:
                            throw new CaseBookException("Не удалось авторизоваться на сервисе GalteNor.", ex, HttpStatusCode.Unauthorized, faultMessage);
                        case HttpStatusCode.ServiceUnavailable:
                            throw new CaseBookException("GalteNor недоступен.", ex, HttpStatusCode.ServiceUnavailable, faultMessage);
                        default:
                            throw new CaseBookException("GalteNor недоступен.", ex, (HttpStatusCode)statusCode, faultMessage);
                    }
                }

                throw new CaseBookException("Непредвиденная ошибка при авторизации через API GalteNor.", ex);
            }
        }

        /// <summary>
        /// Main call path for queries. It retries through InvokeApi, and on a remaining fault it
        /// logs the request under the delegate's method name and rethrows as CaseBookException. The
        /// parsed status and fault code name are attached when parsing succeeds.
        /// </summary>
        private TAnswer InvokeApiMethod<TRequest, TAnswer>(Func<TRequest, TAnswer> action, TRequest item)
        {
            try
            {
                return InvokeApi(action, item);
            }
            catch (FaultException ex)
            {
                InvokeApiMethod(item, ex, action.Method.Name);

                int statusCode;
                if (TryParseStatusCode(ex, out statusCode))
                {
                    throw new CaseBookException(string.Format("Произошла ошибка при обращении к API GalteNor: {0} ({1} {2})", ex.Message, statusCode, ex.Code.Name), ex, (HttpStatusCode)statusCode, ex.Code.Name);
                }

                throw new CaseBookException("Непредвиденная ошибка при обращении к API GalteNor.", ex);
            }
        }

        /// <summary>
        /// Accepts a fault code name that is either an HttpStatusCode member name, such as
        /// Unauthorized giving 401, or a numeric string. A missing or unparsable code returns false
        /// with statusCode 0.
        /// </summary>
        private bool TryParseStatusCode(FaultException ex, out int statusCode)
        {
            if (ex.Code != null && !string.IsNullOrEmpty(ex.Code.Name))
            {
                HttpStatusCode result = (HttpStatusCode)0;
                if (Enum.TryParse<HttpStatusCode>(ex.Code.Name, out result))
                {
                    statusCode = (int)result;
                    return true;
                }

                if (int.TryParse(ex.Code.Name, out statusCode))
                {
                    return true;
                }
            }

            statusCode = 0;
            return false;
        }

        /// <summary>
        /// Counts down from requestAttempts. A too-many-requests fault sleeps and retries only
        /// while attempts remain, so with 3 attempts the third such fault is rethrown. Other faults
        /// are rethrown at once, and non-fault exceptions are not caught.
        /// </summary>
        private void InvokeApi<TRequest>(Action<TRequest> action, TRequest item)
        {
            int attemptCount = requestAttempts;
            
            for (int i = attemptCount; i > 0; i--)
            {
                try
                {
                    action(item);
                    return;
                }
                catch (FaultException ex)
                {
                    if (IsTooManyRequests(ex) && i - 1 > 0)
                    {
                        System.Threading.Thread.Sleep(requestTimeout);
                        continue;
                    }

                    throw;
                }
            }
        }
        
        /// <summary>
        /// Uses the same retry rule as the void overload and returns the first successful answer.
        /// </summary>
        private TAnswer InvokeApi<TRequest, TAnswer>(Func<TRequest, TAnswer> action, TRequest item)
        {
            TAnswer res = default(TAnswer);

            int attemptCount = requestAttempts;
            for (int i = attemptCount; i > 0; i--)
            {
                try
                {
                    res = action(item);
                    break;
                }
                catch (FaultException ex)
                {
                    if (IsTooManyRequests(ex) && i - 1 > 0)
                    {
                        System.Threading.Thread.Sleep(requestTimeout);
                        continue;
                    }

                    throw;
                }
            }
            return res;
        }

        /// <summary>
        /// Recognises the limit fault only by an exact code name of 429 or TooManyRequests.
        /// </summary>
        private bool IsTooManyRequests(FaultException ex)
        {
            if (ex.Code != null && (ex.Code.Name == "429" || ex.Code.Name == "TooManyRequests"))
            {
                return true;
            }

            return false;
        }
        
        /// <summary>
        /// This overload only logs. It builds one Error line from the fault message, the API method
        /// name, the request as JSON (only when non-null and debug logging is on), the fault
        /// Action, the matching reason text and the code serialized as JSON.
        /// </summary>
        private void InvokeApiMethod<T>(T item, FaultException ex, string apiMethod)
        {
            System.Text.StringBuilder strBuilder = new System.Text.StringBuilder();
            strBuilder.Append("Ошибка при обращении к сервису Bankro.TECH.");
            strBuilder.AppendFormat(" Сообщение: \"{0}\"", ex.Message);

            if (!string.IsNullOrEmpty(apiMethod))
            {
                strBuilder.AppendFormat(", API метод: \"{0}\"", apiMethod);
            }

            if (!(item is null) && log.IsDebugEnabled)
            {
                strBuilder.AppendFormat(", Вх. данные: {0}", Newtonsoft.Json.JsonConvert.SerializeObject(item));
            }

            if (!string.IsNullOrEmpty(ex.Action))
            {
                strBuilder.AppendFormat(", Action: {0}", ex.Action);
            }

            if (ex.Reason != null)
            {
                var reason = ex.Reason;
                // Errors while reading the reason translation are swallowed, so a failure here
                // does not stop the log line.
                try
                {
                    var reasonText = reason.GetMatchingTranslation();
                    if (!string.IsNullOrEmpty(reasonText.Text))
                    {
                        strBuilder.AppendFormat(", Причина: \"{0}\"", reasonText.Text);
                    }
                }
                catch
                {
                }
            }

            if (ex.Code != null)
            {
                strBuilder.AppendFormat(", Код: {0}", Newtonsoft.Json.JsonConvert.SerializeObject(ex.Code));
            }

            strBuilder.Append(".");
            log.Error(strBuilder.ToString());
        }

        /// <summary>
        /// Returns the text of the first reason translation tagged ru or en-us, or an empty string
        /// when there is no exception, reason, translation or match.
        /// </summary>
        private string GetFaultCode(FaultException ex)
        {
            if (ex == null || ex.Reason == null || ex.Reason.Translations == null || ex.Reason.Translations.Count == 0)
            {
                return string.Empty;
            }

            var faultReasonText = ex.Reason.Translations.FirstOrDefault(x => x.XmlLang == "ru" || x.XmlLang == "en-us");

            return faultReasonText != null
                ? faultReasonText.Text
                : string.Empty;
        }
    }
}
