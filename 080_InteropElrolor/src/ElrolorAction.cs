using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;

namespace Interop.Elrolor
{
    /// <summary>
    /// One step of a scripted chain, deserialized from an embedded XML config; its scripts are
    /// embedded resources found by SystemName.
    /// </summary>
    public class ElrolorAction
    {
		/// <summary>
		/// Статус действия
		/// </summary>
		public ElrolorActionStatus Status
        {
            get
            {
                return this.status;
            }
            set
            {
                this.status = value;
                // Only the transition to ActionExecuted raises ActionStatusChanged; setting
                // NonExecuted or any other status is silent.
                bool flag = value == ElrolorActionStatus.ActionExecuted;
                if (flag)
                {
                    this.ActionStatusChanged(this, null);
                }
            }
        }

        /// <summary>
        /// Resource names are derived from SystemName: "login" gives "login_p" for the process
        /// script and "login_chk" for the check script.
        /// </summary>
        public string LoadScriptByType(ScriptTypes type)
        {
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                    {
                        return this.GetCurActionScriptByType(this.SystemName + "_p");
                    }
                case ScriptTypes.CheckScript:
                    {
                        return this.GetCurActionScriptByType(this.SystemName + "_chk");
                    }
                case ScriptTypes.EmptyType:
                    {
                        return this.GetCurActionScriptByType(this.SystemName);
                    }
                default:
                    {
                        return string.Empty;
                    }
            }
        }

        /// <summary>
        /// Matches a whole dot-separated segment of the resource name, case-insensitively, and
        /// returns the first hit in manifest order. Returns an empty
        /// string when nothing matches.
        /// </summary>
        public string GetCurActionScriptByType(string name)
        {
            Assembly executingAssembly = Assembly.GetExecutingAssembly();
            string result = "";
            string[] manifestResourceNames = executingAssembly.GetManifestResourceNames();
            foreach (string text in manifestResourceNames)
            {
                bool flag = text.Split('.').Any(s => string.Equals(s, name, StringComparison.OrdinalIgnoreCase));
                if (flag)
                {
                    return new StreamReader(executingAssembly.GetManifestResourceStream(text)).ReadToEnd();
                }
            }
            return result;
        }

        /// <summary>
        /// True if at least one named parameter has a value in the vault, not all of them.
        /// </summary>
        public bool CheckParams(ElrolorActionParams vault)
        {
            return vault.GetParamsDataByNames(this.ScriptParamsNames).Any(t=>t !="");
        }


		/// <summary>
		/// Текст для кнопки действия
		/// </summary>
		public string ReadbleName;
        /// <summary>
        /// Системное название действия
        /// </summary>
        public string SystemName;
        /// <summary>
        /// URL для обработки 
        /// </summary>
        public string UrlForProcess;
        /// <summary>
        /// Показывать кнопку скрипта или нет
        /// </summary>
        public bool VisibleAction;
        /// <summary>
        /// Скрипты, которые вызываются друг за другом
        /// </summary>
        public string[] ActionSysNamesToConnect;
		/// <summary>
		/// Названия скрипт-параметров
		/// </summary>
		public string[] ScriptParamsNames;

		public event EventHandler ActionStatusChanged = delegate (object d, EventArgs e)
        {
        };

		private ElrolorActionStatus status;

		public bool WillNavigateAfterProcess;

		/// <summary>
		/// Страница для проверки сценария. На ней будет запущена check-функция.
		/// </summary>
		public string CheckUrl;
    }
}
