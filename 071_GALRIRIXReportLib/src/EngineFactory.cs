using System;
using System.Windows.Forms;
using System.Collections;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Implementation of IGenerationEngineFactory interface
	/// </summary>
	public sealed class EngineFactory: IEngineFactory
	{
		private Hashtable _engines;
		/// <summary>
		/// Key for XSTL-Word generation engine ("WORD_XSLT")
		/// </summary>
		public const string WORD_XSLT_ENGINE = "WORD_XSLT";
		/// <summary>
		/// Key for Field-based Word generation engine ("WORD_DOC")
		/// </summary>
		public const string WORD_DOC_ENGINE = "WORD_DOC";
		/// <summary>
		/// Key for XSLT-Excel generation engine ("EXCEL_XSLT")
		/// </summary>
		public const string EXCEL_XSLT_ENGINE = "EXCEL_XSLT";
		/// <summary>
		/// Key for Field-based Excel generation engine ("EXCEL_XLS")
		/// </summary>
		public const string EXCEL_XLS_ENGINE = "EXCEL_XLS";

		/// <summary>
		/// Disallow creating 
		/// </summary>
		private EngineFactory()
		{
			// The four built-in engines; Register with an existing key replaces the earlier type.
			_engines = new Hashtable();
			Register(WORD_XSLT_ENGINE, typeof(GenerationEngineWordXslt));
			Register(WORD_DOC_ENGINE, typeof(GenerationEngineWordDoc));
			Register(EXCEL_XSLT_ENGINE, typeof(GenerationEngineExcelXslt));
			Register(EXCEL_XLS_ENGINE, typeof(GenerationEngineExcelXls));
		}
		/// <summary>
		/// Register specific engine type for specified key.
		/// engineType must implement IGenerationEngine interface.
		/// </summary>
		public void Register(string key, Type engineType)
		{
			// The type is not checked here. A type that does not implement IGenerationEngine fails
			// at the cast in Produce.
			_engines[key] = engineType;
		}
		/// <summary>
		/// Create and return new engine object for specified key.
		/// </summary>
		public IGenerationEngine Produce(string key)
		{
			// The Hashtable indexer returns null for a missing key, hence the explicit check.
			Type engType = (Type) _engines[key];
			if (engType == null)
			{
				Config.Log.ErrorFormat("Request for non existing engine '{0}'", key);
				throw new ApplicationException(string.Format("Engine '{0}' not registered in factory", key));
			}
			// Creates a new engine on every call, so the type needs a public parameterless
			// constructor.
			return (IGenerationEngine) System.Activator.CreateInstance(engType);
		}
		/// <summary>
		/// Singleton factory instance
		/// </summary>
		public static readonly EngineFactory TheInstance = new EngineFactory();
	}
}
