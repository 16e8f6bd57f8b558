using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Linq;
    using Interop.Mimelio.Subsidiary.Model;
using Newtonsoft.Json;
using log4net;

namespace Interop.Mimelio.Subsidiary
{
    /// <summary>
    /// Класс для работы с API сбора данных о КДЛ.
    /// </summary>
    public class ControlPersonAPI
    {
        /// <summary>
        /// Ссылка на сервер: the app setting "Interop.Mimelio.Subsidiary.ControlPersonAPI.base-url",
        /// else the vendor's address.
        /// </summary>
        private static string server => System.Configuration.ConfigurationManager.AppSettings[typeof(ControlPersonAPI).FullName + ".base-url"] ?? "https://rkdl.rsit.ru";

        /// <summary>
        /// Токен
        /// </summary>
        private readonly string _token;

        /// <summary>
        /// Хранит прокси.
        /// </summary>
        private readonly IWebProxy _proxy;

        /// <summary>
        /// Инициализирует новый экземпляр класса ControlPersonAPI.
        /// </summary>
        public ControlPersonAPI(string token)
        {
            // Only the token is set here; _proxy stays null, so CreateHttpRequest keeps the
            // default WebRequest proxy.
            this._token = token;
        }

        /// <summary>
        /// Инициализирует новый экземпляр класса ControlPersonAPI.
        /// </summary>
        /// <param name="token">Токен по подписке Пробили.ру</param>
        /// <param name="proxy">Прокси-сервер</param>
        public ControlPersonAPI(string token, IWebProxy proxy)
            : this(token)
        {
            // A null proxy is accepted and has the same effect as the one-argument constructor,
            // because CreateHttpRequest assigns a proxy only when it is non-null.
            this._proxy = proxy;
        }

        /// <summary>
        /// Создаёт задачу для сбора данных о КДЛ.
        /// </summary>
        /// <param name="ogrn">ОГРН должника</param>
        /// <param name="inn">ИНН должника</param>
        /// <returns>Возвращает id задачи</returns>
        public ControlPersonTaskData Create(string ogrn, string inn = null)
        {
            StringBuilder urlBuilder = new StringBuilder();
            urlBuilder.Append(server);
            // The OGRN and the token are not URL-escaped, unlike the names in
            // GetControlPersonDocument, so both are sent exactly as given.
            urlBuilder.AppendFormat("/create/{0}", ogrn);
            urlBuilder.AppendFormat("?token={0}", _token);

            // A whitespace-only INN is left out of the URL, but a non-blank INN is appended
            // without trimming, so surrounding spaces reach the server.
            if (!string.IsNullOrEmpty(inn) && inn.Trim().Length > 0)
            {
                urlBuilder.AppendFormat("&inn={0}", inn);
            }

            HttpWebResponse resp = null;
            try
            {
                resp = CreateHttpRequest(urlBuilder.ToString(), "application/json");
            }
            catch (WebException ex)
            {
                // HandleWebException throws for every status, so after this call resp is never
                // null in the code below.
                this.HandleWebException(ex);
            }

            string answer = null;
            try
            {
                answer = this.ReadAnswer(resp);

                // A JSON body of "null" deserializes to null, and that null is returned to the
                // caller, not treated as an error.
                return JsonConvert.DeserializeObject<ControlPersonTaskData>(answer);
            }
            catch (Exception ex)
            {
                // The token is masked before logging; the response body is logged as read, which
                // is at most 100 lines.
                _log.ErrorFormat("Данные о задаче сбора данных КДЛ не соответствуют ожидаемому формату. Ссылка: {0}, Ответ сервера: \"{1}\".", this.HideToken(urlBuilder.ToString()), answer);
                // Every failure below, including I/O errors while reading, is wrapped in one plain
                // Exception, so callers cannot tell them apart by exception type.
                throw new Exception("Данные о задаче сбора данных КДЛ не соответствуют ожидаемому формату.", ex);
            }
        }

