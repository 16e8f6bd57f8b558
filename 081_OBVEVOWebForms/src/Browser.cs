using System;
using System.Collections.Generic;
using log4net;
using System.Windows.Forms;

namespace OBVEVO.WebForms
{
    /// <summary>
    /// Открытый браузер
    /// </summary>
    public class Browser
    {
        private static ILog _log = LogManager.GetLogger(typeof(Browser));
        /// <summary>
        /// Открытый браузер для регистрации сообщения
        /// </summary>
        public static WebBrowser SectionInstance => GetBrowserByIndex(0);

        /// <summary>
        /// Открытый браузер для формы
        /// </summary>
        public static WebBrowser FormInstance => GetBrowserByIndex(1);

        /// <summary>
        /// Открытый браузер для модальной формы
        /// </summary>
        public static WebBrowser ModalFormInstance => GetBrowserByIndex(2);

        /// <summary>
        /// Открытый браузер для формы
        /// </summary>
        public static WebBrowser GetFormByLevelInstance(int level) => GetBrowserByIndex(level);

        private static readonly List<WebBrowser> _browsersInstance = new List<WebBrowser>();

        private static WebBrowser GetBrowserByIndex(int index)
        {
            if (_browsersInstance.Count >= (index + 1))
            {
                _log.Info("Количество браузеров: " + _browsersInstance.Count);
                return _browsersInstance[index];
            }
            while (_browsersInstance.Count < (index + 1))
            {
                _browsersInstance.Add(new WebBrowser());
            }
            _log.Info("Количество браузеров: " + _browsersInstance.Count);
            return _browsersInstance[index];
        }
    }
}
