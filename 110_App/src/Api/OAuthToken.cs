/*
 * Runs a browser-based authorization in a modal dialog and hands back the code that arrives on a
 * local HTTP endpoint. The form reads two query values from the authorization URL, gives them to a
 * LocalAuthListener, then opens that URL in a browser. The listener runs an HttpListener from a
 * BackgroundWorker. Its accept callback checks the query string of each incoming request, stores
 * the code and stops the listener, which ends the worker's polling loop. Progress text goes from
 * the worker through ReportProgress to the form's log box. When the worker completes with a
 * non-empty code, the form copies it, sets DialogResult.OK and closes, and the caller reads it
 * with GetAuthCode.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using App.Resources;

namespace Api
{
    /// <summary>
    /// Owns one LocalAuthListener for its whole lifetime; the link click starts it and FormClosing
    /// stops it and detaches from it.
    /// </summary>
    public class AuthorizationForm:Form
    {
        private readonly string _redirectUrl;//адрес страницы авторизации, открываемой в браузере
        /// <summary>
        /// Set to null in FormClosing, so nothing may use it once the form has started closing.
        /// </summary>
        private LocalAuthListener _oAuth;
        /// <summary>
        /// Stays null unless ProcessGotCode runs, so a dialog closed by Escape or Cancel returns a
        /// null code.
        /// </summary>
        private string _code;
        private System.ComponentModel.IContainer components = null;

        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(AuthorizationForm));

        /// <summary>
        /// Both values stay null when their keys are absent from the query; key matching is exact
        /// string equality against the StringTable keys.
        /// </summary>
        public AuthorizationForm(string redirectUrl)
        {
            var uri = new Uri(redirectUrl);
            var query = HttpUtility.ParseQueryString(uri.Query);
            string redirect_uri = null;
            string client_id = null;
            
            foreach(string k in query.Keys)
            {
                if(k == StringTable.bo())
                {
                    client_id = query[k];
                    continue;
                }
                if(k == StringTable.bP())
                {
                    redirect_uri = query[k];
                    continue;
                }
            }

            this.InitializeComponent();
            this._redirectUrl = redirectUrl;

            // The redirect URI becomes the HttpListener prefix, and the client id is what GetCode
            // compares against the incoming request.
            this._oAuth = new LocalAuthListener(redirect_uri, client_id);
            this._oAuth.SetLogAction(this.AddProcessMessage);
            this._oAuth.AddCompletedHandler(this.ProcessGotCode);
        }

        public string GetAuthCode()
        {
            return this._code;
        }

        private void SetCode(string code)
        {
            this._code = code;
        }

        void AuthorizationForm_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                DialogResult = DialogResult.Cancel;
                Close();
            }
        }


        /// <summary>
        /// StartListening returns early while a worker is busy, so a repeated click reopens the
        /// browser without starting a second listener.
        /// </summary>
        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {

            this.AddProcessMessage(StringTable.bp());

            // The running flag is set as soon as the worker is started, even before the listener starts.
            // Waiting for it keeps the browser from being opened before the background work has
            // started.
            this._oAuth.StartListening();
            while(!this._oAuth.IsRunning())
            {
                Application.DoEvents();
            }

            // The success message is logged only when some browser launch did not throw.
            if (this.RunBrowser(this._redirectUrl))
                this.AddProcessMessage(StringTable.bQ());
        }

        /// <summary>
        /// Tries the shell's default handler for the URL first, then the program named by
        /// StringTable.bR() with the URL as its argument; only when both throw does the user see an
        /// error box and get false.
        /// </summary>
        private bool RunBrowser(string url)
        {
            try
            {
                System.Diagnostics.Process.Start(url);
                return true;
            }
            catch (Exception ex)
            {
                log.Error(StringTable.bq(), ex);
                try
                {
                    System.Diagnostics.Process.Start(StringTable.bR(), url);
                    return true;
                }
                catch(Exception ex2)
                {
                    log.Error(StringTable.br(), ex2);
                    MessageBox.Show(this, StringTable.bq(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }

            
        }

		/// <summary>
		/// Writes to txtProcess directly, so it must run on the UI thread; worker messages reach it
		/// through Worker_ProgressChanged. A newline is added only when the box already has text,
		/// so the first entry has no blank line before it.
		/// </summary>
		private void AddProcessMessage(string msg)
        {
            if (this.txtProcess.TextLength > 0)
                this.txtProcess.AppendText(Environment.NewLine);
            this.txtProcess.AppendText(string.Format(StringTable.bS(), DateTime.Now.ToString(StringTable.c()), msg));
        }

        /// <summary>
        /// Called only from the worker's completion when a non-empty code was stored; setting
        /// DialogResult before Close makes ShowDialog return OK.
        /// </summary>
        private void ProcessGotCode()
        {
            this.SetCode(this._oAuth.GetAuthCode());
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Runs on every close path: Escape, the Cancel button and success. Cancellation is only
        /// requested here. Detaching both delegates first means a worker that finishes later finds
        /// no log action and no completed handler to call.
        /// </summary>
        void AuthorizationForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            this._oAuth.StopListening();
            this._oAuth.UnsetLogAction(this.AddProcessMessage);
            this._oAuth.RemoveCompletedHandler(this.ProcessGotCode);
            this._oAuth = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Row 3 of tblMain is sized at 100 percent, so the log box takes all height the other
        /// auto-sized rows leave; btnCancel closes the dialog through its DialogResult.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblDescription = new System.Windows.Forms.Label();
            this.lblCaption = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.linkLabel1 = new System.Windows.Forms.LinkLabel();
            this.tblMain = new System.Windows.Forms.TableLayoutPanel();
            this.txtProcess = new System.Windows.Forms.TextBox();
            this.tblMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblDescription
            // 
            this.lblDescription.AutoSize = true;
            this.lblDescription.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblDescription.Location = new System.Drawing.Point(3, 0);
            this.lblDescription.Name = StringTable.bT();
            this.lblDescription.Padding = new System.Windows.Forms.Padding(10,10,10,10);
            this.lblDescription.Size = new System.Drawing.Size(215,33);
            this.lblDescription.TabIndex = 0;
            this.lblDescription.Text = StringTable.bt();

            this.lblCaption.AutoSize = true;
            this.lblCaption.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblCaption.Location = new System.Drawing.Point(3,69);
            this.lblCaption.Name = StringTable.bU();
            this.lblCaption.Padding = new System.Windows.Forms.Padding(10,0,0,5);
            this.lblCaption.Size = new System.Drawing.Size(384, 31);
            this.lblCaption.TabIndex = 6;
            this.lblCaption.Text = StringTable.bu();

            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnCancel.Location = new System.Drawing.Point(313, 255);
            this.btnCancel.Name = StringTable.bV();
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = StringTable.bv();
            this.btnCancel.UseVisualStyleBackColor = true;

            this.linkLabel1.AutoSize = true;
            this.linkLabel1.LinkArea = new System.Windows.Forms.LinkArea(13, 6);
            this.linkLabel1.Location = new System.Drawing.Point(3, 33);
            this.linkLabel1.Name = StringTable.bW();
            this.linkLabel1.Padding = new System.Windows.Forms.Padding(10, 0, 0, 5);
            this.linkLabel1.Size = new System.Drawing.Size(378, 36);
            this.linkLabel1.TabIndex = 11;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = StringTable.bw();
            this.linkLabel1.UseCompatibleTextRendering = true;
            this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);

            this.tblMain.ColumnCount = 1;
            this.tblMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblMain.Controls.Add(this.btnCancel, 0, 4);
            this.tblMain.Controls.Add(this.lblDescription, 0, 0);
            this.tblMain.Controls.Add(this.linkLabel1, 0, 1);
            this.tblMain.Controls.Add(this.lblCaption, 0,2);
            this.tblMain.Controls.Add(this.txtProcess, 0, 3);
            this.tblMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblMain.Location = new System.Drawing.Point(0, 0);
            this.tblMain.Name = StringTable.bX();
            this.tblMain.RowCount = 5;
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblMain.Size = new System.Drawing.Size(391, 281);
            this.tblMain.TabIndex = 12;
            // 
            // txtProcess
            // 
            this.txtProcess.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtProcess.Location = new System.Drawing.Point(3, 103);
            this.txtProcess.Multiline = true;
            this.txtProcess.Name = StringTable.bx();
            this.txtProcess.ReadOnly = true;
            this.txtProcess.Size = new System.Drawing.Size(385, 146);
            this.txtProcess.TabIndex = 12;
            // 
            // AuthorizationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(391,281);
          
          
            this.Controls.Add(this.tblMain);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,  ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.bY();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.by();
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AuthorizationForm_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.AuthorizationForm_KeyDown);
            this.tblMain.ResumeLayout(false);
            this.tblMain.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblDescription;
        private System.Windows.Forms.Label lblCaption;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.LinkLabel linkLabel1;
        private System.Windows.Forms.TableLayoutPanel tblMain;
        private System.Windows.Forms.TextBox txtProcess;


    }

    /// <summary>
    /// Waits for one redirect request. StartListening starts a BackgroundWorker whose DoWork starts
    /// the listener and polls it. ListenerCallback handles requests on the listener's callback
    /// thread and stops the listener after the first request carrying a recognised parameter.
    /// RunWorkerCompleted then notifies the handlers if a code was stored.
    /// </summary>
    internal class LocalAuthListener
    {
        static log4net.ILog log = log4net.LogManager.GetLogger(typeof(LocalAuthListener));

        #region Поля

        /// <summary>
        /// Set true before RunWorkerAsync and again at the start of DoWork; the finally block of
        /// DoWork is the only place that clears it.
        /// </summary>
        private bool _isRunning;
        /// <summary>
        /// Written by ListenerCallback and read by DoWork and RunWorkerCompleted.
        /// </summary>
        private string _code;
        /// <summary>
        /// Multicast delegates built with += and -=; they are null when nobody is subscribed.
        /// </summary>
        private Action<string> _log;
        private Action _ProcessGotCode;
        private BackgroundWorker _worker;
        private readonly string _clientId;
        private readonly string _redirectUri;

        #endregion

        #region .ctor
        public LocalAuthListener(string redirectUri, string clientId)
        {
            this._clientId = clientId;
            this._redirectUri = redirectUri;
        }
        #endregion

        #region Свойства

        public bool IsRunning()
        {
            return this._isRunning;
        }

        private void SetRunning(bool value)
        {
            this._isRunning = value;
        }

        public string GetAuthCode()
        {
            return this._code;
        }

        private void SetCode(string code)
        {
            this._code = code;
        }

        #endregion

        #region Фоновое ожидание кода

        public void StartListening()
        {
            if (this._worker != null && this._worker.IsBusy)
                return;

            // A fresh worker is needed each time because RunWorkerCompleted disposes the previous
            // one.
            this._worker = new BackgroundWorker();
            this._worker.WorkerSupportsCancellation = true;
            this._worker.WorkerReportsProgress = true;
            this._worker.DoWork += new DoWorkEventHandler(this.Worker_DoWork);
            this._worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this.Worker_RunWorkerCompleted);
            this._worker.ProgressChanged += new ProgressChangedEventHandler(this.Worker_ProgressChanged);
            this.SetRunning(true);
            this._worker.RunWorkerAsync(this._redirectUri);
        }

        /// <summary>
        /// Only requests cancellation; the DoWork loop sees it after its current sleep, up to five
        /// seconds later, and then stops the listener.
        /// </summary>
        public void StopListening()
        {
            if (this._worker != null && this._worker.IsBusy)
                this._worker.CancelAsync();
        }

        private void Worker_DoWork(object sender, DoWorkEventArgs e)
        {
            HttpListener listener = null;
            string prefix = e.Argument.ToString();
            try
            {
                this.SetRunning(true);

                listener = new HttpListener();
                this.AddProcessMessage(this._worker, StringTable.bZ(), prefix);
                listener.Prefixes.Add(prefix);
                listener.Start();
                this.AddProcessMessage(this._worker, StringTable.bz());

                // Only one accept is posted here; the callback posts the next one itself, so the
                // listener keeps accepting until something stops it.
                listener.BeginGetContext(new AsyncCallback(ListenerCallback), listener);
                this.AddProcessMessage(this._worker, StringTable.CA());

                // The loop never waits on a request itself: it wakes every five seconds to see
                // whether the callback stopped the listener or cancellation was asked. A code that
                // arrives 1 second into a sleep is therefore acted on about 4 seconds later.
                TimeSpan span = TimeSpan.FromSeconds(5);
                while (listener.IsListening)
                {
                    if (!this._worker.CancellationPending)
                        Thread.Sleep(span);
                    else
                    {
                        e.Cancel = true;
                        if (listener.IsListening)
                        {
                            listener.Stop();
                            listener.Close();
                        }
                        this.AddProcessMessage(this._worker, StringTable.Ca());
                    }
                }

                // The completion message is sent only when the loop ended without cancellation and
                // a code is stored.
                if (!e.Cancel && !string.IsNullOrEmpty(this.GetAuthCode()))
                    this.AddProcessMessage(this._worker, StringTable.CB());
            }
            catch (HttpListenerException ex)
            {
                //ошибка обращения к сети
                log.Error(StringTable.Cb(), ex);
                this.AddProcessMessage(this._worker, ex.Message);
            }
            catch (Exception ex)
            {
                log.Error(StringTable.CC(), ex);
                this.AddProcessMessage(this._worker, ex.Message);
            }
            finally
            {
                // Covers the exception paths, where the listener may still be running; the running
                // flag is cleared on every exit.
                if (listener != null && listener.IsListening)
                {
                    listener.Stop();
                    listener.Close();
                }
                this.SetRunning(false);
            }
        }

        /// <summary>
        /// Unhooks and disposes the worker, swallowing any failure so that the finally block still
        /// runs. Handlers fire only for a non-empty code, so errors, cancellation and bad requests
        /// produce no callback.
        /// </summary>
        private void Worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                this._worker.DoWork -= new DoWorkEventHandler(this.Worker_DoWork);
                this._worker.RunWorkerCompleted -= new RunWorkerCompletedEventHandler(this.Worker_RunWorkerCompleted);
                this._worker.ProgressChanged -= new ProgressChangedEventHandler(this.Worker_ProgressChanged);
                this._worker.Dispose();
            }
            catch
            {
            }
            finally
            {
                if (!string.IsNullOrEmpty(this.GetAuthCode()))
                {
                    if (this._ProcessGotCode != null)
                        this._ProcessGotCode();
                }
            }
        }

        #endregion

        #region HTTP-Server
        /// <summary>
        /// Success page: status 200 with the fixed body from StringTable.Cc().
        /// </summary>
        private void WriteResponse(HttpListenerContext context)
        {
            // Создаем ответ.
            HttpListenerResponse response = context.Response;
            response.StatusCode = (int)HttpStatusCode.OK;
            
            string responseString = StringTable.Cc();

            
            this.WriteResponse(response, responseString);
        }

        /// <summary>
        /// The message is HTML-encoded before it goes between the two fixed fragments, so exception
        /// text or query values cannot add markup; the status is 400.
        /// </summary>
        private void WriteResponse(HttpListenerContext context, string errMessage)
        {
            // Создаем ответ.
            HttpListenerResponse response = context.Response;
            response.StatusCode = (int)HttpStatusCode.BadRequest;

            StringBuilder html = new StringBuilder();
            html.Append(StringTable.CD());
            html.Append(HttpUtility.HtmlEncode(errMessage));
            html.Append(StringTable.Cd());

            this.WriteResponse(response, html.ToString());
        }

        /// <summary>
        /// ContentLength64 is the UTF-8 byte count, not the character count: ten Cyrillic letters
        /// encode to 20 bytes.
        /// </summary>
        private void WriteResponse(HttpListenerResponse response, string html)
        {
            response.ContentType = string.Format(StringTable.CE(), Encoding.UTF8.WebName);
            byte[] buffer = Encoding.UTF8.GetBytes(html);
            response.ContentLength64 = buffer.Length;

            // отправка
            using (Stream output = response.OutputStream)
            {
                output.Write(buffer, 0, buffer.Length);
                output.Close();
            }
            response.Close();
        }

        /// <summary>
        /// Checks in order. An error parameter throws, with its own message for the value
        /// StringTable.CF(). Next, both the code and client parameters must be present. Last, the
        /// client value must equal _clientId. A request with a client value other than the one from
        /// the constructor throws with that value in the message.
        /// </summary>
        private string GetCode(HttpListenerContext context)
        {
            if (context.Request.QueryString.Get(StringTable.Ce()) != null)
            {
                var error = context.Request.QueryString.Get(StringTable.Ce());

                if (error == StringTable.CF())
                {
                    throw new Exception(StringTable.Cf());
                }
                else
                    throw new Exception(string.Format(StringTable.CG(), error));
            }

            if (context.Request.QueryString.Get(StringTable.Cg()) == null || context.Request.QueryString.Get(StringTable.bo()) == null)
            {
                throw new Exception(StringTable.CH());
            }

            var code = context.Request.QueryString.Get(StringTable.Cg());
            var nClient = context.Request.QueryString.Get(StringTable.bo());
            if(nClient != this._clientId)
            {
                throw new Exception(string.Format(StringTable.Ch(), nClient));
            }

            return code;
            
        }
        #endregion

        #region Async methods

		/// <summary>
		/// Обратный вызов для обработки разрешения на доступ
		/// </summary>
		/// <param name="result"></param>
		private void ListenerCallback(IAsyncResult result)
		{
			HttpListener listener = null;
			HttpListenerContext context = null;

			try
			{
				//Все методы BeginGetContext должны вызвать метод EndGetContext. 
				//Этот метод блокирует поток, следовательно, 
				//он должен быть вызван только из обратного вызова, переданного методу BeginGetContext.
				listener = (HttpListener)result.AsyncState;
				context = listener.EndGetContext(result);
			}
			catch (ObjectDisposedException)
			{
				// Closing the listener completes the pending accept this way; it is the normal
				// shutdown path and is not logged.
				return; //не сообщаем об этом
			}
			catch (HttpListenerException ex)
			{
				// Logged only while the listener is still listening, so failures caused by
				// shutdown stay silent.
				if (listener != null && listener.IsListening)
					log.Error(StringTable.CC(), ex);
				return; //некорректные обращения к сети мы не обрабатываем и не сообщаем об этом
			}
			catch (InvalidOperationException inopex)
			{
				if (listener != null && listener.IsListening)
					log.Error(StringTable.CC(), inopex);
				return;
			}

			// The next accept is posted before this request is handled, so requests without
			// recognised parameters get a 400 page and listening goes on.
			listener.BeginGetContext(new AsyncCallback(ListenerCallback), listener);
			this.AddProcessMessage(this._worker, StringTable.CI());
			this.AddProcessMessage(this._worker, StringTable.Ci()); //обработка запроса

			// Any request with an error parameter, or with both code and client parameters, ends
			// the session whether GetCode succeeds or throws; GetCode repeats these checks and
			// adds the client comparison.
			if (context.Request.QueryString.Get(StringTable.Ce()) != null || 
                (context.Request.QueryString.Get(StringTable.Cg()) != null && context.Request.QueryString.Get(StringTable.bo()) != null ))
			{
				try
				{
					this.SetCode(this.GetCode(context)); //сохраняем локально
					this.AddProcessMessage(this._worker, StringTable.CJ());

					this.WriteResponse(context);
				}
				catch (Exception ex)
				{
					// средствами http-сервера отметить ошибку на стороне клиента и в журнале процесса
					try
					{
						this.WriteResponse(context, ex.Message);
					}
					catch (Exception writeEx)
					{
						log.Error(StringTable.CC(), writeEx);
					}
					this.AddProcessMessage(this._worker, ex.Message); //для отметки на форме
				}
				finally
				{
					// Stopping here ends the DoWork loop at its next check; the accept posted
					// above then ends in a catch block above without logging, because IsListening
					// is false.
					listener.Stop(); //выключаем http-сервер, чтобы не получать запросы;
					listener.Close();
					this.AddProcessMessage(this._worker, StringTable.Ca());
				}
			}
			else
			{
				//ignore wrong $Requests
				this.WriteResponse(context, StringTable.CH());
			}
		}
		#endregion

		#region Processing actions on gui
        /// <summary>
        /// Messages are dropped once the worker is null or no longer busy. The percentage is always
        /// 0 because the form uses only the text.
        /// </summary>
        private void AddProcessMessage(BackgroundWorker worker, string msg)
        {
            if (worker == null || !worker.IsBusy)
                return;
            worker.ReportProgress(0, msg);
        }

        /// <summary>
        /// Formats msg with args first, as DoWork does to insert the prefix into its first message.
        /// </summary>
        private void AddProcessMessage(BackgroundWorker worker, string msg, params object[] args)
        {
            AddProcessMessage(worker, string.Format(msg, args));
        }

        private void Worker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // A null UserState is passed on as an empty string.
            string msg = e.UserState != null ? e.UserState.ToString() : string.Empty;
            if (this._log != null)
                this._log(msg);
        }

        //public log message
        public void SetLogAction(Action<string> log)
        {
            // Delegates combine with +=, so adding the same method twice delivers each message
            // twice; UnsetLogAction removes one occurrence.
            this._log += log;
        }

        public void UnsetLogAction(Action<string> log)
        {
            this._log -= log;
        }

		//took code callback
        public void AddCompletedHandler(Action processGotCode)
        {
            // Handlers added here run, in order of addition, from RunWorkerCompleted once a
            // non-empty code is stored.
            this._ProcessGotCode += processGotCode;
        }

        public void RemoveCompletedHandler(Action processGotCode)
        {
            this._ProcessGotCode -= processGotCode;
        }
        #endregion

    }
}
