/*
 * Wraps SubmissionClient so that each remote call returns a LicenseOptions-based result instead of
 * throwing. The constructor builds the client from AppConfig and copies proxy settings only when
 * the system proxy is enabled. Each public method starts its result with Enabled false, calls the
 * client, copies Success and ErrorMessage, and on a failed response sets Mode to Error and logs. A
 * ResultFailureException has its body parsed back into the result by ApplyFailure. Any other
 * exception goes to LogError, which picks a logger by exception type, and to GetFailureMode, which
 * chooses a Mode separating connection failures from other errors.
 */
using System.Net;
using log4net;
using System;
using System.Runtime.Serialization.Json;
using Addresses;
using Newtonsoft.Json;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using AmaCore;
using App.Bridge;
using App.Browser;
using App.Calendar.Refresh;
using App.Elements;
using App.Resources;
using Licensing;
namespace DebtorProcedures
{
    /// <summary>
    /// Holds one SubmissionClient for its lifetime. Instances share only the static logger.
    /// </summary>
    public class ApiClient
    {
        /// <summary>
        /// Created once in the constructor and reused by every call. Proxy fields are set on it
        /// before any request is made.
        /// </summary>
        private readonly SubmissionClient client;


        public ApiClient()
        {

            string reportFolder = AppConfig.Instance().PacketReportFolder;
            client = new SubmissionClient(reportFolder);

            // Host, port, user and password are copied only when UseSystemProxy is true. Otherwise
            // the client keeps the proxy values it was constructed with.
            if (AppConfig.Instance().UseSystemProxy)
            {

                client.proxyHost = AppConfig.Instance().ProxyHost;
                client.proxyPort = AppConfig.Instance().ProxyPort;
                client.proxyUserName = AppConfig.Instance().ProxyUser;
                client.proxyPassword = AppConfig.Instance().ProxyPassword;

            }
        }


        /// <summary>
        /// Resolves the record for key using details built from input plus the token stored on
        /// disk. BuildDetails runs before the try, so a null input throws NullReferenceException
        /// out of this method instead of being turned into a result.
        /// </summary>
        public DetailResult SubmitRequest(CallInput input, string key)
        {
            SubmissionDetails details = BuildDetails(input);
            // Returns null when the token file is missing, unreadable or holds no prefixed token.
            // That null is passed to ResolveRecord unchanged.
            string token = ReadStoredToken();


            SubmissionResult response = null;

            string operation = StringTable.SubmitRequestOperation();


            DetailResult result = new DetailResult();
            // Starting disabled means every exception path returns Enabled false, unless
            // ApplyFailure copies a Success value from the failure body.
            result.Enabled = false;

            // The specific ResultFailureException clause must come before the general Exception
            // clause. C# rejects a later catch that an earlier one already covers.
            try
            {
                response = client.ResolveRecord(key, details, token);
                // If ResolveRecord returned null, reading Success would throw
                // NullReferenceException. The general catch would then log it as unexpected and
                // set Mode to Full.
                result.Enabled = response.Success;

                result.Label = response.ErrorMessage;


                if (response.Success)
                {
                    result.Reference = response.Reference;
                    if (string.IsNullOrEmpty(result.Reference))
                    {
                        log.InfoFormat(StringTable.SubmitRequestInfoFormat(), result.Reference);
                    }
                }
                else
                {
                    result.Mode = ViewMode.Error;
                    log.ErrorFormat(StringTable.SubmitRequestErrorFormat(), response.ErrorMessage);
                }
            }
            catch (ValidatedClientBase.ResultFailureException failure)
            {
                try
                {
                    // If the body does not parse, or parses to null, the inner catch logs the
                    // original failure instead. Mode then keeps whatever LicenseOptions gave it,
                    // because ApplyFailure sets Mode only after reading the response.
                    this.ApplyFailure<SubmissionResult>(failure.ResponseBody, result);
                    log.ErrorFormat(StringTable.SubmitRequestErrorFormat(), result.Label);
                }
                catch (Exception)
                {
                    LogError(operation, failure);
                }
            }
            catch (Exception ex)
            {
                LogError(operation, ex);
                // Set after logging. For example, a WebException without a protocol error gives
                // Wide.
                result.Mode = GetFailureMode(ex);
            }
            return result;
        }


