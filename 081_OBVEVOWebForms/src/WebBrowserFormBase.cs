using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using log4net;
using OBVEVO.Analytics;
using OBVEVO.Common;
using OBVEVO.Domain.Declension;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal;

namespace OBVEVO.WebForms
{
    /// <summary>
    /// Браузер, отображающий АРМ и связывающий графическую и логическую часть приложения
    /// </summary>
    // ReSharper disable once InconsistentNaming
    [ComVisible(true)]
    // ReSharper disable once InheritdocConsiderUsage
    public class WebBrowserFormBase : Form, IWebBrowserFormBase
    {
        public WebBrowser WebBrowser;

        /// <summary>
        /// Закрыватие формы
        /// </summary>
        public virtual void CloseForm()
        {
            Close();
        }

        /// <summary>
        /// Возвращает имя формы
        /// </summary>
        public virtual string GetFormName()
        {
            return string.Empty;
        }


        /// <summary>
        /// Показать предупреждение
        /// </summary>
        public void ShowWarning(string messageText)
        {
            Alert.Warning(this, messageText);
        }

        /// <summary>
        /// Показать информационное сообщение
        /// </summary>
        public void ShowInfo(string messageText)
        {
            Alert.Info(this, messageText);
        }


        /// <summary>
        /// Показать сообщение об ошибке
        /// </summary>
        public void ShowErrorMessage(Exception ex)
        {
            Alert.ErrorMessage(this, ex);
        }

        /// <summary>
        /// Показать сообщение да или нет
        /// </summary>
        /// <returns>Да = true</returns>
        public bool ShowYesNo(string messageText)
        {
            return Alert.YesNo(this, messageText);
        }

        /// <summary>
        /// Показать ошибки
        /// </summary>
        public void ShowError(string message, string ex)
        {
            Alert.Error(message, new Exception(ex));
        }

        /// <summary>
        /// Подключен ли производственный или тестовый сервер
        /// </summary>
        public bool IsAMA()
        {
            return true;
        }

        /// <summary>
        /// Получить текст в определенном падеже
        /// </summary>
        public string GetTextToPadezh(string text, string padezh)
        {
            return GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(text, (Padezh)Enum.Parse(typeof(Padezh), padezh));
        }

        #region Внутренние методы конструктора и десруктора
        /// <summary>
        /// Простой конструктор
        /// </summary>
        public WebBrowserFormBase()
        {
            _turnOffContextMenu = true;

            InitializeComponent();

            WebBrowser.ObjectForScripting = this;
            WebBrowser.AllowWebBrowserDrop = false;
            WebBrowser.ScriptErrorsSuppressed = true;

            if (_turnOffContextMenu)
                WebBrowser.Navigated += WebBrowser_Navigated;
        }
        /// <summary>
        /// Конструктор с параметрами
        /// </summary>
        /// <param name="turnOffContextMenu">Отключает стандартное контекстное меню на странице</param>
        public WebBrowserFormBase(Boolean turnOffContextMenu)
        {
            _turnOffContextMenu = turnOffContextMenu;

            InitializeComponent();

            WebBrowser.ObjectForScripting = this;
            WebBrowser.AllowWebBrowserDrop = false;
            WebBrowser.ScriptErrorsSuppressed = true;

            if (_turnOffContextMenu)
                WebBrowser.Navigated += WebBrowser_Navigated;
        }

        void WebBrowser_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        protected void SetContextMenuItemForInputElement()
        {
            if (WebBrowser.Document != null)
            {
                WebBrowser.Document.ContextMenuShowing -= _contextMenuEvent;
                WebBrowser.Document.ContextMenuShowing += _contextMenuEvent;
            }
        }


        /// <summary>
        /// Освобождение внешних событий
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            UnsubscribeContextMenuEvents();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Отписаться от событий
        /// </summary>
        private void UnsubscribeContextMenuEvents()
        {
            if (WebBrowser == null || WebBrowser.IsDisposed)
                return;
            WebBrowser.Navigated -= WebBrowser_Navigated;
            if (WebBrowser.Document != null)
                WebBrowser.Document.ContextMenuShowing -= _contextMenuEvent;
        }

        #endregion

        #region Внутренние методы по построению GUI и модели
        /// <summary>
        /// Отключает отображение контекстного меню, если это явно указано в конструкторе
        /// </summary>
        // ReSharper disable once InconsistentNaming
        private readonly Boolean _turnOffContextMenu = true;


