/*
 * Reads script text from the manifest resources of one loaded assembly, which is shared through a
 * static instance. Instance(assemblyName) builds that instance on first use and may later swap in
 * a newly loaded assembly. Script lookups then go to Utils.LoadFileFromAssmblyByFName, which
 * returns an empty string when no resource name matches.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

namespace Interop.Arbitr
{
	/// <summary>
	/// Класс загрузчиков модуля
	/// </summary> 
	public sealed class ScriptLoader
	{
    	/// <summary>
    	/// Shared instance, set by the constructor that takes an assembly name.
    	/// </summary>
    	private static ScriptLoader _instance;
   		private Assembly _SystemAssembly;
    	
    	
    	/// <summary>
    	/// Функции загрузчика модуля
    	/// </summary>
    	/// <param name="assemblyName">Имя сборки</param>
    	/// <returns>Инстанцирует класс</returns>
    	public static ScriptLoader Instance (string assemblyName)
    	{
    		if(_instance != null)
    		{
    			// When Equals reports that the stored assembly name differs from the given string,
    			// the assembly is reloaded into the existing instance; otherwise control reaches
    			// the null return below.
    			if(!object.Equals(_instance._SystemAssembly.GetName(), assemblyName))
    			{
        			_instance._SystemAssembly = Assembly.Load(assemblyName);
        			return _instance;
    			}
    		}
    		else
    		{
    			// The constructor stores itself in _instance, so later calls take the branch
    			// above.
    			return new ScriptLoader(assemblyName);
    		}
    		return null;
    	}
    	
    	/// <summary>
    	/// Конструктор класса
    	/// </summary>
    	/// <param name="assemblyName">Имя сборки</param>
    	ScriptLoader(string assemblyName)
    	{
    		_SystemAssembly = Assembly.Load(assemblyName);
    		_instance = this;
    	}
    	
    	/// <summary>
    	/// Конструктор класса
    	/// </summary>
    	ScriptLoader() {	}
    	
    	/// <summary>
    	/// Загрузчик файлов
    	/// </summary>
    	/// <param name="type">Тип загружаемого файла</param>
    	/// <param name="actionName">Имя действия</param>
    	/// <returns>Текст скрипта</returns>
    	public string LoadScriptByType(ScriptTypes type, string actionName)
        {
            // For actionName "Login", ProcessScript looks up "Login_p" and CheckScript looks up
            // "Login_chk"; Utils matches names case-insensitively, so "Login_p" can also hit any
            // resource name that contains it.
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                    return Utils.Instance.LoadFileFromAssmblyByFName(this._SystemAssembly,
                                                                     actionName + "_p");

                case ScriptTypes.CheckScript:
                    return Utils.Instance.LoadFileFromAssmblyByFName(this._SystemAssembly,
                                                                     actionName + "_chk");
                // EmptyType looks up the bare action name.
                case ScriptTypes.EmptyType:
                    return Utils.Instance.LoadFileFromAssmblyByFName(this._SystemAssembly,
                                                                     actionName);
                default:
                    return string.Empty;
            }
        }
		
		
		/// <summary>
		/// Same lookup as EmptyType, with the name used unchanged.
		/// </summary>
		public string LoadScriptByName(string ScriptName)
		{
    		return Utils.Instance.LoadFileFromAssmblyByFName(this._SystemAssembly,
                                                                              ScriptName);
		}
    }
}
