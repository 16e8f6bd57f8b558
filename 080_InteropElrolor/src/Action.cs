/*
 * Describes one scripted step loaded from configuration: its names, URLs, the parameter names its
 * scripts read and the names of steps to run before it. Its scripts come from embedded resources,
 * found by appending a suffix to the system name. Setting Status to ActionExecuted notifies
 * subscribers through ActionStatusChanged.
 */
using System;
using System.Linq;

namespace Interop.Elrolor
{
    public class Action
    {
        public string SystemName;
        public string ReadbleName;
        public string UrlForProcess;
        public bool VisibleAction;
        public string[] ActionSysNamesToConnect;
        public string[] ScriptParamsNames;                
        public event EventHandler ActionStatusChanged = delegate { };
        ActionStatus _status = ActionStatus.NonExecuted;

        public ActionStatus Status 
        {
            get 
            {
                return _status;
            }
            set 
            { 
                // The event fires on every assignment of ActionExecuted, even if the status
                // already held that value; other statuses raise nothing.
                _status =value;
                if (value== ActionStatus.ActionExecuted)
                    ActionStatusChanged(this, null);           
            }
        }

        public bool WillNavigateAfterProcess;

        public string LoadScriptByType(ScriptTypes type)
        {
            // For SystemName "login" the process script is looked up as "login_p" and the check
            // script as "login_chk".
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                    return GetCurActionScriptByType(SystemName+"_p");
                case ScriptTypes.CheckScript:
                    return GetCurActionScriptByType(SystemName + "_chk");
                case ScriptTypes.EmptyType:
                    return GetCurActionScriptByType(SystemName);
                default:
                    break;
            }

            return String.Empty;
        }
           
        public string GetCurActionScriptByType(string name)
        {
            // Names are matched case-insensitively by substring, and the first match in resource
            // order wins, so EmptyType with "login" can also pick up a "login_p" resource. An
            // empty string is returned when nothing matches.
            var asm = System.Reflection.Assembly.GetExecutingAssembly();
            string result = "";
            var resource = asm.GetManifestResourceNames();
            foreach (var res in resource)
                if (res.ToLower().IndexOf(name.ToLower()) != -1)
                {
                    var stream = asm.GetManifestResourceStream(res);
                    var reader = new System.IO.StreamReader(stream);
                    return reader.ReadToEnd();

                }
            return result;
        }        

        public bool CheckParams(ActionParams vault)
        {
            
            // True when at least one named parameter holds a non-empty value in the vault.
            return vault.GetParamsDataByNames(ScriptParamsNames).Any(x => x != "");

            
        }

        public string CheckUrl;
    }
}