        /// <summary>
        /// Sends the pair through FindFqsByName and returns a MessageResult typed as
        /// LicenseOptions. Its Message is never set here, so callers get only Enabled, Label and
        /// Mode.
        /// </summary>
        public LicenseOptions PostPair(string key, string value)
        {
            ValidatedClientBase.ApiResult response = null;

            string operation = StringTable.PostPairOperation();

            MessageResult result = new MessageResult();
            result.Enabled = false;

            try
            {
                response = client.FindFqsByName(key, value);
                result.Enabled = response.Success;
                // Label takes ErrorMessage whether or not the call succeeded. A successful
                // response that carries a message still shows that text.
                result.Label = response.ErrorMessage;


                if (!response.Success)
                {
                    log.ErrorFormat(StringTable.PostPairErrorFormat(), response.ErrorMessage);
                    result.Mode = ViewMode.Error;
                }
            }
            catch (ValidatedClientBase.ResultFailureException failure)
            {
                try
                {
                    this.ApplyFailure<ValidatedClientBase.ApiResult>(failure.ResponseBody, result);
                    log.ErrorFormat(StringTable.PostPairErrorFormat(), result.Label);
                }
                catch (Exception)
                {
                    LogError(operation, failure);
                }
            }
            catch (Exception ex)
            {
                LogError(operation, ex);
                result.Mode = GetFailureMode(ex);
            }
            return result;
        }


        /// <summary>
        /// Checks number against the configured pattern before calling LoadFqs. A non-matching
        /// number skips the call and returns Enabled false with Mode Normal, which callers can tell
        /// apart from a server error (Mode Error) or an exception (Wide, Expanded or Full).
        /// </summary>
        public LicenseOptions PostWithValidation(string key, string number)
        {
            string operation = StringTable.PostWithValidationOperation();

            LicenseOptions result = new LicenseOptions();
            result.Enabled = false;

            try
            {
                // A null number makes Regex.IsMatch throw ArgumentNullException. That lands in the
                // general catch, is logged as unexpected and gives Mode Full.
                if (this.IsValidNumber(number))
                {
                    ValidatedClientBase.ApiResult response = client.LoadFqs(key, number);
                    result.Enabled = response.Success;
                    result.Label = response.ErrorMessage;

                    if (!response.Success)
                    {
                        result.Mode = ViewMode.Error;
                        log.ErrorFormat(StringTable.PostWithValidationErrorFormat(), response.ErrorMessage);
                    }
                }
                else
                {
                    result.Mode = ViewMode.Normal;
                }
            }
            catch (ValidatedClientBase.ResultFailureException failure)
            {
                try
                {
                    this.ApplyFailure<ValidatedClientBase.ApiResult>(failure.ResponseBody, result);
                    log.ErrorFormat(StringTable.PostWithValidationErrorFormat(), result.Label);
                }
                catch (Exception)
                {
                    LogError(operation, failure);
                }
            }
            catch (Exception ex)
            {
                LogError(operation, ex);
                result.Mode = GetFailureMode(ex);
            }
            return result;
        }