        /// <summary>
        /// Получает статус задачи сбора данных о КДЛ.
        /// </summary>
        /// <param name="taskId">ID задачи</param>
        public ControlPersonTaskData GetTaskStatus(uint taskId)
        {
            StringBuilder urlBuilder = new StringBuilder();
            urlBuilder.Append(server);
            urlBuilder.AppendFormat("/status/{0}", taskId);
            urlBuilder.AppendFormat("?token={0}", _token);

            HttpWebResponse resp = null;
            try
            {
                resp = CreateHttpRequest(urlBuilder.ToString(), "application/json");
            }
            catch (WebException ex)
            {
                this.HandleWebException(ex);
            }

            string answer = null;
            try
            {
                answer = this.ReadAnswer(resp);
                ControlPersonTaskData taskData = JsonConvert.DeserializeObject<ControlPersonTaskData>(answer);
                // A well-formed answer whose status is Error is logged with the HTTP status code,
                // which is usually 200 here, and then turned into an exception.
                if (taskData != null && taskData.StatusId == ControlPersonTaskStatuses.Error)
                {
                    this.HandleAPIError(urlBuilder.ToString(), answer, resp.StatusCode);
                    // The Error text is filled in so that callers reading TaskData from the
                    // exception always get a message.
                    if (string.IsNullOrEmpty(taskData.Error))
                    {
                        taskData.Error = "Внутренняя ошибка сервера";
                    }

                    // Callers act on the task data of this exception, so it passes the format
                    // catch below unwrapped.
                    throw new ControlPersonTaskDataException(taskData, "Внутренняя ошибка сервера");
                }

                return taskData;
            }
            catch (ControlPersonTaskDataException)
            {
                throw;
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Данные о задаче сбора данных КДЛ не соответствуют ожидаемому формату. Ссылка: {0}, Ответ сервера: \"{1}\".", this.HideToken(urlBuilder.ToString()), answer);
                throw new Exception("Данные о задаче сбора данных КДЛ не соответствуют ожидаемому формату.", ex);
            }
        }

        /// <summary>
        /// Получает результат задачи сбора данных о КДЛ.
        /// </summary>
        /// <param name="taskId">ID запроса</param>
        public IList<MimelioControlPersonV2> GetTaskResult(uint taskId)
        {
            // Stays null when the answer has no result or no cofounders, so callers must handle
            // null as well as an empty list.
            List<MimelioControlPersonV2> mimelioCommissionerDataList = null;

            StringBuilder urlBuilder = new StringBuilder();
            urlBuilder.Append(server);
            urlBuilder.AppendFormat("/result/{0}", taskId);
            urlBuilder.AppendFormat("?token={0}", _token);

            HttpWebResponse resp = null;
            try
            {
                resp = CreateHttpRequest(urlBuilder.ToString(), "application/json");
            }
            catch (WebException ex)
            {
                this.HandleWebException(ex);
            }

            string answer = null;
            try
            {
                answer = this.ReadAnswer(resp);
                // A JSON body of "null" makes commissionerResult null, and the next line then
                // throws NullReferenceException, which the catch reports as a format error.
                MimelioCommissionerResult commissionerResult = JsonConvert.DeserializeObject<MimelioCommissionerResult>(answer);
                if (commissionerResult.result != null && commissionerResult.result.cofounders != null)
                {
                    mimelioCommissionerDataList = new List<MimelioControlPersonV2>();
                    foreach (MimelioCommissioner mimelioCommissioner in commissionerResult.result.cofounders)
                    {
                        mimelioCommissionerDataList.Add(ControlPersonConverter.ConvertToControlPerson(mimelioCommissioner));
                    }
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Данные о КДЛ не соответствуют ожидаемому формату. Ссылка: {0}, Ответ сервера: \"{1}\".", this.HideToken(urlBuilder.ToString()), answer);
                throw new Exception("Данные о КДЛ не соответствуют ожидаемому формату.", ex);
            }

            return mimelioCommissionerDataList;
        }

