/*
 * Reads script text from the embedded resources of a named assembly. The resource name depends on
 * the script type: the action name plus "_p" for process scripts, plus "_chk" for check scripts,
 * or the bare action name. One shared instance keeps the current assembly, so Instance must run
 * before any lookup. The text itself comes from Utils.LoadFileFromAssmblyByFName, which returns an
 * empty string when no resource matches.
 */
using System.Reflection;

namespace Interop.Arbitr
{
	public sealed class ScriptLoader
	{
        private static ScriptLoader instance = null;
        private Assembly CurrentAssembly;

        public static ScriptLoader Instance(string assemblyName)
        {
            if (instance != null)
            {
                if (!instance.CurrentAssembly.GetName().Equals(assemblyName))
                {
                    // Reloading replaces the assembly on the shared instance, so every holder of
                    // it reads from the new assembly afterwards.
                    instance.CurrentAssembly = Assembly.Load(assemblyName);
                    return instance;
                }
            }
            else{
                return new ScriptLoader(assemblyName);
            }
            return null;
        }//end of Instance

        private ScriptLoader(string assemblyName)
            {
                CurrentAssembly = Assembly.Load(assemblyName);
                instance = this;
            }

        private ScriptLoader() { }

        /// <summary>
        /// For example, CheckScript with actionName "Login" searches for "Login_chk", matched
        /// case-insensitively within resource names.
        /// </summary>
        public string LoadScriptByType(ScriptTypes type, string actionName)
        {
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                    return Utils.Instance.LoadFileFromAssmblyByFName(CurrentAssembly, actionName + "_p");
                case ScriptTypes.CheckScript:
                    return Utils.Instance.LoadFileFromAssmblyByFName(CurrentAssembly, actionName + "_chk");
                case ScriptTypes.EmptyType:
                    return Utils.Instance.LoadFileFromAssmblyByFName(CurrentAssembly, actionName);
                default:
                    return string.Empty;
            }
        }//end of LoadScriptByType
        
        public string LoadScriptByName(string ScriptName)
        {
            return Utils.Instance.LoadFileFromAssmblyByFName(CurrentAssembly, ScriptName);
        }
    }//end of class ScriptLoader
}
