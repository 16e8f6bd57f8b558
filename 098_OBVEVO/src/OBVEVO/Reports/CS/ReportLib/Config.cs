/*
 * Holds library-wide settings in one shared instance and stores every property in a Hashtable
 * under a fixed string key. The constructor sets both boolean modes to false because the bool
 * getters unbox the entry and would fail if it were missing. The string getters return null for
 * keys that were never set. TplCustomDir falls back to TplDir when no custom directory was stored.
 */
using System.Collections;
using log4net;



namespace OBVEVO.Reports.CS.ReportLib
{
	/// <summary>
	/// Конфигурация библиотеки генератора документов
	/// </summary>
	public sealed class Config
	{
		// *** Singleton Pattern Code Section ***

		public static readonly Config TheInstance = new Config();

		/// <summary>
		/// Logger that other classes in this library use for errors, such as the engine factory and
		/// the generation thread.
		/// </summary>
		internal static ILog Log = LogManager.GetLogger("ReportLib");

		private Hashtable _ht;
		private Config()
		{
			_ht = new Hashtable();

			this.SilenceMode = false;
			this.SkeletonMode = false;
		}
		

		// *** Business code ***

		private const string _tmpDirKey = "tmp";
		public string TmpDir
		{
			get {return( (string)_ht[ _tmpDirKey ] );}
			set {_ht[ _tmpDirKey ] = value;}
		}

		private const string _silenceModeKey = "silence";
		public bool SilenceMode
		{
			get {return( (bool)_ht[ _silenceModeKey ] );}
			set {_ht[ _silenceModeKey ] = value;}
		}
	
		private const string _skeletonModeKey = "skeleton";
		public bool SkeletonMode
		{
			get {return( (bool)_ht[ _skeletonModeKey ] );}
			set {_ht[ _skeletonModeKey ] = value;}
		}

		private const string _tplDirKey = "tpl";
		public string TplDir
		{
			get {return( (string)_ht[ _tplDirKey ] );}
			set {_ht[ _tplDirKey ] = value;}
		}

		private const string _tplCustomDirKey = "tpl/custom";
		public string TplCustomDir
		{
			get
			{
				// ContainsKey is true even when null was assigned, so an explicitly set null is
				// returned instead of the TplDir fallback.
				if (_ht.ContainsKey(_tplCustomDirKey))
				{
				    return ((string) _ht[_tplCustomDirKey]);
				}
			    return ((string) _ht[_tplDirKey]);
			}
			set { _ht[_tplCustomDirKey] = value; }
		}
	
		private const string _appKey = "app";
		public string AppPrefix
		{
			get {return( (string)_ht[ _appKey ] );}
			set {_ht[ _appKey ] = value;}
		}
	
	}
}