        /// <summary>
        /// Получает справку о КДЛ по задаче сбора данных и сохраняет её во временный файл.
        /// </summary>
        /// <param name="taskId">ID задачи</param>
        /// <param name="managerName">ФИО арбитражного управляющего</param>
        /// <param name="caseNumber">Номер дела о банкротстве</param>
        /// <param name="hidePersonName">Скрыть ФИО КДЛ из справки</param>
        /// <param name="hidePersonData">Скрыть данные КДЛ из справки</param>
        /// <param name="isSigned">Наличие подписи</param>
        /// <returns>Путь к файлу справки.</returns>
        public string GetControlPersonDocument(uint taskId, string managerName, string caseNumber, bool hidePersonName, bool hidePersonData, bool isSigned)
        {
            StringBuilder urlBuilder = new StringBuilder();
            urlBuilder.Append(server);
            urlBuilder.AppendFormat("/file/{0}", taskId);
            urlBuilder.AppendFormat("?token={0}", _token);

            if (!string.IsNullOrEmpty(managerName))
            {
                // Both free-text values are escaped because they may contain spaces, Cyrillic
                // letters or '&'.
                urlBuilder.Append($"&nameAU={Uri.EscapeDataString(managerName)}");
            }

            if (!string.IsNullOrEmpty(caseNumber))
            {
                urlBuilder.Append($"&target={Uri.EscapeDataString(caseNumber)}");
            }

            if (hidePersonName)
            {
                urlBuilder.Append("&hideFIO=true");
            }

            if (hidePersonData)
            {
                urlBuilder.Append("&hidePD=true");
            }

            if (isSigned)
            {
                urlBuilder.Append("&addCert=true");
            }

            string fileName = string.Empty;
            HttpWebResponse resp = null;
            try
            {
                // The Accept header is not set; only ContentType is, and on a GET request that
                // describes a body that is never sent.
                resp = this.CreateHttpRequest(urlBuilder.ToString(), "application/pdf");
            }
            catch (WebException ex)
            {
                this.HandleDocumentWebException(ex);
            }

            string tempPath = Path.GetTempPath();
            string fileNameTemplate = "справка_о_КДЛ_{0}.pdf";
            // The name depends only on today's date, so two reports fetched on the same day share
            // one path and the later one replaces the earlier.
            fileName = string.Format(fileNameTemplate, DateTime.Now.Date.ToString("yyyy-MM-dd"));
            fileName = Path.Combine(tempPath, fileName);
            // The exact comparison fails if the server adds parameters such as "; charset=...",
            // and the body is then treated as an error text.
            if (resp.StatusCode == HttpStatusCode.OK && resp.ContentType == "application/pdf")
            {
                if (File.Exists(fileName))
                {
                    // The existing file is deleted first because WritePdf opens with OpenOrCreate,
                    // which does not truncate; a shorter PDF would otherwise keep trailing bytes
                    // of the old one.
                    File.Delete(fileName);
                }

                using (Stream stream = resp.GetResponseStream())
                {
                    this.WritePdf(fileName, stream);
                }
            }
            else
            {
                string responseText = this.ReadAnswer(resp);
                _log.ErrorFormat("Данные справки о КДЛ не соответствуют ожидаемому формату. Ссылка: {0}, Ответ сервера: {1}.", this.HideToken(urlBuilder.ToString()), responseText);
                throw new Exception("Данные справки о КДЛ не соответствуют ожидаемому формату");
            }

            return fileName;
        }

