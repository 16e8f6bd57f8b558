using System;
using System.IO;
using OBVEVO.Common;

namespace Docum.Controllers
{
    /// <summary>
    /// Where the document files are: a document's Word template in the program's template folder,
    /// and the files made from it in the program's temp folder.
    /// </summary>
    public static class DocumentHelper
    {
        public static string GetTemplateDocumentFilePath(string template)
        {
            return Path.Combine(Settings.Instance.AXsltTemplateRoot, template);
        }

        /// <summary>A .docx path in the temp folder named after the document; unique adds the time, so earlier files stay.</summary>
        public static string GetTempFilePath(string name, bool unique)
        {
            return GetTempFileName(name, unique);
        }

        public static string GetTempFileName(string name, bool unique)
        {
            string fileName = Util.NormalizeFileName(name) + (unique ? "_" + DateTime.Now.ToString("yyyyMMddHHmmssfff") : "") + ".docx";
            return Path.Combine(Settings.Instance.TempFolder, fileName);
        }
    }
}
