using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;

namespace Interop.Arbitr
{
	/// <summary>
	/// Class for utilites functions
	/// </summary>
	public sealed class Utils
	{
		/// <summary>
    	/// Singleton holder
    	/// </summary>
		private static Utils _instance;
        
        /// <summary>
    	/// Access to singleton
    	/// </summary>	
		public static Utils Instance
		{
		    // The constructor assigns _instance, so later calls reuse the first object.
		    get { return _instance ?? new Utils(); }
		}
		
		/// <summary>
    	/// Constructor
    	/// </summary>
    	Utils()
    	{
    		_instance = this;
    	}

        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        private static extern int UrlMkSetSessionOption(int dwOption, string pBuffer, int dwBufferLength, int dwReserved);

        /// <summary>
        /// Option code urlmon uses to set the session user-agent string.
        /// </summary>
        private const int URLMON_OPTION_USERAGENT = 0x10000001;

        /// <summary>
        /// Function for change User-Agent headers
        /// </summary>
        /// <param name="Agent">New User-Agent header</param>
        public void ChangeUserAgent(string Agent)
        {
            // The length passed is the character count of the ANSI string; this changes the user
            // agent for the whole process session.
            UrlMkSetSessionOption(URLMON_OPTION_USERAGENT, Agent, Agent.Length, 0);
        }

        /// <summary>
        /// Function for loading data from module (resources)
        /// </summary>
        /// <param name="fileName">Name of file for loading</param>
        /// <param name="Asmbly">Assembly object</param>
        /// <returns>Return string of file</returns>
        public string LoadFileFromAssmblyByFName(Assembly Asmbly, string fileName)
        {
            foreach (string asmFileName in Asmbly.GetManifestResourceNames())
            {
                // A resource whose full name is fileName, or holds it as a whole dotted segment, is preferred.
                string lowerAsmName = asmFileName.ToLower();
                if (lowerAsmName == fileName.ToLower() || lowerAsmName.EndsWith("." + fileName.ToLower()) || lowerAsmName.Contains("." + fileName.ToLower() + "."))
                {
                    return new System.IO.StreamReader(Asmbly.GetManifestResourceStream(asmFileName)).ReadToEnd();
                }
            }
            foreach (string asmFileName in Asmbly.GetManifestResourceNames())
            {
                // Otherwise a case-insensitive substring match: "calc" matches "Scripts.Calc.js" and also
                // "Scripts.recalc.js"; the first name in manifest order wins.
                if (asmFileName.ToLower().IndexOf(fileName.ToLower()) != -1)
                {
                    // The reader reads with its default UTF-8 detection; the stream is not
                    // disposed here.
                    return new System.IO.StreamReader(Asmbly.GetManifestResourceStream(asmFileName)).ReadToEnd();
                }
            }
            // No matching resource gives an empty string, indistinguishable from an empty
            // resource.
            return string.Empty;
        }
        
        /// <summary>
        /// Function for loading data from module (resources)
        /// </summary>
        /// <param name="fileName">Name of file for loading</param>
        /// <param name="Asmbly">Assembly object</param>
        /// <returns>Return Stream</returns>
        public Stream GetFStreamFromAssmblyByFName(Assembly Asmbly, string fileName)
        {
            foreach (string asmFileName in Asmbly.GetManifestResourceNames())
            {
                if (asmFileName.ToLower().IndexOf(fileName.ToLower()) != -1)
                {
                    // The caller owns and must dispose the returned stream.
                    return Asmbly.GetManifestResourceStream(asmFileName);
                }
            }
            // Returns null rather than throwing when nothing matches.
            return null;
        }
        
        /// <summary>
        /// Function for executing JavaScript code into HTML page
        /// </summary>
        /// <param name="doc">HTMLDocument</param>
        /// <param name="script">Js code</param>
        /// <param name="funcName">Function name</param>
        /// <param name="funcArgs">Function parameters</param>
        /// <returns>Call function, result return object</returns>
        public object ExecScriptInPage(HtmlDocument doc, string script, string funcName, object[] funcArgs)
        {
            if (doc != null)
            {
                // The script text is first injected into the page so that funcName is defined
                // before the second call invokes it.
                doc.InvokeScript("execScript", new object[] { script, "JavaScript" });
                return doc.InvokeScript(funcName, funcArgs);
            }
            // A missing document returns false, so callers cannot tell it apart from a script that
            // returned false.
            return false;
        }
        
		/// <summary>
        /// Get full function name
        /// </summary>
        /// <param name="actSysName">Full name method</param>
        /// <param name="FuncName">Function name</param>
        /// <param name="paramName">Parameter name</param>
        /// <returns>Concatenated name</returns>
        public string GetFuncParamName(string actSysName, string FuncName, string paramName)
        {
            // Plain concatenation without separator: "Act","Run","Id" gives "ActRunId".
            return actSysName + FuncName + paramName;
        }
	}
}
