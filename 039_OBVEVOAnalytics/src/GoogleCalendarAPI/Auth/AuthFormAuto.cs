/*
 * Shows the dialog that walks a user through linking a Google calendar by browser. The constructor
 * reads state and redirect_uri from the authorization link's query and builds an AuthServiceAuto
 * that listens on that redirect address. Clicking the link starts the service's local server and
 * then opens the link in the default browser, with Internet Explorer as a fallback. Progress
 * messages from the service are appended with a timestamp to the read-only log box. When the
 * service reports a code, the form stores it in UserCode and closes with OK; every close path
 * stops the server and detaches the handlers.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Diagnostics;
using System.Web;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Auth
{
    // форма для привязки календаря используя браузер с автоматическим обращением к локальному http серверу
    public class AuthFormAuto : Form
    {
        readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(AuthFormAuto));

        string authLink;
        AuthServiceAuto auth;

        IContainer components;

        public string UserCode { get; private set; }

        public AuthFormAuto(string authLink)
        {
            var url = new Uri(authLink);
            NameValueCollection queryParams = HttpUtility.ParseQueryString(url.Query);
            string redirectUri = null;
            string state = null;
            // Only the state and redirect_uri keys are kept; if either is absent from the link its
            // variable stays null and is passed on as null.
            foreach (string queryParam in queryParams.Keys)
            {
                if (queryParam == "state")
                    state = queryParams[queryParam];
                else if (queryParam == "redirect_uri")
                    redirectUri = queryParams[queryParam];
            }
            InitializeComponent();
            this.authLink = authLink;
            auth = new AuthServiceAuto(redirectUri, state);
            // These subscriptions are removed again in AuthForm_FormClosing, which also drops the
            // service reference.
            auth.ProgressLogMessage += ProgressLogMessage;
            auth.GotUserCode += GotUserCode;
        }

        #region обработчики событий 

        void AuthForm_KeyDown(object sender, KeyEventArgs e)
        {
            // обработка кнопки ESCAPE во время привязки календаря
            if (e.KeyCode == Keys.Escape)
            {
                // KeyPreview is set in InitializeComponent, so the form sees Escape even while a
                // child control has focus.
                DialogResult = DialogResult.Cancel;
                Close();
            }
        }

        void LinkTask_llbLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // переход по ссылке и запуск браузера
            ProgressLogMessage("Переход по ссылке..");
            this.auth.RunBrowserServer();
            // Pumps window messages while ServerIsWorking is false; RunBrowserServer sets that
            // flag itself before starting the worker, so the browser is launched only after the
            // worker has been started.
            while (!auth.ServerIsWorking)
                Application.DoEvents();
            if (StartProcess(authLink))
                ProgressLogMessage("Переход по ссылке завершён.");
        }

        /// <summary>
        /// Returns true as soon as one launch attempt succeeds; returns false only after both
        /// attempts fail, and in that case the user also sees an error box.
        /// </summary>
        bool StartProcess(string link)
        {
            try
            {
                // открытие ссылки в браузере по умолчанию
                Process.Start(link);
                return true;
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при открытии ссылки в браузере по умолчанию.", ex);
            }

            try
            {
                // но если не удалось, попробуем открыть через iexplorer
                Process.Start("iexplore.exe", link);
                return true;
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при открытии ссылки в iexplore", ex);
                MessageBox.Show(this, "Произошла ошибка при открытии ссылки в браузере по умолчанию.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
        }

        /// <summary>
        /// Called through the service's ProgressChanged event, which BackgroundWorker raises on the
        /// thread that started the worker, here the UI thread, so touching txtLog is allowed; an
        /// empty message still adds a line holding just the timestamp.
        /// </summary>
        void ProgressLogMessage(string msg)
        {
            // логгирование в текстбокс хода привязки календаря
            if (txtLog.TextLength > 0)
                txtLog.AppendText(Environment.NewLine);
            txtLog.AppendText(string.Format("{0}:  {1}", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"), msg));
        }

        /// <summary>
        /// Raised from the worker's RunWorkerCompleted only when a non-empty code was received;
        /// setting DialogResult before Close makes ShowDialog return OK to the caller.
        /// </summary>
        void GotUserCode()
        {
            // получен код нашего приложения. закрываем форму.
            UserCode = auth.ExchangeCode;
            DialogResult = DialogResult.OK;
            Close();
        }


        #endregion //обработчики событий
        

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
        
        void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.lblStep2 = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.linkGoogleAuth = new System.Windows.Forms.LinkLabel();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.txtLog = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.label1.Location = new System.Drawing.Point(3, 0);
            this.label1.Name = "label1";
            this.label1.Padding = new System.Windows.Forms.Padding(10);
            this.label1.Size = new System.Drawing.Size(215, 33);
            this.label1.TabIndex = 0;
            this.label1.Text = "Для привязки календаря требуется:";
            // 
            // lblStep2
            // 
            this.lblStep2.AutoSize = true;
            this.lblStep2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblStep2.Location = new System.Drawing.Point(3, 69);
            this.lblStep2.Name = "lblStep2";
            this.lblStep2.Padding = new System.Windows.Forms.Padding(10, 0, 0, 5);
            this.lblStep2.Size = new System.Drawing.Size(384, 31);
            this.lblStep2.TabIndex = 6;
            this.lblStep2.Text = "2) дождаться завершения процесса привязки Google календаря. После привязки Google" +
                " календаря форма закроется автоматически.";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.btnCancel.Location = new System.Drawing.Point(313, 255);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Закрыть";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // linkGoogleAuth
            // 
            this.linkGoogleAuth.AutoSize = true;
            this.linkGoogleAuth.LinkArea = new System.Windows.Forms.LinkArea(13, 6);
            this.linkGoogleAuth.Location = new System.Drawing.Point(3, 33);
            this.linkGoogleAuth.Name = "linkGoogleAuth";
            this.linkGoogleAuth.Padding = new System.Windows.Forms.Padding(10, 0, 0, 5);
            this.linkGoogleAuth.Size = new System.Drawing.Size(378, 36);
            this.linkGoogleAuth.TabIndex = 11;
            this.linkGoogleAuth.TabStop = true;
            this.linkGoogleAuth.Text = "1) пройти по ссылке и разрешить приложению взаимодействовать с вашим Google календ" +
                "арем;";
            this.linkGoogleAuth.UseCompatibleTextRendering = true;
            this.linkGoogleAuth.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.LinkTask_llbLink_LinkClicked);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.btnCancel, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.label1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.linkGoogleAuth, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.lblStep2, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.txtLog, 0, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(391, 281);
            this.tableLayoutPanel1.TabIndex = 12;
            // 
            // txtLog
            // 
            this.txtLog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtLog.Location = new System.Drawing.Point(3, 103);
            this.txtLog.Multiline = true;
            this.txtLog.Name = "txtLog";
            this.txtLog.ReadOnly = true;
            this.txtLog.Size = new System.Drawing.Size(385, 146);
            this.txtLog.TabIndex = 12;
            // 
            // AuthForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(391, 281);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AuthFormAuto";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Привязать к Google календарю";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AuthForm_FormClosing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.AuthForm_KeyDown);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Runs for Escape, the Close button and GotUserCode alike; StopServer only requests
        /// cancellation, and because auth is set to null here the form cannot start another attempt
        /// afterwards.
        /// </summary>
        void AuthForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.auth.StopServer();
            auth.ProgressLogMessage -= ProgressLogMessage;
            auth.GotUserCode -= GotUserCode;
            auth = null;
        }

        LinkLabel linkGoogleAuth;
        Label label1;
        Button btnCancel;
        Label lblStep2;
        TableLayoutPanel tableLayoutPanel1;
        TextBox txtLog;
    }
}
