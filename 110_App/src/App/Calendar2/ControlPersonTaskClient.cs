/*
 * Client for a remote HTTP service that authenticates with a token in the query string. It fetches
 * task data by INN and optional OGRN or by task id, fetches cofounder lists, and downloads a
 * report archive to the temp folder. Each public method builds its URL on URLConstants.AMODATA,
 * sends it through SendRequest, reads the body with ReadResponseLines and deserializes it with
 * Json.NET. Errors pass through two layers: SendRequest logs failures and turns protocol errors
 * whose body parses as task data into ControlPersonTaskDataException. WebExceptions that reach a
 * public method are then mapped by HTTP status in HandleWebException or
 * HandleDownloadWebException. HideToken masks the token in every logged URL.
 */
using System;
using System.Data;
using System.IO;
using System.Net;
using System.Text;
using App.Resources;
using Interop.Mimelio.Subsidiary.Model;
using log4net;
using Newtonsoft.Json;

namespace App.Calendar2
{
    /// <summary>
    /// Клиент для доступа к серверу Mimelio
    /// </summary>
    public class ControlPersonTaskClient
    {
        private const string MIMELIO_SERVER_URL_V2 = "https://taskserver.example";
        /// <summary>
        /// Appended as the token query parameter to every URL and masked by HideToken before a URL
        /// is logged.
        /// </summary>
        private readonly string mimelioToken;
        /// <summary>
        /// Null unless the two-argument constructor is used; in that case SendRequest leaves the
        /// request's default proxy in place.
        /// </summary>
        private readonly IWebProxy proxyServer;
        private static ILog log = LogManager.GetLogger(typeof(ControlPersonTaskClient));

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="a_mimelioToken">Идентификатор пользователя</param>
        public ControlPersonTaskClient(string a_mimelioToken)
        {
            mimelioToken = a_mimelioToken;
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="a_mimelioToken">Идентификатор пользователя</param>
        /// <param name="a_proxyServer">Прокси-сервер для подключения</param>
        public ControlPersonTaskClient(string a_mimelioToken, IWebProxy a_proxyServer)
            : this(a_mimelioToken)
        {
            proxyServer = a_proxyServer;
        }

        /// <summary>
        /// Получить карточку сведений о компаниии для данного поручение по ИНН и ОГРН
        /// </summary>
        /// <param name="inn">ИНН</param>
        /// <param name="ogrn">ОГРН</param>
        /// <returns>Карточка информации о компаниии для данного поручения</returns>
        public ControlPersonTaskData GetTaskByKey(string inn, string ogrn = null)
        {
            // Example: with inn 7701 and no ogrn, the URL is the AMODATA base followed by
            // v2/inn/7701?token= and the token.
            StringBuilder urlSb = new StringBuilder();
            urlSb.Append(URLConstants.AMODATA);
            urlSb.AppendFormat("v2/inn/{0}", inn);
            urlSb.AppendFormat("?token={0}", mimelioToken);
            // The Trim check adds the OGRN parameter only when the value has at least one
            // non-blank character, so a value such as "  " is left out.
            if (!String.IsNullOrEmpty(ogrn) && ogrn.Trim().Length > 0)
            {
                urlSb.AppendFormat("&orgn={0}", ogrn);
            }
            HttpWebResponse response = null;
            try
            {
                // отправка запроса
                response = SendRequest(urlSb.ToString(), AMODATAConstants.CONTENT_TYPE);
            }
            catch (WebException webException)
            {
                // HandleWebException throws on every path, so code below this point runs only when
                // SendRequest returned a response.
                HandleWebException(webException);
            }
            string responseData = null;
            try
            {
                //получение ответа от сервера
                responseData = ReadResponseLines(response);
                // The body was cut to at most 100 lines by ReadResponseLines before it is parsed.
                ControlPersonTaskData result = JsonConvert.DeserializeObject<ControlPersonTaskData>(responseData);
                return result;
            }
            catch (Exception exc)
            {
                // A failure to read or parse is logged with the masked URL and the raw body. It is
                // then wrapped in a plain Exception, with the original kept as the inner
                // exception.
                log.ErrorFormat(AMODATAConstants.DESERIALIZE_ERROR_MSG, (object)HideToken(urlSb.ToString()), (object)responseData);
                throw new Exception(AMODATAConstants.WEBEXCEPTION_MSG, exc);
            }
        }

        /// <summary>
        /// Получить карточку сведений о компаниии для данного id поручения
        /// </summary>
        /// <param name="a_taskId">ID задачи</param>
        /// <returns>Карточка информации о компаниии для данного поручения</returns>
        public ControlPersonTaskData GetTaskById(uint a_taskId)
        {
            StringBuilder urlSb = new StringBuilder();
            urlSb.Append(URLConstants.AMODATA);
            // Example: task id 42 gives the AMODATA base followed by v2/task/get/42?token= and the
            // token.
            urlSb.AppendFormat("v2/task/get/{0}", a_taskId);
            urlSb.AppendFormat("?token={0}", mimelioToken);
            HttpWebResponse response = null;
            try
            {
                // отправка запроса
                response = SendRequest(urlSb.ToString(), AMODATAConstants.CONTENT_TYPE);
            }
            catch (WebException webException)
            {
                HandleWebException(webException);
            }
            string responseData = null;
            try
            {
                //получение ответа от сервера
                responseData = ReadResponseLines(response);
                ControlPersonTaskData result = JsonConvert.DeserializeObject<ControlPersonTaskData>(responseData);
                // A task whose StatusId is Error counts as a failure even though the HTTP call
                // itself succeeded.
                if (result != null && result.StatusId == ControlPersonTaskStatuses.Error)
                {
                    // The status code logged here is the successful one, because the HTTP request
                    // did not fail.
                    LogStatusError(urlSb.ToString(), responseData, response.StatusCode);
                    if (String.IsNullOrEmpty(result.Error))
                    {
                        // A blank Error is filled with the same text used as the exception
                        // message, so callers that read result.Error get a message.
                        result.Error = StringTable.LocalText472();
                    }
                    // Callers act on the task data of this exception, so it passes the format
                    // catch below unwrapped.
                    throw new ControlPersonTaskDataException(result, StringTable.LocalText472());
                }
                return result;
            }
            catch (ControlPersonTaskDataException)
            {
                throw;
            }
            catch (Exception exc)
            {
                log.ErrorFormat(AMODATAConstants.DESERIALIZE_ERROR_MSG, (object)HideToken(urlSb.ToString()), (object)responseData);
                throw new Exception(AMODATAConstants.WEBEXCEPTION_MSG, exc);
            }
        }

        /// <summary>
        /// Получить список учредителей для данного id поручения
        /// </summary>
        /// <param name="a_taskId">ID задачи</param>
        /// <returns>список учредителей</returns>
        public System.Collections.Generic.IList<MimelioControlPersonV2> GetCofounders(uint a_taskId)
        {
            // Stays null when the body has no result or no cofounders array, so callers get null
            // and not an empty list. An empty array gives an empty list.
            System.Collections.Generic.List<MimelioControlPersonV2> result = null;
            StringBuilder urlSb = new StringBuilder();
            urlSb.Append(URLConstants.AMODATA);
            urlSb.AppendFormat("v2/task/{0}/cofounders", a_taskId);
            urlSb.AppendFormat("?token={0}", mimelioToken);
            HttpWebResponse response = null;
            try
            {
                // отправка запроса
                response = SendRequest(urlSb.ToString(), AMODATAConstants.CONTENT_TYPE);
            }
            catch (WebException webException)
            {
                HandleWebException(webException);
            }
            string responseData = null;
            try
            {
                //получение ответа от сервера
                responseData = ReadResponseLines(response);
                CofounderContainer container = JsonConvert.DeserializeObject<CofounderContainer>(responseData);
                // container is not checked for null. If deserialization yields null, this line
                // throws NullReferenceException, which the catch below wraps like any parse error.
                if (container.result != null && container.result.cofounders != null)
                {
                    result = new System.Collections.Generic.List<MimelioControlPersonV2>();
                    foreach (var cofounderData in container.result.cofounders)
                    {
                        // Each item is converted separately; a conversion failure aborts the whole
                        // list through the catch.
                        result.Add(CofounderData.ConvertToMimelioControlPersonV2(cofounderData));
                    }
                }
            }
            catch (Exception exc)
            {
                log.ErrorFormat(AMODATAConstants.DESERIALIZE_ERROR_MSG, (object)HideToken(urlSb.ToString()), (object)responseData);
                throw new Exception(AMODATAConstants.WEBEXCEPTION_MSG, exc);
            }
            return result;
        }

        /// <summary>
        /// Скачать архив с данными по торгам для данного id задачи
        /// </summary>
        /// <param name="a_taskId">ID задачи</param>
        /// <param name="zipContentfileName">имя zip-файла</param>
        /// <param name="dataDirPath">каталог с данными</param>
        /// <param name="asZipRecord">флаг записи в формате "как в выгрузке"</param>
        /// <param name="asCSV">флаг записи в формате .csv файла</param>
        /// <param name="asXLS">флаг записи в формате .xls файла</param>
        /// <returns>путь к скачанному архиву</returns>
        public string DownloadReport(uint a_taskId, string zipContentfileName, string dataDirPath, bool asZipRecord, bool asCSV, bool asXLS)
        {

            StringBuilder urlSb = new StringBuilder();
            urlSb.Append(URLConstants.AMODATA);
            // Unlike the task id, the file name and folder path go through Uri.EscapeDataString;
            // for example, a space becomes %20.
            urlSb.AppendFormat("v2/task/portaluniq/download/{0}", a_taskId);
            urlSb.AppendFormat("?token={0}", mimelioToken);
            if (!String.IsNullOrEmpty(zipContentfileName))
            {
                urlSb.AppendFormat("&filename={0}", Uri.EscapeDataString(zipContentfileName));
            }
            if (!String.IsNullOrEmpty(dataDirPath))
            {
                urlSb.AppendFormat("&folderpath={0}", Uri.EscapeDataString(dataDirPath));
            }
            // Each format flag adds its own parameter only when true; false flags are left out of
            // the URL rather than sent as false.
            if (asZipRecord)
            {
                urlSb.Append("&downloadasrecord1=true");
            }
            if (asCSV)
            {
                urlSb.Append("&downloadascsv1=true");
            }
            if (asXLS)
            {
                urlSb.Append("&downloadasxls1=true");
            }

            string fileName = string.Empty;
            HttpWebResponse response = null;
            try
            {
                // The request carries the archive content type instead of the JSON one used by the
                // other methods.
                response = SendRequest(urlSb.ToString(), AMODATAConstants.ARCHIVE_CONTENT_TYPE);
            }
            catch (WebException webException)
            {
                // Like HandleWebException, this throws on every path; only its text for status 400
                // differs.
                HandleDownloadWebException(webException);
            }

            // The local name depends only on today's date, formatted with a pattern from
            // StringTable. Two downloads on the same day therefore write to the same path in the
            // temp folder.
            String dispositionValue = String.Format("PortalUniq_{0}.zip", DateTime.Now.Date.ToString(StringTable.LocalText510()));
            fileName = Path.Combine(Path.GetTempPath(), dispositionValue);
            // Both status 200 and an exact match of the content type string are required. Any
            // other combination is treated as an error response.
            if (response.StatusCode == HttpStatusCode.OK && response.ContentType == AMODATAConstants.ARCHIVE_CONTENT_TYPE)
            {
                // The old file is deleted first because SaveToFile opens with OpenOrCreate, which
                // does not truncate. Without this, a shorter download would keep the tail of the
                // earlier file.
                if (File.Exists(fileName))
                {
                    File.Delete(fileName);
                }

                using (Stream stream = response.GetResponseStream())
                {
                    SaveToFile(fileName, stream);
                }

            }
            else
            {
                //чтение сообщения об ошибке
                string responseData = ReadResponseLines(response);
                // Reached for any response that is not a 200 with the archive content type. Its
                // body is read as text only so that it can be logged.
                log.ErrorFormat("Ошибка ответа от сервера, " +
                    "Url={0}:Data={1}", HideToken(urlSb.ToString()), responseData);
                // The exception carries no server text and no inner exception; the details are
                // only in the log.
                throw new Exception(AMODATAConstants.WEBEXCEPTION_MSG);
            }
            return fileName;
        }

        
        /// <summary>
        /// Сохранить содержимое потока в файл
        /// </summary>
        /// <param name="fileName">Путь к файлу</param>
        /// <param name="responseStream">Поток, ассоциированный с ответом сервера</param>
        private void SaveToFile(string fileName, Stream responseStream)
        {
            // FileAccess.Write with OpenOrCreate creates the file if needed and writes from offset
            // 0.
            using (FileStream stream1 = new FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Write))
            {
                byte[] buffer = new byte[4096];
                int bytesread = 0;
                // Read may return fewer than 4096 bytes, so only bytesread bytes are written each
                // pass. The loop ends when Read returns 0 at the end of the stream.
                while ((bytesread = responseStream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    stream1.Write(buffer, 0, bytesread);
                }
            }
        }

        /// <summary>
        /// Отправить запрос к серверу
        /// </summary>
        /// <param name="url">url</param>
        /// <param name="contentType">content-type</param>
        /// <returns>http-ответ</returns>
        private HttpWebResponse SendRequest(string url, string contentType)
        {
            // No request body is written; the method comes from AMODATAConstants.POST_METHOD, and
            // ContentType only sets the header.
            HttpWebRequest queryRequest = (HttpWebRequest)HttpWebRequest.Create(url);
            queryRequest.ContentType = contentType;
            // 30000 ms, that is 30 seconds, for GetResponse before a timeout WebException is
            // raised.
            queryRequest.Timeout = 30000;
            if (proxyServer != null)
            {
                queryRequest.Proxy = proxyServer;
            }
            queryRequest.Method = AMODATAConstants.POST_METHOD;
            try
            {
                return (HttpWebResponse)queryRequest.GetResponse();
            }
            catch (WebException webException)
            {
                // Only protocol errors carry a server response whose body can describe the failure
                // as task data.
                if (webException.Status == WebExceptionStatus.ProtocolError)
                {
                    HttpWebResponse response = webException.Response as HttpWebResponse;
                    String errorMessage = ReadResponseText(response);
                    // An empty or unparsable body gives null here. An empty body also comes back
                    // when the charset is unknown, because ReadResponseText then returns an empty
                    // string.
                    ControlPersonTaskData result = ParseTaskData(errorMessage);
                    if (result != null)
                    {
                        // Permanent errors are not logged here; every other parsed error is logged
                        // before the typed exception is thrown.
                        if (!IsPermanentError(result))
                        {
                            LogRequestError(url, errorMessage.ToString(), webException);
                        }
                        // CreateTaskException chooses the message from result.Error and keeps the
                        // original WebException as the inner exception.
                        throw CreateTaskException(webException, result);
                    }
                    else
                    {
                        LogRequestError(url, errorMessage.ToString(), webException);
                        // throw; keeps the original WebException and its stack, so the public
                        // method's handler maps it by status code. Its response body has already
                        // been consumed above.
                        throw;
                    }
                }
                else
                {
                    // Timeouts and connection failures have no response, so an empty body is
                    // logged. The replacement WebException keeps the same Status, and
                    // HandleWebException then rethrows it unchanged because Status is not
                    // ProtocolError.
                    String responseData = String.Empty;
                    LogRequestError(url, responseData, webException);
                    throw new WebException(AMODATAConstants.WEBEXCEPTION_MSG + AMODATAConstants.CONNECT_ERROR_MSG, webException, webException.Status, null);
                }
            }
        }


        /// <summary>
        /// Обработка WebException
        /// </summary>
        /// <param name="exc">WebException</param>
        private void HandleWebException(WebException exc)
        {
            // Failures that are not protocol errors pass through unchanged.
            if (exc.Status != WebExceptionStatus.ProtocolError)
            {
                throw exc;
            }

            // Disposing the response at the end of this block releases the connection after the
            // body has been drained.
            using (HttpWebResponse response = exc.Response as HttpWebResponse)
            {
                // The text that is read is discarded, and only the status code chooses the
                // message. 400 and 502 share a message, 401 becomes MimelioSubscriptionException,
                // and every other code gets a generic error. Each new exception keeps exc as its
                // inner exception.
                ReadResponseLines(response);
                if (response.StatusCode == HttpStatusCode.BadRequest)
                {
                    throw new WebException("Некорректные параметры запроса", exc, WebExceptionStatus.ProtocolError, null);
                }
                else if (response.StatusCode == HttpStatusCode.Unauthorized)
                {
                    throw new MimelioSubscriptionException("Недостаточно прав для доступа к запрашиваемому ресурсу", exc);
                }
                else if (response.StatusCode == HttpStatusCode.BadGateway)
                {
                    throw new WebException("Некорректные параметры запроса", exc, WebExceptionStatus.ProtocolError, null);
                }
                else
                {
                    throw new WebException("Ошибка при обращении к серверу", exc, WebExceptionStatus.ProtocolError, null);
                }
            }
        }

        /// <summary>
        /// Обработка WebException
        /// </summary>
        /// <param name="exc">WebException</param>
        /// <param name="result">Объект с данными о карточке</param>
        private ControlPersonTaskDataException CreateTaskException(WebException exc, ControlPersonTaskData result)
        {
            // Builds the exception without throwing it; SendRequest throws it. Not-found errors
            // are checked first and bad-gateway errors second, and any other Error text gets the
            // service-answer message.
            ControlPersonTaskDataException controlPersonTaskDataException;
            
            if (IsTransientError(result))
            {
                controlPersonTaskDataException = new ControlPersonTaskDataException(result, AMODATAConstants.SERVER_CONNECTION_ERROR, (Exception)exc);
            }
            else if (IsPermanentError(result))
            {
                controlPersonTaskDataException = new ControlPersonTaskDataException(result, AMODATAConstants.MIMELIO_SERVER_CONNECTION_ERROR, (Exception)exc);
            }
            else
            {
                controlPersonTaskDataException = new ControlPersonTaskDataException(result, AMODATAConstants.SERVICE_ANSWER_ERROR, (Exception)exc);
            }
            
            return controlPersonTaskDataException;
        }
        
        /// <summary>
        /// Same mapping as HandleWebException, but for downloads. Its 400 message also says that no
        /// records match the request.
        /// </summary>
        private void HandleDownloadWebException(WebException exc)
        {
            if (exc.Status != WebExceptionStatus.ProtocolError)
            {
                throw exc;
            }

            using (HttpWebResponse response = exc.Response as HttpWebResponse)
            {
                ReadResponseLines(response);
                if (response.StatusCode == HttpStatusCode.BadRequest)
                {
                    throw new WebException("Нет записей, удовлетворяющих поисковый запрос. Некорректные параметры запроса", exc, WebExceptionStatus.ProtocolError, null);
                }
                else if (response.StatusCode == HttpStatusCode.Unauthorized)
                {
                    throw new MimelioSubscriptionException("Недостаточно прав для доступа к запрашиваемому ресурсу", exc);
                }
                else if (response.StatusCode == HttpStatusCode.BadGateway)
                {
                    throw new WebException("Некорректные параметры запроса", exc, WebExceptionStatus.ProtocolError, null);
                }
                else
                {
                    throw new WebException("Ошибка при обращении к серверу", exc, WebExceptionStatus.ProtocolError, null);
                }
            }
        }

        /// <summary>
        /// Получить данные из ответа об отличной от OK
        /// </summary>
        /// <param name="responseBody">Тело ответа</param>
        /// <returns>Результат десериализации</returns>
        private ControlPersonTaskData ParseTaskData(string responseBody)
        {
            // Any parse failure is swallowed and reported as null. SendRequest reads that null as
            // "not task data" and rethrows the WebException.
            try
            {
                return JsonConvert.DeserializeObject<ControlPersonTaskData>(responseBody.ToString());
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Проверка ошибки ControlPersonTaskData
        /// </summary>
        /// <param name="result">ControlPersonTaskData</param>
        /// <returns>Флаг, соответствует/не соответствует</returns>
        public Boolean IsTransientError(ControlPersonTaskData result)
        {
            // True only when Error equals the not-found constant exactly, using case-sensitive
            // string ==. A null result gives false.
            return result == null ? false : result.Error == AMODATAConstants.NOT_FOUND_ERROR;
        }

        /// <summary>
        /// Проверка ошибки ControlPersonTaskData
        /// </summary>
        /// <param name="result">ControlPersonTaskData</param>
        /// <returns>Флаг, соответствует/не соответствует</returns>
        public Boolean IsPermanentError(ControlPersonTaskData result)
        {
            // True only when Error equals the bad-gateway constant exactly; a null result gives
            // false. A true result keeps SendRequest from logging the error.
            return result == null ? false : result.Error == AMODATAConstants.BAD_GATEWAY_ERROR;
        }

        /// <summary>
        /// Прочитать до 100 строк ответа сервера
        /// </summary>
        /// <param name="response">Ответ сервера</param>
        /// <returns>Прочитанные строки ответа</returns>
        private String ReadResponseLines(HttpWebResponse response)
        {
            // The StreamReader decodes with its default encoding. Disposing it also closes the
            // response stream, so a second read of the same response finds nothing.
            StringBuilder result = new StringBuilder();
            using (StreamReader sr = new StreamReader(response.GetResponseStream()))
            {
                int p = 0;
                // At most 100 lines are read; for a 150-line body the loop stops when p reaches
                // 100. AppendLine ends each line with Environment.NewLine, so the original line
                // endings are not kept.
                while (!sr.EndOfStream && p < 100)
                {
                    p++;
                    result.AppendLine(sr.ReadLine());
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// Ответ с сервера
        /// </summary>
        /// <param name="response">Ответ сервера</param>
        /// <returns>Ответ с сервера в строке</returns>
        private String ReadResponseText(HttpWebResponse response)
        {
            // The encoding comes from the response's CharacterSet. A name that GetEncoding rejects
            // throws ArgumentException, and the method then returns an empty string without
            // reading the body.
            Encoding inputEncoding = null;
            try
            {
                inputEncoding = Encoding.GetEncoding(response.CharacterSet);
            }
            catch (ArgumentException)
            {
                return String.Empty;
            }

            try
            {
                Stream stream = response.GetResponseStream();
                // A network stream is usually not seekable; it is then read once, and later readers
                // find it at its end.
                if (stream.CanRead && inputEncoding != null)
                {
                    int bufferSize = 1024;
                    byte[] buffer = new byte[bufferSize];
                    int actualLength = 0;
                    StringBuilder builder = new StringBuilder();
                    UTF8Encoding utfEncoding = new UTF8Encoding(false);
                    // Chunks of up to 1024 bytes are read. A UTF-8 body is decoded directly; any
                    // other encoding is first converted to UTF-8 bytes and then decoded, so the
                    // text is the same either way.
                    while ((actualLength = stream.Read(buffer, 0, bufferSize)) > 0)
                    {
                        //если кодировка ответа не соответствует кодировке по умолчанию, то перекодируем
                        if (inputEncoding.CodePage == utfEncoding.CodePage)
                        {
                            builder.Append(utfEncoding.GetString(buffer, 0, actualLength));
                        }
                        else
                        {
                            byte[] convertedBuffer = Encoding.Convert(inputEncoding, utfEncoding, buffer, 0, actualLength);
                            builder.Append(utfEncoding.GetString(convertedBuffer));
                        }
                    }
                    // Only a seekable stream is rewound, so that a later reader can start again
                    // from the beginning.
                    if (stream.CanSeek)
                        stream.Position = 0;
                    return builder.ToString();
                }
                return String.Empty;
            }
            catch (ObjectDisposedException)
            {
                // A stream that was already closed, for example by an earlier reader, gives an
                // empty string and not an exception.
                return String.Empty;
            }
        }
        
        /// <summary>
        /// Записать в лог запрос и результат запроса
        /// </summary>
        /// <param name="url">Url для обработки запроса</param>
        /// <param name="errorMessage">Результат запроса</param>
        /// <param name="webException">WebException</param>
        private void LogRequestError(string url, string errorMessage, WebException webException)
        {
            // For protocol errors, the log holds the masked URL, the numeric and named status (for
            // example StatusCode=404;Description=NotFound) and any non-empty body, with no
            // exception attached. For other errors, the log holds only the masked URL, with the
            // exception attached.
            if (webException.Status == WebExceptionStatus.ProtocolError)
            {
                StringBuilder errorData = new StringBuilder();
                errorData.Append(AMODATAConstants.WEBEXCEPTION_MSG);
                errorData.AppendFormat("Url={0}", (object)HideToken(url));
                HttpWebResponse response = webException.Response as HttpWebResponse;
                if (response != null)
                {
                    errorData.AppendFormat("StatusCode={0};Description={1}", (object)(int)
                        response.StatusCode, (object)response.StatusCode);
                }
                if (!String.IsNullOrEmpty(errorMessage))
                {
                    errorData.AppendFormat("Message={0}", (object)errorMessage);
                }
                log.Error((object)errorData.ToString());
            }
            else
            {
                StringBuilder errorData = new StringBuilder();
                errorData.Append(AMODATAConstants.WEBEXCEPTION_MSG);
                errorData.AppendFormat("Url={0}", (object)HideToken(url));
                log.Error((object)errorData.ToString(), (Exception)webException);
            }
        }

        /// <summary>
        /// Записать в лог запрос и результат запроса
        /// </summary>
        /// <param name="url">Url для обработки запроса</param>
        /// <param name="errorMessage">Результат запроса</param>
        /// <param name="statusCode">Код http-ответа сервера</param>
        private void LogStatusError(string url, string errorMessage, HttpStatusCode statusCode)
        {
            // Used after a successful HTTP call whose task data reports an error, so the logged
            // status is usually the successful one, for example 200 with OK.
            StringBuilder errorData = new StringBuilder();
            errorData.Append(AMODATAConstants.WEBEXCEPTION_MSG);
            errorData.AppendFormat("Url={0}", (object)HideToken(url));
            errorData.AppendFormat("StatusCode={0};Description={1}", (object)(int)statusCode,
                (object)statusCode);
            if (!String.IsNullOrEmpty(errorMessage))
            {
                errorData.AppendFormat("Message={0}", (object)errorMessage);
            }
            log.Error((object)errorData.ToString());
        }

        /// <summary>
        /// Скрыть идентификатор пользователя в адресе запроса
        /// </summary>
        /// <param name="url">Адрес запроса</param>
        /// <returns>Адрес без идентификатора пользователя</returns>
        private string HideToken(string url)
        {
            // An empty token is skipped because String.Replace throws ArgumentException when the
            // old value is empty.
            if (String.IsNullOrEmpty(url) || String.IsNullOrEmpty(mimelioToken))
            {
                return url;
            }
            // Every occurrence of the token text is replaced; for example, ?token=abc becomes
            // ?token=***.
            return url.Replace(mimelioToken, "***");
        }
    }
}