        /// <summary>
        /// Инициалищация Формы
        /// </summary>
        private void InitializeComponent()
        {
            WebBrowser = new WebBrowser();
            SuspendLayout();
            // 
            // webBrowser1
            // 
            WebBrowser.Dock = DockStyle.Fill;
            WebBrowser.Location = new Point(0, 0);
            WebBrowser.MinimumSize = new Size(20, 20);
            WebBrowser.Name = "WebBrowser";
            WebBrowser.Size = new Size(784, 562);
            WebBrowser.TabIndex = 0;
            // 
            // FormBase
            // 
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(784, 562);
            Controls.Add(WebBrowser);
            Name = "WebBrowserFormBase";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            ResumeLayout(false);
        }
        #endregion

        #region Методы интерпретации массивов с веб-форм
        /// <summary>
        /// Готовит объект Web прокси на основе данных полученных из Settings
        /// </summary>
        private WebProxy PrepareWebProxy(Settings settings)
        {
            return new WebProxy(settings.AProxyServer, settings.AProxyPort);
        }
        /// <summary>
        /// Читает данные из посылки
        /// </summary>
        /// <param name="status">Статус ответа</param>
        /// <param name="readStream">Ответное сообщение</param>
        /// <returns></returns>
        private string ReadResponceText(HttpStatusCode status, StreamReader readStream)
        {
            if (HttpStatusCode.OK == status)
                return readStream.ReadToEnd();

            var builder = new StringBuilder();
            for (var i = 0; i < 100; i++)
            {
                var currentLine = readStream.ReadLine();
                if (currentLine == null)
                    break;
                builder.AppendLine(currentLine);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Отправляет get запрос на заданный адрес
        /// </summary>
        /// <param name="url">Коректная ссылка на получение текста</param>
        /// <param name="status">Статус ответа</param>
        /// <returns></returns>
        private string HttpGet(string url, out HttpStatusCode status)
        {
            var req = (HttpWebRequest)WebRequest.Create(url);
            var settings = Settings.Instance;
            if (Settings.Instance.AUseProxy)
            {
                req.Proxy = PrepareWebProxy(settings);
            }
            try
            {
                using (var resp = (HttpWebResponse)req.GetResponse())
                using (var readStream = resp.GetResponseStream())
                using (var reader = new StreamReader(readStream, Encoding.UTF8))
                {
                    status = resp.StatusCode;
                    return ReadResponceText(status, reader);
                }
            }
            catch (WebException exception)
            {
                using (var resp = (HttpWebResponse)exception.Response)
                if (resp != null && resp.StatusCode != HttpStatusCode.OK)
                {
                    status = resp.StatusCode;
                    _log.Error(exception.Response, exception);
                    return "Ошибка доступа к удаленному серверу";
                }
            }
            status = HttpStatusCode.BadRequest;
            return "Ошибка доступа к удаленному серверу";
        }

        /// <summary>
        /// Ajax запрос с веб-формы
        /// </summary>        
        public string AjaxRequest(string url)
        {
            var serializer = new JavaScriptSerializer();
            var dict = serializer.Deserialize<System.Collections.Generic.Dictionary<string, object>>(url);
            HttpStatusCode status = HttpStatusCode.InternalServerError;
            var result = HttpGet(dict["url"].ToString(), out status);
            var responce = new { status = (int)status, value = result };
            return serializer.Serialize(responce); ;
        }
        #endregion

        #region Google Analytics

        public void SendScreenToGoogleAnalitycs(string ScreenName, params object[] ParamsList)
        {
            GoogleAnalytics.Instance().SendScreen(ScreenName);
        }
        #endregion

        /// <summary>
        /// Получить токен
        /// </summary>
        public virtual string GetToken()
        {
            return String.Empty;
        }

        /// <summary>
        /// Получить адрес для обратной связи "До связи"
        /// </summary>
        /// <returns></returns>
        public string GetSupportEmail()
        {
            return Settings.Instance.SupportEmail;
        }

        /// <summary>
        /// Получить адрес для обратной связи "Рекомендации"
        /// </summary>
        /// <returns></returns>
        public string GetInfoEmail()
        {
            return Settings.Instance.InfoEmail;
        }

        /// <summary>
        /// Получить версию приложения
        /// </summary>
        /// <returns></returns>
        // ReSharper disable once InconsistentNaming
        public string GetVersion()
        {
            return Settings.Instance.PRODUCT_VERSION_FULL;
        }

        private readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(WebBrowserFormBase));

        private readonly HtmlElementEventHandler _contextMenuEvent = delegate (object s, HtmlElementEventArgs elementEventArgs)
        {
            var htmlInputElement = ((HtmlDocument)s).GetElementFromPoint(elementEventArgs.ClientMousePosition);

            elementEventArgs.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(htmlInputElement);
        };
    }
}
