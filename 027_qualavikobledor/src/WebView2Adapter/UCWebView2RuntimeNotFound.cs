using log4net;
using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Контрол ошибки при невалидности runtime
    /// </summary>
    public partial class UCWebView2RuntimeNotFound : UserControl
    {
        /// <summary>
        /// ссылка на скачивание пакета Microsoft WebView2 Runtime
        /// </summary>
        private const string URL_WEBVIEW_WEB_INSTALLER_DOWNLOAD = "https://go.microsoft.com/fwlink/p/?LinkId=2124703";

        /// <summary>
        /// Ссылка на инструкцию по установке Microsoft WebView2 Runtime
        /// </summary>
        private const string INSTRUCTION_URL = "https://help.vendor.example/guide.php?id=29";

        /// <summary>
        /// Ссылка, которая будет открыта в браузере по умолчанию
        /// </summary>
        public string Url { get; set; } = URL_WEBVIEW_WEB_INSTALLER_DOWNLOAD;

        private static ILog _log = LogManager.GetLogger(typeof(UCWebView2RuntimeNotFound));

        /// <summary>
        /// стандартное значение текста в форме линка
        /// </summary>
        private readonly string _defaultTextFormat;

        /// <summary>
        /// стандартное значение формы, например создай УРИД АМС(для списка задач) форма указания ЭЦП(для менеджера)
        /// </summary>
        private readonly string _defaultFormNameGenetive = "форму";

        /// <summary>
        /// Конструктор
        /// </summary>
        public UCWebView2RuntimeNotFound()
        {
            InitializeComponent();
            // The designer text is kept as a format template; the form name is substituted into it
            // here and again in SetDefaultTextWithCustomFormName.
            _defaultTextFormat = lnkWebViewRuntime.Text;
            // The link areas are character offsets into the label text, so any edit to the
            // resource text or to the inserted form name must keep them aligned with the intended
            // words.
            lnkWebViewRuntime.Links.Add(114, 49, URL_WEBVIEW_WEB_INSTALLER_DOWNLOAD);
            lnkWebViewRuntime.Links.Add(248, 10, INSTRUCTION_URL);//248-258
            lnkWebViewRuntime.Text = string.Format(_defaultTextFormat, _defaultFormNameGenetive);//обновляем текст линк компонента
        }

        /// <summary>
        /// Заголовок контрола
        /// </summary>
        public string Title
        {
            get { return lblTitle.Text; }
            set { lblTitle.Text = value; }
        }

        /// <summary>
        /// Сообзение контрола
        /// </summary>
        public override string Text
        {
            get { return lnkWebViewRuntime.Text; }
            set { lnkWebViewRuntime.Text = value; }
        }

        /// <summary>
        /// Область ссылки в рамках LinkLabel
        /// </summary>
        public LinkArea LinkArea
        {
            get { return lnkWebViewRuntime.LinkArea; }
            set { lnkWebViewRuntime.LinkArea = value; }
        }

        /// <summary>
        /// Обработчик клика по ссылкам с переходом в браузер
        /// </summary>
        private void lnkWebViewRuntime_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Links that carry LinkData open their own page; clicks on areas added without data
            // open Url.
            if (e.Link?.LinkData != null)
            {
                OpenUrl(e.Link.LinkData.ToString());
            }
            else
            {
                OpenUrl(Url);
            }
        }

        /// <summary>
        /// Открытие ссылки в браузере по умолчанию
        /// </summary>
        private void OpenUrl(string url)
        {
            if (string.IsNullOrEmpty(Url))
            {
                return;
            }
            try
            {
                // Process.Start with a URL opens the default browser; a failure is logged and not
                // rethrown, so a click never breaks the form.
                Process.Start(url);
            }
            catch (Exception ex)
            {
                _log.Error($"Ссылка {url} не открылась в браузере по умолчанию.", ex);
            }
        }

        /// <summary>
        /// Перезаписать стандартное значение формы
        /// </summary>
        /// <param name="formName">значение замены стандартного</param>
        public void SetDefaultTextWithCustomFormName(string formName)
        {
            // Formats from the saved template, so repeated calls replace the form name instead of
            // piling up formatting.
            Text = string.Format(_defaultTextFormat, formName);
        }

        /// <summary>
        /// Фабрика который создает обычное сообщение об ошибке без ссылок
        /// </summary>
        /// <param name="title"></param>
        /// <param name="message">Сообщение в контроле</param>
        /// <returns>UCWebView2RuntimeNotFound</returns>
        public static UCWebView2RuntimeNotFound CreateRuntimeErrorControl(string title, string message)
        {
            return new UCWebView2RuntimeNotFound() { Title = title, Text = message };
        }

        /// <summary>
        /// Фабрика который создает сообщение об ошибке с ссылкой
        /// </summary>
        /// <param name="message">Сообщение в контроле</param>
        /// <param name="url">Адрес сайта</param>
        /// <param name="linkAreaStart">Начало ссылки</param>
        /// <param name="linkAreaLength">Конец ссылки</param>
        /// <returns>UCWebView2RuntimeNotFound</returns>
        public static UCWebView2RuntimeNotFound CreateRuntimeErrorControl(string title, string message, string url,
            int linkAreaStart, int linkAreaLength)
        {
            // Url and LinkArea are set after Text, so the link area applies to the final message.
            return new UCWebView2RuntimeNotFound() { Title = title, Text = message, Url = url, LinkArea = new LinkArea(linkAreaStart, linkAreaLength) };
        }
    }
}