        /// <summary>
        /// Same pattern as PostWithValidation, but with no local check: the details built from
        /// input go straight to FindFqs. BuildDetails is outside the try, so a null input throws
        /// out of this method.
        /// </summary>
        public LicenseOptions PostWithRequest(string key, CallInput input)
        {
            string operation = StringTable.PostWithRequestOperation();
            SubmissionDetails details = BuildDetails(input);

            LicenseOptions result = new LicenseOptions();
            result.Enabled = false;

            try
            {
                ValidatedClientBase.ApiResult response = client.FindFqs(key, details);
                result.Enabled = response.Success;
                result.Label = response.ErrorMessage;


                if (!response.Success)
                {
                    result.Mode = ViewMode.Error;
                    log.ErrorFormat(StringTable.PostWithRequestErrorFormat(), response.ErrorMessage);
                }
            }
            catch (ValidatedClientBase.ResultFailureException failure)
            {
                try
                {
                    this.ApplyFailure<ValidatedClientBase.ApiResult>(failure.ResponseBody, result);
                    log.ErrorFormat(StringTable.PostWithRequestErrorFormat(), result.Label);

                }
                catch (Exception)
                {
                    LogError(operation, failure);
                }
            }
            catch (Exception ex)
            {
                LogError(operation, ex);
                result.Mode = GetFailureMode(ex);
            }
            return result;
        }


        /// <summary>
        /// Loads the record for key. On success it copies the server's Message into the result; on
        /// failure it leaves Message null and sets Mode to Error.
        /// </summary>
        public MessageResult QueryOne(string key)
        {
            StatusResult response = null;
            string operation = StringTable.QueryOneOperation();

            MessageResult result = new MessageResult();
            result.Enabled = false;

            try
            {
                response = client.LoadRecord(key);
                result.Enabled = response.Success;
                result.Label = response.ErrorMessage;

                if (response.Success)
                {
                    result.Message = response.Message;
                }
                else
                {
                    log.ErrorFormat(StringTable.QueryOneErrorFormat(), response.ErrorMessage);
                    result.Mode = ViewMode.Error;
                }

            }
            catch (ValidatedClientBase.ResultFailureException failure)
            {
                try
                {
                    this.ApplyFailure<StatusResult>(failure.ResponseBody, result);
                    log.ErrorFormat(StringTable.QueryOneErrorFormat(), result.Label);

                }
                catch (Exception)
                {
                    LogError(operation, failure);
                }
            }


            catch (Exception ex)
            {
                LogError(operation, ex);
                result.Mode = GetFailureMode(ex);
            }
            return result;
        }

        #region Private methods

        /// <summary>
        /// Parses a failure body with Newtonsoft as TResponse, copies Success and ErrorMessage,
        /// then forces Mode to Error whatever Success says. A parse error, or a null parse result,
        /// throws before Mode is set, and the caller's inner catch handles it.
        /// </summary>
        private void ApplyFailure<TResponse>(string content, LicenseOptions result) where TResponse : ValidatedClientBase.ApiResult
        {
            TResponse response = JsonConvert.DeserializeObject<TResponse>(content);
            result.Enabled = response.Success;
            result.Label = response.ErrorMessage;
            result.Mode = ViewMode.Error;
        }

        /// <summary>
        /// Проверка валидности номера
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private bool IsValidNumber(string value)
        {
            string numberPattern = StringTable.NumberPattern();
            // IsMatch accepts a match anywhere in value unless the pattern is anchored. Whether a
            // partial number passes therefore depends on the pattern text.
            return System.Text.RegularExpressions.Regex.IsMatch(value, numberPattern);
        }


        /// <summary>
        /// Проверка на наличие причины ошибки
        /// </summary>
        private ViewMode GetFailureMode(Exception error)
        {
            // Worked cases: a WebException with Status ConnectFailure gives Wide, and one with
            // ProtocolError gives Expanded. An HttpResponseException is judged by its inner
            // exception, so a null or non-WebException inner gives Expanded. Anything else, such
            // as ArgumentNullException, gives Full.
            if (error is WebException)
            {
                if (this.IsConnectionFailure(error))
                {
                    return ViewMode.Wide;
                }
                else
                {
                    return ViewMode.Expanded;
                }
            }
            else if (error is HttpClientBase.HttpResponseException)
            {
                if (this.IsConnectionFailure(error.InnerException))
                {
                    return ViewMode.Wide;
                }
                else
                {
                    return ViewMode.Expanded;
                }
            }
            else
            {
                return ViewMode.Full;
            }
        }

