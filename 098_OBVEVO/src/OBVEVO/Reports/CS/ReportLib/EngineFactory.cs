/*
 * Maps engine keys to engine types and creates a new engine for each request through one shared
 * factory. The constructor registers four Word and Excel engines. The DOCX key is only a constant
 * here, and the controller does not call the factory for that key. Produce logs and throws
 * ApplicationException for an unknown key. Register replaces any type already stored under the
 * same key.
 */
using System;
using System.Collections;
namespace OBVEVO.Reports.CS.ReportLib
{

	public sealed class EngineFactory : IEngineFactory
	{
		// *** Singleton Pattern Code Section ***
		// Returns public property to the only instance

		public static readonly EngineFactory TheInstance = new EngineFactory();

		#region Factory business code

		public const String WORD_XSLT_ENGINE	= "WORD_XSLT";
		public const String WORD_DOC_ENGINE		= "WORD_DOC";
		public const String EXCEL_XSLT_ENGINE	= "EXCEL_XSLT";
		public const String EXCEL_XLS_ENGINE	= "EXCEL_XLS";
	    public const String DOCX                = "DOCX";

		#region Private methods, fields, constructors and destructors.

		private System.Collections.Hashtable _engines;

		// Private constructor prevents instatiation
		private EngineFactory()
		{
			_engines = new System.Collections.Hashtable();

			Register(WORD_XSLT_ENGINE,    typeof(GenerationEngineWordXslt));
			Register(WORD_DOC_ENGINE,	  typeof(GenerationEngineWordDoc));
			Register(EXCEL_XSLT_ENGINE,	  typeof(GenerationEngineExcelXslt));
			Register(EXCEL_XLS_ENGINE,	  typeof(GenerationEngineExcelXls));
		}

		#endregion

		public void Register(String key, Type engineType)
		{
			_engines[key]= engineType;
		}

		public IGenerationEngine Produce(string key)
		{
			// Hashtable returns null for a missing key, which the next check turns into a logged
			// error and an exception.
			Type ttype = (Type)_engines[key];
			if (ttype == null)
			{
				Config.Log.ErrorFormat("Request for non existing engine '{0}'", key);
				throw new ApplicationException(string.Format("Engine '{0}' not registered in factory", key));
			}
			// Activator needs a public parameterless constructor on the registered type; every
			// call returns a fresh engine.
			return( (IGenerationEngine)Activator.CreateInstance(ttype) );
		}

		#endregion

	}
}
