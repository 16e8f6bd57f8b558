using System.Drawing;
using System.Windows.Forms;
using Microsoft.Web.WebView2.WinForms;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Класс содержащий необходимые параметры WebView2 в виде свойств.
    /// Для удаления и новой попытки создания дефектного WebView2.
    /// </summary>
    internal class WebView2RecreationHelper
    {
        /// <summary>
        /// Имя контрола WebView2.
        /// Локально для отладки.
        /// </summary>
        public string WebBrowserName { get; set; }
        /// <summary>
        /// Цвет фона WebView2.
        /// </summary>
        private Color WebBrowserBackgroundColor { get; set; }
        /// <summary>
        /// Разрешение внешней перетаскивании.
        /// </summary>
        private bool WebBrowserAllowExternalDrop { get; set; }
        /// <summary>
        /// Порядок табуляции.
        /// </summary>
        private int WebBrowserTabIndex { get; set; }

        /// <summary>
        /// Коэффициент масштабирования на веб странице.
        /// </summary>
        private double WebBrowserZoomFactor { get; set; }

        /// <summary>
        /// Копирование необходимых параметров у обьекта WebView2.
        /// </summary>
        /// <param name="browserCtl">Объект класса WebView2.</param>
        public void CopyWebBrowserParameters(WebView2 browserCtl)
        {
            // Captures the settings of a failed control so an identical replacement can be built
            // after it is removed.
            WebBrowserName = browserCtl.Name;
            WebBrowserBackgroundColor = browserCtl.DefaultBackgroundColor;
            WebBrowserAllowExternalDrop = browserCtl.AllowExternalDrop;
            WebBrowserTabIndex = browserCtl.TabIndex;
            WebBrowserZoomFactor = browserCtl.ZoomFactor;
        }

        /// <summary>
        /// Пересоздать обьект класса WebView2.
        /// </summary>
        /// <returns>Новый объект класса WebView2.</returns>
        public WebView2 RecreateWebBrowserControl()
        {
            // Dock and Location are fixed rather than copied, so the replacement always fills its
            // parent.
            var browserControl = new WebView2
            {
                AllowExternalDrop = WebBrowserAllowExternalDrop,
                CreationProperties = null,
                DefaultBackgroundColor = WebBrowserBackgroundColor,
                Dock = DockStyle.Fill,
                Location = new Point(0, 0),
                Name = WebBrowserName,
                TabIndex = WebBrowserTabIndex,
                ZoomFactor = WebBrowserZoomFactor
            };

            return browserControl;
        }
    }
}
