/*
 * Represents one configurable step of a browser session, read from XML. It names the page to open,
 * the actions that must run before it and the parameters its script needs. It finds its scripts
 * among the embedded resources by its system name. Setting Status to executed raises
 * ActionStatusChanged, which is how listeners learn that the step is finished.
 */
using System;
using System.Linq;
using System.Xml.Serialization;

namespace Interop.Elrolor
{
    public class ElrolorAction
    {
        public string SystemName;

        public string ReadbleName;

        public string UrlForProcess;

        public bool VisibleAction = false;

        /// <summary>
        /// Holds the system names of actions that ElrolorActionChain places, in this order, before
        /// this action.
        /// </summary>
        public string[] ActionSysNamesToConnect;

        public string[] ScriptParamsNames;
        private ElrolorActionStatus _status;

        public bool WillNavigateAfterProcess;

        public string CheckUrl;

        public event EventHandler ActionStatusChanged = delegate { };

        /// <summary>
        /// Only ActionExecuted raises the event. It fires on every such assignment, even when the
        /// status was already executed. The empty default handler lets it fire when there are no
        /// subscribers.
        /// </summary>
        public ElrolorActionStatus Status
        {
            get { return _status; }
            set
            {
                _status = value;
                if (value == ElrolorActionStatus.ActionExecuted)
                {
                    ActionStatusChanged(this, null);
                }
            }
        }

        /// <summary>
        /// A suffix picks the resource segment. For SystemName "login", ProcessScript looks for a
        /// segment "login_p", CheckScript looks for "login_chk" and EmptyType looks for plain
        /// "login". Any other type gives an empty string.
        /// </summary>
        public string LoadScriptByType(ScriptTypes type)
        {
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                    return GetCurActionScriptByType(this.SystemName + "_p");

                case ScriptTypes.CheckScript:

                    return GetCurActionScriptByType(this.SystemName + "_chk");

                case ScriptTypes.EmptyType:

                    return GetCurActionScriptByType(this.SystemName);

                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Matching is a case-insensitive test against each dot-separated segment of the resource
        /// name. The first match in manifest order wins, and an empty string is returned when
        /// none match.
        /// </summary>
        public string GetCurActionScriptByType(string name)
        {
            System.Reflection.Assembly _assembly = System.Reflection.Assembly.GetExecutingAssembly();
            string scriptString = "";
            foreach (string resourceName in _assembly.GetManifestResourceNames())
            {
                if (resourceName.Split('.').Any(s => string.Equals(s, name, StringComparison.OrdinalIgnoreCase)))
                {
                    System.IO.Stream resFileStream = _assembly.GetManifestResourceStream(resourceName);
                    System.IO.StreamReader reader = new System.IO.StreamReader(resFileStream);
                    return reader.ReadToEnd();
                }
            }
            return scriptString;
        }
        
        /// <summary>
        /// Returns true when at least one named parameter has a non-empty value in the vault, and
        /// false when all are empty or no names are listed. ScriptParamsNames must not be null
        /// here, because GetParamsDataByNames counts it.
        /// </summary>
        public bool CheckParams(ElrolorActionParams vault)
        {
            return vault.GetParamsDataByNames(ScriptParamsNames).Any(d => d != "");
        }
    }
}
