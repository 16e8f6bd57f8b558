using Microsoft.Web.WebView2.WinForms;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.WebView2Adapter
{
	/// <summary>
	/// Помощник пересоздания WebView2
	/// </summary>
	internal class WebView2RecreationHelper
	{
		#region Свойства

		#region public

		/// <summary>
		/// Имя WebBrowser контрола
		/// </summary>
		public string WebBrowserName { get; set; }

		/// <summary>
		/// Цвет фона WebBrowser контрола
		/// </summary>
		Color WebBrowserBackgroundColor { get; set; }

		/// <summary>
		/// Внешнее перетаскивание
		/// </summary>
		bool WebBrowserAllowExternalDrop { get; set; }

		/// <summary>
		/// Индекс вкладки
		/// </summary>
		int WebBrowserTabIndex { get; set; }

		/// <summary>
		/// Масштаб WebBrowser контрола
		/// </summary>
		double WebBrowserZoomFactor { get; set; }

		#endregion

		#endregion

		#region Методы

		#region public

		/// <summary>
		/// Метод копирует параметры из WebBrowser контрола для последующего восстановления
		/// </summary>
		/// <param name="browserCtl">Браузер контрол</param>
		public void CopyWebBrowserParameters(WebView2 browserCtl)
		{
			// Call this before the old control is disposed, because these getters read from it.
			WebBrowserName = browserCtl.Name;
			WebBrowserBackgroundColor = browserCtl.DefaultBackgroundColor;
			WebBrowserAllowExternalDrop = browserCtl.AllowExternalDrop;
			WebBrowserTabIndex = browserCtl.TabIndex;
			WebBrowserZoomFactor = browserCtl.ZoomFactor;
		}

		/// <summary>
		/// Метод воссоздает WebBrowser контрол
		/// </summary>
		/// <returns></returns>
		public WebView2 RecreateWebBrowserControl()
		{
			// Only the five copied values carry over. Dock and Location are always reset to Fill
			// at (0, 0), and everything else gets WebView2 defaults.
			return new WebView2()
			{
				AllowExternalDrop = this.WebBrowserAllowExternalDrop,
				CreationProperties = null,  //null - не создаем environments
				DefaultBackgroundColor = this.WebBrowserBackgroundColor,
				Dock = DockStyle.Fill,
				Location = new Point(0, 0),
				Name = this.WebBrowserName,
				TabIndex = this.WebBrowserTabIndex,
				ZoomFactor = this.WebBrowserZoomFactor
			};
		}
		#endregion

		#endregion
	}
}
