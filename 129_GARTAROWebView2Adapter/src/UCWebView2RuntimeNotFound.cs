using log4net;
using System;
using System.Windows.Forms;

namespace GARTARO.WebView2Adapter
{
	/// <summary>
	///  Замещающий UserControl с подробным описанием ошибки проблемы при инициализации WebView2
	/// </summary>
	public partial class UCWebView2RuntimeNotFound : UserControl
	{
		/// <summary>
		/// Url для скачивания дистрибутива Microsoft Edge WebView2 Runtime
		/// </summary>
		private const string URL_WEBVIEW_WEB_INSTALLER_DOWNLOAD = "https://go.microsoft.com/fwlink/p/?LinkId=2124703";

		/// <summary>
		/// Url инструкции по установке дистрибутива Microsoft Edge WebView2 Runtime
		/// </summary>
		private const string INSTRUCTION_URL = "https://help.vendor-portal.example/guide.php?id=29";

		/// <summary>
		/// Форматная строка сообщения об ошибке WebView2
		/// </summary>
		private readonly string _defaultTextFormat;

		/// <summary>
		/// Логер
		/// </summary>
		private static ILog _log = LogManager.GetLogger(typeof(UCWebView2RuntimeNotFound));

		/// <summary>
		/// Урл ссылки
		/// </summary>
		public string Url { get; set; } = URL_WEBVIEW_WEB_INSTALLER_DOWNLOAD;

		/// <summary>
		/// Сообщение об ошибке для вставки в форматную строку
		/// </summary>
		private readonly string _defaultFormNameGenetive = "форму";

		/// <summary>
		/// Reads the designer text as a format string, registers its two links, then fills the form
		/// name into the format.
		/// </summary>
		public UCWebView2RuntimeNotFound()
		{
			InitializeComponent();

			// Must run before line 53 overwrites Text, or the unformatted resource text is lost
			// and SetDefaultTextWithCustomFormName has nothing to format.
			_defaultTextFormat = lnkWebViewRuntime.Text;
			// The start and length are character positions in the displayed text, so they must
			// match the resource string after the form name is filled in.
			lnkWebViewRuntime.Links.Add(114, 49, URL_WEBVIEW_WEB_INSTALLER_DOWNLOAD); //url для скачивания
			lnkWebViewRuntime.Links.Add(248, 10, INSTRUCTION_URL); //url инструкции
			lnkWebViewRuntime.Text = string.Format(_defaultTextFormat, _defaultFormNameGenetive);
		}

		/// <summary>
		/// Заголовок для ошибки в UserControl
		/// </summary>
		public string Title
		{
			set => lblTitle.Text = value;
			get => lblTitle.Text;
		}

		public override string Text
		{
			set => lnkWebViewRuntime.Text = value;
			get => lnkWebViewRuntime.Text;
		}

		public LinkArea LinkArea 
		{
			get => lnkWebViewRuntime.LinkArea; 
			set => lnkWebViewRuntime.LinkArea = value; 
		}

		/// <summary>
		/// Открытие url в браузере
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void lnkWebViewRuntime_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			if (e.Link != null)
			{
				// A link without LinkData falls back to Url, which the five-argument factory sets
				// together with LinkArea.
				OpenUrl(e.Link.LinkData != null ? e.Link.LinkData.ToString() : Url);
			}
		}


		/// <summary>
		/// Открыть url в браузере
		/// </summary>
		/// <param name="url">Ссылка для открытия</param>
		private void OpenUrl(string url)
		{
			// A null or empty link does nothing.
			if (string.IsNullOrEmpty(url))
				return;

			try
			{
				// Failures are logged and not rethrown, so a bad link never breaks the click
				// handler.
				System.Diagnostics.Process.Start(url);
			}
			catch (Exception ex)
			{
				_log.Error($"Ссылка {url} не открылась в браузере по умолчанию.", ex);
			}
		}

		/// <summary>
		/// Задать текст ошибки с параметром
		/// </summary>
		/// <param name="formName"></param>
		public void SetDefaultTextWithCustomFormName(string formName)
		{
			// Always formats the stored resource text, so it works even after Text was replaced
			// with another message.
			Text = string.Format(_defaultTextFormat, formName);
		}

		/// <summary>
		/// Создать UserControl с кастомным текстом ошибки
		/// </summary>
		/// <param name="title"></param>
		/// <param name="message"></param>
		/// <returns></returns>
		public static UCWebView2RuntimeNotFound CreateRuntimeErrorControl(string title, string message)
		{ 
			// The object initializer runs after the constructor, so Text here replaces the
			// formatted default message.
			var control = new UCWebView2RuntimeNotFound
			{ 
				Title = title,
				Text = message
			};
			control.lnkWebViewRuntime.Links.Clear();
			return control;
		}

		/// <summary>
		/// Создать UserControl с кастомным текстом ошибки и гиперссылкой
		/// </summary>
		/// <param name="title">Текст ошибки</param>
		/// <param name="message">Сообщение для ошибки</param>
		/// <param name="url">Ссылка</param>
		/// <param name="linkAreaStart">Позиция начала сообщения гиперссылке</param>
		/// <param name="linkAreaLength">Длина сообщения</param>
		/// <returns></returns>
		public static UCWebView2RuntimeNotFound CreateRuntimeErrorControl(string title, string message, string url, int linkAreaStart, int linkAreaLength)
		{ 
			return new UCWebView2RuntimeNotFound
			{ 
				Title = title,
				Text = message,
				Url = url,
				LinkArea = new LinkArea(linkAreaStart, linkAreaLength)
			};
		}
	}
}