        /// <summary>
        /// Сохраняет справку о КДЛ.
        /// </summary>
        /// <param name="fileName">Абсолютный путь к выходным данным - справки.</param>
        /// <param name="input">Данные о справке.</param>
        private void WritePdf(string fileName, Stream input)
        {
            // OpenOrCreate keeps any existing content past the written length, so the caller must
            // delete the file beforehand.
            using (FileStream outPdf = new FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Write))
            {
                // The body is copied in 4 KB chunks, so a PDF of any size is never held in memory
                // as a whole.
                byte[] bytes = new byte[4096];
                int count = 0;
                while ((count = input.Read(bytes, 0, bytes.Length)) > 0)
                {
                    outPdf.Write(bytes, 0, count);
                }
            }
        }

        /// <summary>
        /// Создаёт и возвращает http-ответ на http-запрос.
        /// </summary>
        /// <param name="url">Url</param>
        /// <param name="contentType">MIME-тип</param>
        private HttpWebResponse CreateHttpRequest(string url, string contentType)
        {
            var req = (HttpWebRequest)WebRequest.Create(url);
            req.ContentType = contentType;
            // Timeout is in milliseconds: 30000 is 30 seconds for getting the response. Reading
            // the stream is limited separately by ReadWriteTimeout.
            req.Timeout = 30000;
            if (_proxy != null)
            {
                req.Proxy = _proxy;
            }

            req.Method = "GET";
            try
            {
                return (HttpWebResponse)req.GetResponse();
            }
            catch (WebException exception)
            {
                // ProtocolError means the server did answer with a non-success HTTP code, so
                // exception.Response holds a body that can be parsed.
                if (exception.Status == WebExceptionStatus.ProtocolError)
                {
                    var response = exception.Response as HttpWebResponse;
                    string responseText = this.ReadResponseText(response);
                    // A null answer means the body is not task-data JSON, for example an HTML
                    // error page.
                    ControlPersonTaskData answer = this.GetApiErrorAnswer(responseText);
                    if (answer != null)
                    {
                        // "Organization not found" is an expected business result, so it is not
                        // logged as an API error.
                        if (!this.IsOrganizationNotFoundError(answer))
                        {
                            this.HandleAPIError(url, responseText.ToString(), exception);
                        }

                        // Throwing a ControlPersonTaskDataException here bypasses the status-code
                        // mapping in HandleWebException, which catches only WebException.
                        throw this.CreateApiAnswerException(exception, answer);
                    }

                    this.HandleAPIError(url, responseText.ToString(), exception);
                    // The original WebException is rethrown, and the caller's HandleWebException
                    // then maps its status code. By that point the response stream may already
                    // have been read once.
                    throw;
                }
                else
                {
                    string responseText = null;
                    this.HandleAPIError(url, responseText, exception);
                    var msg = new StringBuilder();
                    msg.Append("Произошла ошибка при обращении к API КДЛ.");
                    msg.Append(" Информационная система mimelio.ru недоступна или на вашем компьютере есть проблемы с подключением к сети \"интернет\".");
                    // The Response argument is null, so a caller checking Status receives the
                    // original network status with no response.
                    throw new WebException(msg.ToString(), exception, exception.Status, null);
                }
            }
        }

        /// <summary>
        /// Обрабатывает исключение веб-запроса при вызове создания задачи.
        /// </summary>
        /// <param name="exception">Перехваченное исключение <see cref="WebException"/>.</param>
        private void HandleWebException(WebException exception)
        {
            if (exception.Status != WebExceptionStatus.ProtocolError)
            {
                // `throw exception` resets the stack trace of the rethrown WebException.
                throw exception;
            }

            using (var response = exception.Response as HttpWebResponse)
            {
                // The body is read only to drain the stream and the text is discarded; an empty or
                // unreadable body still reaches the status checks.
                this.ReadAnswer(response);
                if (response.StatusCode == HttpStatusCode.BadRequest)
                {
                    throw new WebException("Внутренняя ошибка сервера.", exception, exception.Status, null);
                }

                if (response.StatusCode == HttpStatusCode.Unauthorized)
                {
                    throw new MimelioSubscriptionException("Отсутствует подписка на Пробили.ру.", exception);
                }

                if (response.StatusCode == HttpStatusCode.BadGateway)
                {
                    throw new WebException("Внутренняя ошибка сервера.", exception, exception.Status, null);
                }

                throw new WebException("Непредвиденная ошибка при работе с API КДЛ.", exception, exception.Status, null);
            }
        }

        /// <summary>
        /// Создаёт исключение с данными из ответа API.
        /// </summary>
        /// <param name="exception">Перехваченное исключение <see cref="WebException"/>.</param>
        /// <param name="taskData">Данные задачи по сбору данных о КДЛ</param>
        /// <returns>Исключение с данными из ответа API.</returns>
        private ControlPersonTaskDataException CreateApiAnswerException(WebException exception, ControlPersonTaskData taskData)
        {
            if (this.IsNoAccessError(taskData))
            {
                return new ControlPersonTaskDataException(taskData, "Нет прав на просмотр информации по КДЛ.", exception);
            }

            if (this.IsOrganizationNotFoundError(taskData))
            {
                return new ControlPersonTaskDataException(taskData, "Для организации с заданными ИНН и ОГРН информация по КДЛ не найдена.", exception);
            }

            return new ControlPersonTaskDataException(taskData, "Ошибка при получении информации о КДЛ.", exception);
        }

        /// <summary>
        /// Обрабатывает исключение веб-запроса при получении справки.
        /// </summary>
        /// <param name="exception">Перехваченное исключение <see cref="WebException"/>.</param>
        private void HandleDocumentWebException(WebException exception)
        {
            if (exception.Status != WebExceptionStatus.ProtocolError)
            {
                throw exception;
            }

            using (var response = exception.Response as HttpWebResponse)
            {
                this.ReadAnswer(response);
                if (response.StatusCode == HttpStatusCode.BadRequest)
                {
                    // For the document request, 400 is reported as missing case number or manager
                    // name, matching the two optional parameters of GetControlPersonDocument.
                    throw new WebException("Не заполнен номер процедуры или ФИО арбитражного управляющего", exception, exception.Status, null);
                }

                if (response.StatusCode == HttpStatusCode.Unauthorized)
                {
                    throw new MimelioSubscriptionException("Отсутствует подписка на Пробили.ру.", exception);
                }

                if (response.StatusCode == HttpStatusCode.BadGateway)
                {
                    throw new WebException("Внутренняя ошибка сервера.", exception, exception.Status, null);
                }

                throw new WebException("Непредвиденная ошибка при работе с API КДЛ.", exception, exception.Status, null);
            }
        }

        /// <summary>
        /// Возвращает ответ от API по ошибке.
        /// </summary>
        /// <param name="answer">Ответ от API</param>
        /// <returns>Ответ от API по ошибке.</returns>
        private ControlPersonTaskData GetApiErrorAnswer(string answer)
        {
            try
            {
                // Any parse failure, including an empty body, yields null instead of an exception,
                // so the caller can fall back to generic handling.
                return JsonConvert.DeserializeObject<ControlPersonTaskData>(answer.ToString());
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Проверяет, является ли ошибка ошибкой нет доступа к КДЛ.
        /// </summary>
        /// <param name="data">Данные из ответа API.</param>
        public bool IsNoAccessError(ControlPersonTaskData data)
        {
            // The match is exact and case-sensitive against the server's error text, so any
            // wording change on the server makes this check fail silently.
            return data != null && data.Error == "Нет прав доступа к просмотру";
        }

        /// <summary>
        /// Проверяет, является ли ошибка ошибкой организация не найдена.
        /// </summary>
        /// <param name="data">Данные из ответа API.</param>
        public bool IsOrganizationNotFoundError(ControlPersonTaskData data)
        {
            return data != null && data.Error == "Организация не найдена";
        }

        /// <summary>
        /// Читает ответ от API как текст.
        /// </summary>
        /// <param name="response">Ответ от API.</param>
        /// <returns>Ответ от API как текст.</returns>
        private string ReadAnswer(HttpWebResponse response)
        {
            var sb = new StringBuilder();
            using (var sr = new StreamReader(response.GetResponseStream()))
            {
                int i = 0;
                // Reads at most 100 lines, so a longer body is cut short and may no longer parse
                // as JSON. Line breaks are normalized to Environment.NewLine.
                while (!sr.EndOfStream && i < 100)
                {
                    i++;
                    sb.AppendLine(sr.ReadLine());
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Читает ответ сервера с учетом кодировки.
        /// </summary>
        /// <param name="response">Ответ от API.</param>
        /// <returns>Ответ от API как текст.</returns>
        private string ReadResponseText(HttpWebResponse response)
        {
            Encoding sourceEncoding = null;
            try
            {
                // An empty or unknown CharacterSet throws ArgumentException, so the raw body text
                // is given up entirely.
                sourceEncoding = Encoding.GetEncoding(response.CharacterSet);
            }
            catch (ArgumentException)
            {
                // ничего не предпринимаем, так как важен результат выполнения, целостность ответа
                // скорее всего потеряется, но мы не будем заботиться о спасении процесса
                return string.Empty;
            }

            // дальше идет кодировка целиком всего ответа, без разбивки построчно
            // так как есть возможность потери байтов в UTF-8 разрывая по строкам, которые разделены \r
            try
            {
                Stream stream = response.GetResponseStream();
                // An HTTP response stream is usually not seekable; it is then read once, and later
                // readers find it at its end.
                if (stream.CanRead && sourceEncoding != null)
                {
                    int bufferLength = 1024;
                    byte[] content = new byte[bufferLength];
                    int bytesTransferred = 0;
                    StringBuilder result = new StringBuilder();

                    // создание Encoding.UTF8 без BOM, а то .NET подмешивает зачем-то
                    var desiredEncoding = new System.Text.UTF8Encoding(false);
                    while ((bytesTransferred = stream.Read(content, 0, bufferLength)) > 0)
                    {
                        // Code pages are compared because only UTF-8 bytes can be decoded
                        // directly; any other encoding is first converted to UTF-8 bytes.
                        if (sourceEncoding.CodePage == desiredEncoding.CodePage)
                        {
                            result.Append(desiredEncoding.GetString(content, 0, bytesTransferred));
                        }
                        else
                        {
                            // Converting each 1024-byte chunk on its own can split a multibyte
                            // character at the chunk boundary.
                            byte[] intermediateBuf = Encoding.Convert(
                                srcEncoding: sourceEncoding,
                                dstEncoding: desiredEncoding,
                                bytes: content,
                                index: 0,
                                count: bytesTransferred);

                            result.Append(desiredEncoding.GetString(intermediateBuf));
                        }
                    }

                    // нужно вернуть в стрим позицию начала, иначе будет пустое тело ответа
                    if (stream.CanSeek)
                        stream.Position = 0;
                    return result.ToString();
                }
                else
                {
                    return string.Empty;
                }
            }
            catch (ObjectDisposedException)
            {
                // если используется CopyTo, то можно нарваться и на это
                // в результате наружу уходит ошибка как выше по коду
                return string.Empty;
            }
        }

        /// <summary>
        /// Скрывает токен в ссылке для записи в лог.
        /// </summary>
        /// <param name="link">Ссылка</param>
        /// <returns>Ссылка без токена.</returns>
        private string HideToken(string link)
        {
            if (string.IsNullOrEmpty(link) || string.IsNullOrEmpty(this._token))
            {
                return link;
            }

            // Every occurrence of the token is replaced, so it is hidden even if it appears more
            // than once in the link.
            return link.Replace(this._token, "***");
        }

        /// <summary>
        /// Обрабатывает ошибку сервера.
        /// </summary>
        /// <param name="link">Ссылка</param>
        /// <param name="answer">Ответ</param>
        /// <param name="exception">Перехваченное исключение <see cref="WebException"/>.</param>
        private void HandleAPIError(string link, string answer, WebException exception)
        {
            // A protocol error has a server answer worth logging; any other status means there was
            // no usable answer, so the link and the exception are logged instead.
            if (exception.Status == WebExceptionStatus.ProtocolError)
            {
                var msg = new StringBuilder();
                msg.Append("Произошла ошибка при обращении к API КДЛ.");
                msg.AppendFormat(" Ссылка: {0}", this.HideToken(link));

                HttpWebResponse response = exception.Response as HttpWebResponse;
                if (response != null)
                {
                    // Example of the logged code: "404 NotFound", the number followed by the enum
                    // name.
                    msg.AppendFormat(", Код ответа: {0} {1}", (int)response.StatusCode, response.StatusCode);
                }

                if (!string.IsNullOrEmpty(answer))
                {
                    msg.AppendFormat(", Тело ответа: {0}", answer);
                }

                _log.Error(msg.ToString());
            }
            else
            {
                var msg = new StringBuilder();
                msg.Append("Произошла ошибка при обращении к API КДЛ.");
                msg.AppendFormat(" Удалённый компьютер по адресу: \"{0}\" недоступен или есть проблемы с подключением к сети \"интернет\".", this.HideToken(link));

                _log.Error(msg.ToString(), exception);
            }
        }

        /// <summary>
        /// Обрабатывает ошибку сервера.
        /// </summary>
        /// <param name="link">Ссылка</param>
        /// <param name="answer">Ответ</param>
        /// <param name="responseStatusCode">StatusCode ответа, по которой нужно написать ошибку</param>
        private void HandleAPIError(string link, string answer, HttpStatusCode responseStatusCode)
        {
            var msg = new StringBuilder();
            msg.Append("Произошла ошибка при обращении к API КДЛ.");
            msg.AppendFormat(" Ссылка: {0}", this.HideToken(link));
            msg.AppendFormat(", Код ответа: {0} {1}", (int)responseStatusCode, responseStatusCode);

            if (!string.IsNullOrEmpty(answer))
            {
                msg.AppendFormat(", Тело ответа: {0}", answer);
            }

            _log.Error(msg.ToString());
        }

        /// <summary>
        /// Переменная хранит ссылку на класс логов.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(ControlPersonAPI));
    }
}
