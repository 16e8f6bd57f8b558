using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.IO;
using System.Windows.Forms;

namespace Interop.Arbitr
{
    /// <summary>
    /// Shared helper reached through Instance; the constructor stores itself as the shared object.
    /// </summary>
    public sealed class Utils
    {
        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        private static extern int UrlMkSetSessionOption(
              int dwOption,
              string pBuffer,
              int dwBufferLength,
              int dwReserved);

        /// <summary>
        /// URLMON session option that sets the user agent for requests made by urlmon in this
        /// process.
        /// </summary>
        const int URLMON_OPTION_USERAGENT   = 0x10000001;
        private static Utils instance       = null;

        public static Utils Instance
        {
            get { return instance ?? new Utils(); }
        }

        private Utils() {
            instance = this;
        }
        public void ChangeUserAgent(string Agent)
        {
            // Length counts characters, which matches the ANSI byte count only for single-byte
            // text.
            UrlMkSetSessionOption(URLMON_OPTION_USERAGENT, Agent, Agent.Length, 0);
        }//end of ChangeUserAgent

        /// <summary>
        /// Возвращает содержимое файла из любого проекта.
        /// </summary>
        /// <param name="Asmbly">- проект</param>
        /// <param name="fileName">Имя файла в проекте</param>
        /// <returns>Содержимое файла или пустая строка</returns>
        public string LoadFileFromAssmblyByFName(Assembly Asmbly, string fileName)
        {
            string match = null;
            foreach (string s in Asmbly.GetManifestResourceNames())
            {
                // Case-insensitive match: a resource holding fileName as a whole dotted segment wins;
                // otherwise the first resource whose name contains fileName is used.
                string name = s.ToLower(), fn = fileName.ToLower();
                if (name.IndexOf(fn) != -1)
                {
                    if (match == null) match = s;
                    if (name == fn || name.EndsWith("." + fn) || name.Contains("." + fn + ".")) { match = s; break; }
                }
            }
            if (match != null)
            {
                // The reader and stream are not disposed after reading.
                System.IO.Stream stream = Asmbly.GetManifestResourceStream(match);
                StreamReader reader = new StreamReader(stream);
                return reader.ReadToEnd();
            }
            return string.Empty;
        }//end of LoadFileFromAssmblyByFName

        /// <summary>
        /// Возвращает поток из любого проекта.
        /// </summary>
        /// <param name="Asmbly">Имя проекта</param>
        /// <param name="fileName">Имя файла в проекте</param>
        /// <returns>Поток чтения файла проекта или null</returns>
        public Stream GetFStreamFromAssmblyByFName(Assembly Asmbly, string fileName)
        {
            // First substring match wins here; the caller owns and must close the returned stream.
            foreach (string s in Asmbly.GetManifestResourceNames())
                if (s.ToLower().IndexOf(fileName.ToLower()) != -1)
                    return Asmbly.GetManifestResourceStream(s);
            return null;
        }//end of GetFStreamFromAssmblyByFName

        /// <summary>
        /// Defines the script in the page first, then calls funcName, so the function must be
        /// declared by that script or already exist in the page.
        /// </summary>
        public object ExecScriptInPage(HtmlDocument doc, string script, string funcName,
        object[] funcArgs)
        {
            if (doc != null)
            {
                doc.InvokeScript("execScript", new object[] { script, "JavaScript" });
                return doc.InvokeScript(funcName, funcArgs);
            }
            else return false;
        }//end of ExecScriptInPage
        
        /// <summary>
        /// Plain concatenation with no separator; "Act","Fn","X" gives "ActFnX", so different parts
        /// can produce the same name.
        /// </summary>
        public string GetFuncParamName(string actSysName, string FuncName, string paramName)
        {
            return $"{actSysName}{FuncName}{paramName}";
        }
    }//end of class Utils
}
