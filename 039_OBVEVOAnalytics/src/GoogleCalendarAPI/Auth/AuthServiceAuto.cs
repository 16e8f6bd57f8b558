/*
 * Receives the OAuth redirect through a one-shot local HTTP listener run on a BackgroundWorker.
 * RunBrowserServer starts the worker, and DoWork starts an HttpListener on the given prefix,
 * begins an asynchronous accept and then polls every five seconds until the listener stops or
 * cancellation is requested. GetContextCallback handles each incoming request: a request carrying
 * error, or carrying both code and state, is parsed and checked against the expected state. That
 * request gets an HTML reply and then stops the listener, which ends the polling loop. All
 * progress text goes through ReportProgress, so ProgressLogMessage subscribers get it on the
 * starting thread, and RunWorkerCompleted raises GotUserCode only when ExchangeCode was filled.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Auth
{
    // внутренний класс для осуществления http запроса
    internal class AuthServiceAuto
    {
        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(AuthServiceAuto));

        /// <summary>
        /// Set true by RunBrowserServer before the worker starts and false in DoWork's finally
        /// block; AuthFormAuto polls it.
        /// </summary>
        bool isServerWorking = false;

        /// <summary>
        /// Written on the listener callback thread only after the state check passes; a non-empty
        /// value is what makes RunWorkerCompleted raise GotUserCode.
        /// </summary>
        string exchangeCode;
        Action<string> progressLogMessenger;
        Action userCodeGotter;

        BackgroundWorker server;

        /// <summary>
        /// Used as the HttpListener prefix, so it has to be a full http URL ending in a slash.
        /// </summary>
        readonly string serverAddress;
        readonly string state;

        public bool ServerIsWorking
        {
            get { return isServerWorking; }
            private set { isServerWorking = value; }
        }

        public string ExchangeCode
        {
            get { return exchangeCode; }
            private set { exchangeCode = value; }
        }

        public event Action<string> ProgressLogMessage
        {
            // Lock-free subscription: the current delegate is read and combined with the new
            // handler, and the result is stored only if the field still holds what was read;
            // otherwise the loop retries with the newer value, so concurrent add and remove calls
            // do not lose handlers.
            add { Action<string> handler = progressLogMessenger; Action<string> wasHandler; do { wasHandler = handler; Action<string> newHandler = (Action<string>)Delegate.Combine(wasHandler, value); handler = System.Threading.Interlocked.CompareExchange(ref progressLogMessenger, newHandler, wasHandler); } while (handler != wasHandler); }
            remove { Action<string> handler = progressLogMessenger; Action<string> wasHandler; do { wasHandler = handler; Action<string> newHandler = (Action<string>)Delegate.Remove(wasHandler, value); handler = System.Threading.Interlocked.CompareExchange(ref progressLogMessenger, newHandler, wasHandler); } while (handler != wasHandler); }
        }

        public event Action GotUserCode
        {
            // Same compare-exchange loop as ProgressLogMessage, applied to the code-received
            // delegate.
            add { Action handler = userCodeGotter; Action wasHandler; do { wasHandler = handler; Action newHandler = (Action)Delegate.Combine(wasHandler, value); handler = System.Threading.Interlocked.CompareExchange(ref userCodeGotter, newHandler, wasHandler); } while (handler != wasHandler); }
            remove { Action handler = userCodeGotter; Action wasHandler; do { wasHandler = handler; Action newHandler = (Action)Delegate.Remove(wasHandler, value); handler = System.Threading.Interlocked.CompareExchange(ref userCodeGotter, newHandler, wasHandler); } while (handler != wasHandler); }
        }

        #region конструкторы 
        public AuthServiceAuto(string serverAddress, string state)
        {
            this.state = state;
            this.serverAddress = serverAddress;
        }
        #endregion //конструкторы

        #region главные методы

        /// <summary>
        /// A second call while the worker is busy is ignored, so repeated link clicks do not try to
        /// start a second listener on the same prefix; a finished worker is replaced by a new one
        /// because RunWorkerCompleted disposes it.
        /// </summary>
        public void RunBrowserServer()
        {
            // запуск процесса ожидания кода авторизации
            if (server != null && server.IsBusy)
                return;
            server = new BackgroundWorker();
            server.WorkerSupportsCancellation = true;
            server.WorkerReportsProgress = true;
            server.DoWork += server_DoWork;
            server.RunWorkerCompleted += server_RunWorkerCompleted;
            server.ProgressChanged += server_ProgressChanged;
            // Set here as well as in DoWork so that a caller polling ServerIsWorking sees true as
            // soon as this method returns.
            ServerIsWorking = true;
            server.RunWorkerAsync(serverAddress);
        }

        public void StopServer()
        {
            if (server != null && server.IsBusy)
                server.CancelAsync();
        }

        #endregion //главные методы
        #region обработчики событий   

        /// <summary>
        /// Runs on a pool thread; it returns only after the listener stops, whether through the
        /// callback, through cancellation or through an exception, and its finally block always
        /// clears ServerIsWorking.
        /// </summary>
        void server_DoWork(object sender, DoWorkEventArgs e)
        {
            // метод, выполняющийся в отдельном потоке, который в цикле ждет код авторизации
            HttpListener listener = null;
            var serverAddress = e.Argument.ToString();
            try
            {
                ServerIsWorking = true;
                listener = new HttpListener();
                // The format overload puts the address into the {0} placeholder.
                ReportProgressMessage(server, "Запуск локального сервера {0}..", serverAddress);
                listener.Prefixes.Add(serverAddress);
                listener.Start();
                ReportProgressMessage(server, "");
                // The callback runs on a pool thread when a request arrives and re-arms the accept
                // itself, so this thread only needs to wait.
                listener.BeginGetContext(GetContextCallback, listener);
                ReportProgressMessage(server, "");
                var delay = TimeSpan.FromSeconds(5);
                // Both cancellation and a stop from the callback are noticed only after the
                // current five-second sleep ends.
                while (listener.IsListening)
                {
                    if (!server.CancellationPending) // проверка на отмену
                        Thread.Sleep(delay);
                    else
                    {
                        // Marks the run as cancelled for RunWorkerCompleted and skips the final
                        // message below.
                        e.Cancel = true;
                        if (listener.IsListening)
                        {
                            listener.Stop();
                            listener.Close();
                        }
                        ReportProgressMessage(server, "");
                    }
                }
                if (!e.Cancel && !string.IsNullOrEmpty(ExchangeCode))
                    ReportProgressMessage(server, "");
            }
            catch (HttpListenerException ex)
            {
                log.Error("Ошибка во время запуска локального сервера.", ex);
                ReportProgressMessage(server, ex.Message);
            }
            catch (Exception ex)
            {
                log.Error("Ошибка во время привязки Google календаря.", ex);
                ReportProgressMessage(server, ex.Message);
            }
            finally
            {
                if (listener != null && listener.IsListening) 
                {
                    listener.Stop();
                    listener.Close();
                }
                ServerIsWorking = false;
            }
        }

        /// <summary>
        /// Raised on the thread that started the worker; it unhooks and disposes this worker,
        /// ignoring any failure there, and the finally block still raises GotUserCode whenever a
        /// code was stored.
        /// </summary>
        void server_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                server.DoWork -= server_DoWork;
                server.RunWorkerCompleted -= server_RunWorkerCompleted;
                server.ProgressChanged -= server_ProgressChanged;
                server.Dispose();
            }
            catch 
            {
            }
            finally
            {
                if (!string.IsNullOrEmpty(ExchangeCode))
                    userCodeGotter?.Invoke();
            }
        }

        /// <summary>
        /// Replies 200 with a page that redirects the browser to google.com after ten seconds.
        /// </summary>
        void ProceedOK(HttpListenerContext context)
        {
            HttpListenerResponse response = context.Response;
            response.StatusCode = 200;
            string responseString = "<html><head><meta http-equiv='refresh' content='10;url=https://google.com'></head><body>" +
                "Вы можете вернуться в программу Помощник Арбитражного Управляющего.</body></html>";
            ProceedResponseString(response, responseString);
        }

        /// <summary>
        /// The message is HTML-encoded, so characters such as angle brackets in exception text show
        /// as text instead of markup.
        /// </summary>
        void ProceedBadRequest(HttpListenerContext context, string msg)
        {
            HttpListenerResponse response = context.Response;
            response.StatusCode = 400;
            StringBuilder sb = new StringBuilder();
            sb.Append("<html><body>");
            sb.Append(HttpUtility.HtmlEncode(msg));
            sb.Append("</body></html>");
            ProceedResponseString(response, sb.ToString());
        }

        void ProceedResponseString(HttpListenerResponse response, string responseString)
        {
            // ContentLength64 is set from the UTF-8 byte count, not the character count; Cyrillic
            // letters take two bytes each, so "Вы" is 2 characters but 4 bytes.
            response.ContentType = string.Format("text/html; charset={0}", Encoding.UTF8.WebName);
            byte[] buffer = Encoding.UTF8.GetBytes(responseString);
            response.ContentLength64 = buffer.Length;
            using (var output = response.OutputStream)
            {
                output.Write(buffer, 0, buffer.Length);
                output.Close();
            }
            // Closing the response completes it, so the browser gets the page before the listener
            // is stopped.
            response.Close();
        }

        /// <summary>
        /// Checks run in a fixed order: an error parameter first, with a separate message for
        /// access_denied, then the presence of code and state, then a state match. Each failure is
        /// an Exception whose Message is shown both on the page and in the log.
        /// </summary>
        string ParseListenerContext(HttpListenerContext context)
        {
            // проверка и парсинг полученного кода авторизации
            if (context.Request.QueryString.Get("error") != null)
            {
                string errorCode = context.Request.QueryString.Get("error");
                if (errorCode == "access_denied")
                    throw new Exception("Отказано в доступе к календарю.");
                else
                    throw new Exception(string.Format("Ошибка авторизации в Google календаре: {0}", errorCode));
            }
            else if (context.Request.QueryString.Get("code") == null || context.Request.QueryString.Get("state") == null)
                // проверка входных данных
                throw new Exception("Неверный формат входных данных.");
            string code = context.Request.QueryString.Get("code");
            var inputState = context.Request.QueryString.Get("state");
            // A state that differs from the one put into the authorization link is rejected, so
            // only a redirect answering this instance's own request yields a code.
            if (inputState != state)
                throw new Exception(string.Format("Получен запрос с неверными входными данными: {0}", inputState));
            // получен корректный код авторизации
            return code;
        }


        void GetContextCallback(IAsyncResult ar)
        {
            // вызывается при запросе к локальному серверу
            HttpListener listener = null;
            HttpListenerContext context = null;
            try
            {
                // EndGetContext throws when the listener has been stopped or closed, and that
                // happens each time the pending accept re-armed below is cut short by Stop.
                listener = (HttpListener)ar.AsyncState;
                context = listener.EndGetContext(ar);
            }
            catch (ObjectDisposedException) {
                return;
            }
            catch (HttpListenerException ex)
            {
                // Errors are logged only while the listener is still running, so the expected
                // exception at shutdown stays silent.
                if (listener != null && listener.IsListening)
                    log.Error("Ошибка во время привязки Google календаря.", ex);
                return;
            }
            catch (InvalidOperationException ex)
            {
                if (listener != null && listener.IsListening)
                    log.Error("Ошибка во время привязки Google календаря.", ex);
                return;
            }
            // Re-armed before the request is processed, so other requests hitting the prefix are
            // still accepted; Stop in the finally block below ends this pending accept.
            listener.BeginGetContext(GetContextCallback, listener); // ожидание следующего запроса
            ReportProgressMessage(server, "");
            ReportProgressMessage(server, "");
            // Only a request carrying error, or both code and state, ends the session; anything
            // else gets an empty 400 and the listener keeps running.
            if (context.Request.QueryString.Get("error") != null || (context.Request.QueryString.Get("code") != null && context.Request.QueryString.Get("state") != null))
            {
                try
                {
                    // контекст получен, парсим и правильным образом отвечаем серверу
                    ExchangeCode = ParseListenerContext(context);
                    ReportProgressMessage(server, "");
                    ProceedOK(context);
                }
                catch (Exception ex)
                {
                    // If writing the error page fails, that failure is logged separately so the
                    // original message is still reported below.
                    try
                    {
                        ProceedBadRequest(context, ex.Message);
                    }
                    catch (Exception writeEx)
                    {
                        log.Error("Ошибка во время привязки Google календаря.", writeEx);
                    }
                    ReportProgressMessage(server, ex.Message);
                }
                finally
                {
                    // The listener is stopped whether the parse succeeded or failed, so one
                    // redirect, good or bad, finishes the session and DoWork's loop exits on its
                    // next check.
                    listener.Stop();
                    listener.Close();
                    ReportProgressMessage(server, "");
                }
            }
            else
                ProceedBadRequest(context, "");
        }


        /// <summary>
        /// Messages are dropped when there is no worker or it is no longer busy, for example when a
        /// callback runs after DoWork has returned.
        /// </summary>
        void ReportProgressMessage(BackgroundWorker worker, string msg)
        {
            // функция для посылки сообщения GUI, ожидающему сообщения
            if (worker == null || !worker.IsBusy)
                return;
            // The percentage is unused; the text travels in UserState and is read back in
            // server_ProgressChanged.
            worker.ReportProgress(0, msg);
        }

        /// <summary>
        /// Calls that pass only a message bind to the two-argument overload, so braces inside such
        /// messages are never treated as format placeholders.
        /// </summary>
        void ReportProgressMessage(BackgroundWorker worker, string msg, params object[] args)
        {
            ReportProgressMessage(worker, string.Format(msg, args));
        }


        void server_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // A null UserState becomes an empty string, so subscribers never receive null.
            var msg = e.UserState != null ? e.UserState.ToString() : string.Empty;
            progressLogMessenger?.Invoke(msg);
        }

        #endregion // обработчики событий 
    }
}
