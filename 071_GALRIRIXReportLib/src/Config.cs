/*
 * Keeps library settings in one process-wide instance and stores every value in a Hashtable under
 * fixed string keys, so each property is a lookup. The private constructor seeds the two boolean
 * modes because their getters unbox the stored value and would throw on a missing key. String
 * settings are not seeded and read as null until set.
 */
using System.Collections;
using log4net;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Config keeper
	/// </summary>
	public sealed class Config
	{
		private Hashtable _ht;
		private const string _tmpDirKey = "tmp";
		private const string _tplDirKey = "tpl";
		private const string _tplCustomDirKey = "tpl/custom";
		private const string _silenceModeKey = "silence";
		private const string _skeletonModeKey = "skeleton";
		private const string _appKey = "app";
		/// <summary>
		/// Disables creating New configs, clears hashtable, 
		/// sets default values for Silent and Skeleton modes.
		/// </summary>
		private Config()
		{
			_ht = new Hashtable();
			SilenceMode = false;
			SkeletonMode = false;
		}
		public string TmpDir
		{
			get { return (string) _ht[_tmpDirKey]; }
			set { _ht[_tmpDirKey] = value; }
		}
		public bool SilenceMode
		{
			get { return (bool) _ht[_silenceModeKey]; }
			set { _ht[_silenceModeKey] = value; }
		}
		public bool SkeletonMode
		{
			get { return (bool) _ht[_skeletonModeKey]; }
			set { _ht[_skeletonModeKey] = value; }
		}
		public string TplDir
		{
			get { return (string) _ht[_tplDirKey]; }
			set { _ht[_tplDirKey] = value; }
		}
		public string TplCustomDir
		{
			get 
			{ 
				// When no custom directory is stored, this falls back to the tpl entry. A stored
				// null still counts as present, so setting null turns off the fallback.
				if (_ht.ContainsKey(_tplCustomDirKey))
					return (string) _ht[_tplCustomDirKey];
				else 
					return (string) _ht[_tplDirKey];
				
			}
			set { _ht[_tplCustomDirKey] = value; }
		}
		public string AppPrefix
		{
			get { return (string) _ht[_appKey]; }
			set { _ht[_appKey] = value; }
		}
		/// <summary>
		/// Log facility
		/// </summary>
		internal static ILog Log = LogManager.GetLogger("ReportLib");

		/// <summary>
		/// Singleton instance
		/// </summary>
		public static readonly Config TheInstance = new Config();
	}
}