        /// <summary>
        /// Every CallInput value goes to a differently named field. This method is the only place
        /// that pairing exists, so swapping two lines sends values under the wrong field with no
        /// error.
        /// </summary>
        private SubmissionDetails BuildDetails(CallInput input)
        {
            SubmissionDetails details = new SubmissionDetails();
            details.NameAlternate = input.GetEndpoint();
            details.Name = input.GetToken();
            details.Email = input.GetSessionId();
            details.Phone = input.GetUserId();
            details.Kind = MapKind(input.GetKind());
            details.PhoneAlternate = input.GetRegion();
            details.EmailAlternate = input.GetTenantId();
            return details;
        }

        /// <summary>
        /// The default branch covers values outside the three named ones, for example an integer
        /// cast to SortOrder. It returns the kind enum's zero value rather than throwing.
        /// </summary>
        private SubmissionDetails.SubmissionKind MapKind(SortOrder kind)
        {
            switch (kind)
            {
                case SortOrder.Ascending:
                    return SubmissionDetails.SubmissionKind.Standard;
                case SortOrder.Descending:
                    return SubmissionDetails.SubmissionKind.Advanced;
                case SortOrder.Unsorted:
                    return SubmissionDetails.SubmissionKind.Premium;
                default:
                    return default(SubmissionDetails.SubmissionKind);
            }
        }

        /// <summary>
        /// Builds the path from the user's ApplicationData folder, a subfolder name and a file
        /// name. It returns null when reading throws (after logging), when group 1 of the pattern
        /// is missing or empty, or when the trimmed value lacks the prefix. A missing file is not
        /// an error: content keeps its initial value and goes through the same match.
        /// </summary>
        private string ReadStoredToken()
        {
            string path = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.AppDataFolderName()), StringTable.TokenFileName());
            string token = null;
            string content = StringTable.EmptyText();

            try
            {
                if (File.Exists(path))
                {
                    content = File.ReadAllText(path);
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.TokenFileReadError(), ex);
                return null;
            }

