/*
 * Decides whether a file is an incoming bank message. Check accepts only files with an .xml
 * extension, and ParseXMLFromBank then loads the file and looks for a root element named
 * сопроводительное_письмо.
 */
using log4net;
using System;
using System.IO;
using System.Xml;

namespace valvinia.evrono.Classes
{
    public static class CheckOwnFiles
    {
        private static ILog _log = LogManager.GetLogger(typeof(CheckOwnFiles));
        public static bool ParseXMLFromBank(string fullFilePath)
        {
            fullFilePath = Utils.NormalizePath(fullFilePath);
            try
            {
                XmlDocument doc = new XmlDocument();
                using (FileStream fs = new FileStream(fullFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    doc.Load(fs);
                }

                //Входящие сообщения Банка
                XmlNodeList registerCounter = doc.SelectNodes("сопроводительное_письмо");
                // The XPath is evaluated from the document node, so it matches only a root element
                // with this name, not one nested deeper.
                if (registerCounter != null && registerCounter.Count > 0)
                    return true;
            }
            catch
            {
                // A missing file, a locked file or malformed XML gives false instead of an
                // exception.
                return false;
            }
            return false;
        }

        public static bool Check(string FullFilePath)
        {
            bool ret = false;
            _log.Debug("Check File - " + FullFilePath);

            string extension = Path.GetExtension(FullFilePath);

            if (!string.IsNullOrEmpty(extension) &&
                extension.Equals(".xml", StringComparison.OrdinalIgnoreCase))
            {
                ret = ParseXMLFromBank(FullFilePath);
            }

            return ret;
        }
    }
}
