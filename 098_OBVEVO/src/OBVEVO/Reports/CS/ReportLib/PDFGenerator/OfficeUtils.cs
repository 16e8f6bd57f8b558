/*
 * Reads the version of a running Word instance through COM and, when it is older than the 2007
 * release the reports require, tells the user with a message box.
 */
using log4net;
using System;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace OBVEVO.Reports.CS.ReportLib.PDFGenerator
{
    internal class OfficeUtils
    {
        private static ILog _log = LogManager.GetLogger(typeof(OfficeUtils));

        /// <summary>
        /// Maps Word's Version string to a release year for logging. "7.0" through "11.0" return
        /// false and show the notification. "12.0" and the later listed values return true, as does
        /// any unlisted string, which leaves strVersion empty so the log line shows no year.
        /// </summary>
        public static bool CheckOfficeVersionUsingCom(Word.Application word)
        {
            var version = word.Version;
            var strVersion = string.Empty;
            var result = false;

            switch (version)
            {
                case "7.0":
                    strVersion = "95";
                    break;
                case "8.0":
                    strVersion = "97";
                    break;
                case "9.0":
                    strVersion = "2000";
                    break;
                case "10.0":
                    strVersion = "2002";
                    break;
                case "11.0":
                    strVersion = "2003";
                    break;
                case "12.0":
                    strVersion = "2007";
                    result = true;
                    break;
                case "13.0":
                    strVersion = "2013";
                    result = true;
                    break;
                case "14.0":
                    strVersion = "2010";
                    result = true;
                    break;
                case "16.0":
                    strVersion = "2016";
                    result = true;
                    break;
                default:
                    result = true;
                    break;
            }

            _log.DebugFormat("Текущая версия Word: {0}", strVersion);

            // The message box is modal, so the calling conversion waits until the user closes it.
            if (!result)
            {
                ShowNotification(strVersion);
            }

            return result;
        }

        /// <summary>
        /// Shows that Word 2007 or newer is required, followed by the detected year.
        /// </summary>
        private static void ShowNotification(string version)
        {
            MessageBox.Show(
                string.Format("Для генерации отчета необходим Microsoft Word не ниже 2007!\nТекущая версия {0}",
                    version));
        }
    }
}