            string pattern = StringTable.TokenPattern();
            Match match = Regex.Match(content, pattern);
            // A failed match still reports the pattern's group count, and a failed group's Value
            // is String.Empty. The emptiness test is therefore what rejects a non-match.
            if (match.Groups.Count > 1 && !string.IsNullOrEmpty(match.Groups[1].Value))
            {
                string value = match.Groups[1].Value.Trim();
                if (value.StartsWith(StringTable.TokenPrefix()))
                {
                    // Replace removes every occurrence of the prefix, not just the leading one, so
                    // the prefix text is also stripped from inside the token.
                    token = value.Replace(StringTable.TokenPrefix(), StringTable.EmptyText());
                }
            }
            return token;
        }

        /// <summary>
        /// Tests types in this order and the first match wins. Any type not listed goes to
        /// LogUnexpectedError, which attaches the exception itself.
        /// </summary>
        private void LogError(string operation, Exception error)
        {
            if (error is WebException)
            {
                LogWebException(operation, (WebException)error);
                return;
            }
            if (error is HttpClientBase.DeserializationException)
            {
                LogDeserializationError(operation, (HttpClientBase.DeserializationException)error);
                return;
            }
            if (error is HttpClientBase.RequestExecutionException)
            {
                LogExecutionError(operation, (HttpClientBase.RequestExecutionException)error);
                return;
            }
            if (error is HttpClientBase.HttpResponseException)
            {
                LogHttpError(operation, (HttpClientBase.HttpResponseException)error);
                return;
            }
            this.LogUnexpectedError(operation, error);
        }

        private bool IsConnectionFailure(Exception error)
        {
            // ProtocolError means a response arrived with an error status, so it is not a
            // connection failure. Any other status, such as a timeout or failed name resolution,
            // is. Null or non-WebException input gives false.
            return error is WebException && ((WebException)error).Status != WebExceptionStatus.ProtocolError;
        }

        private void LogHttpError(string operation, HttpClientBase.HttpResponseException error)
        {
            // Uses the request URL stored on the HttpResponseException, since the inner
            // WebException may carry no response to take a URL from.
            if (error.InnerException != null && error.InnerException is WebException)
            {
                WebException webError = (WebException)error.InnerException;
                LogWebException(operation, error.RequestUrl, webError);
                return;
            }
            this.LogUnexpectedError(operation, error);
        }

        private void LogWebException(string operation, WebException error)
        {
            HttpWebResponse response = error.Response as HttpWebResponse;
            // With no HTTP response the URL falls back to StringTable.EmptyText(), and the
            // overload below then logs a network error.
            string url = response != null ? response.ResponseUri.OriginalString : StringTable.EmptyText();
            LogWebException(operation, url, error);
        }

        private void LogWebException(string operation, string url, WebException error)
        {
            HttpWebResponse response = error.Response as HttpWebResponse;
            // Any response object, whatever its status, means the server replied, so it is logged
            // as an HTTP status. Only a missing response is logged as a network error with the
            // exception attached.
            if (response != null)
            {
                HttpStatusCode statusCode = response.StatusCode;
                string body = StringTable.EmptyText();
                LogHttpStatus(operation, url, statusCode, body);
                return;
            }
            this.LogNetworkError(operation, url, error);
        }

        private void LogHttpStatus(string operation, string url, HttpStatusCode statusCode, string body)
        {
            StringBuilder message = new StringBuilder();
            message.Append(StringTable.HttpErrorHeader());
            message.AppendFormat(StringTable.OperationFormat(), operation).AppendLine();
            // Passes the status both as a number and as the enum name. For HttpStatusCode.NotFound
            // the format receives 404 and NotFound.
            message.AppendFormat(StringTable.StatusCodeFormat(), (int)statusCode, statusCode.ToString()).AppendLine();
            message.Append(StringTable.Separator()).AppendLine();
            log.Error(message.ToString());
        }

        private void LogNetworkError(string operation, string url, WebException error)
        {
            StringBuilder message = new StringBuilder();
            message.Append(StringTable.NetworkErrorHeader()).AppendLine();
            message.AppendFormat(StringTable.OperationFormat(), operation);
            message.Append(StringTable.Separator()).AppendLine();
            // Hands the exception to log4net so its message and stack trace are written along with
            // the header.
            log.Error(message.ToString(), error);
        }

        private void LogDeserializationError(string operation, HttpClientBase.DeserializationException error)
        {
            string url = error.RequestUrl;
            string body = error.ResponseBody;
            string header = StringTable.DeserializationErrorHeader();
            // Takes URL and body from the exception and uses the deserialization header.
            // LogExecutionError differs only in the exception type and header it uses.
            LogApiError(header, operation, url, body);
        }

        private void LogExecutionError(string operation, HttpClientBase.RequestExecutionException error)
        {
            string url = error.RequestUrl;
            string body = error.ResponseBody;
            string header = StringTable.ExecutionErrorHeader();
            // Same path as LogDeserializationError, but with the execution-error header.
            LogApiError(header, operation, url, body);
        }

        private void LogApiError(string header, string operation, string url, string body)
        {
            StringBuilder message = new StringBuilder();
            // The message is the caller's header, a line naming the operation, then the separator.
            message.Append(header);
            message.AppendFormat(StringTable.OperationFormat(), operation).AppendLine();
            message.Append(StringTable.Separator());
            log.Error(message.ToString());
        }

        private void LogUnexpectedError(string operation, Exception error)
        {
            // Only the operation name goes into the format. The exception is passed to log.Error
            // separately so log4net records its details.
            string message = string.Format(StringTable.UnexpectedErrorFormat(), operation);
            log.Error(message, error);
        }

        #endregion

        /// <summary>
        /// Static logger named after ApiClient. The runtime initializes it before first use, so its
        /// place at the end of the class has no effect.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(ApiClient));
    }
}
