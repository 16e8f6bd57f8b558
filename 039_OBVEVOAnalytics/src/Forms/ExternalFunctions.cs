using log4net;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace OBVEVO.Analytics.Forms
{
    /// <summary>
    /// ComVisible is required for an object that Windows Forms hands to page script, for example
    /// through WebBrowser.ObjectForScripting.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ExternalFunctions
    {
		private ILog Flog;

        public ExternalFunctions(ILog log)
        {
            Flog = log;
        }

        /// <summary>
        /// Данный метод доступен из JavaScript, используем для отладки - чтобы знать необходимые данные из графика
        /// </summary>
        /// <param name="msg"></param>
        public void log(object msg)
        {
            // Entries only appear when the logger's level lets Debug through.
            Flog.Debug(msg);
        }
    }
}
