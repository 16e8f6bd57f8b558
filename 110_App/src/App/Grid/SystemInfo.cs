/*
 * Gathers the OS version, runtime version, a processor value read from the registry, and the user
 * and machine names once, in the constructor, and exposes them as read-only strings. GetInstance
 * creates one shared instance on first use and then returns it.
 */
using System;
using Microsoft.Win32;
using App.Resources;

namespace App.Grid
{
	public class SystemInfo
	{
		private static SystemInfo instance;

		/// <summary>
		/// Return one and the same reference by default.
		/// </summary>
		public static SystemInfo GetInstance
		{
			get
			{
				// The first read builds the instance, and later reads return the cached one, so
				// the values reflect the machine at that first call.
				if (instance == null)
				{
					instance =  new SystemInfo();
				}

				return instance;
			}
		} //GetInstance

		public string OsVersion
		{
			get { return osVersion; }
		}

		public string RuntimeVersion
		{
			get { return runtimeVersion ; }
		}

		public string ProcessorId
		{
			get { return processorId ; }
		}

		public string UserAndMachine
		{
			get { return userAndMachine ; }
		}

		private	string		osVersion = string.Empty;
		private	string		runtimeVersion = string.Empty;
		private	string		processorId = string.Empty;
		private	string		userAndMachine = string.Empty;

		public SystemInfo()
		{
			osVersion              = Environment.OSVersion.ToString();
			runtimeVersion         = StringTable.CachedString1051() + Environment.Version.ToString();
			// Sets processorId only when one of the registry keys opens; otherwise processorId
			// keeps its empty-string initializer.
			GetCpuInformationRegistryToString();
			userAndMachine         = Environment.UserName + StringTable.UserMachineSeparator() + Environment.MachineName;
		} //constructor

		private void GetCpuInformationRegistryToString ()
		{
			// Up to four LocalMachine subkeys are tried in order, and the first that opens
			// supplies the value, read under the same value name each time.
			RegistryKey registry = Registry.LocalMachine.OpenSubKey(StringTable.CachedString1052());
			if (registry != null)
			{
				// If the key exists but lacks the value, GetValue returns the default 800, which
				// Convert.ToString turns into "800".
				processorId = StringTable.CachedString1053() + Convert.ToString(registry.GetValue(StringTable.CachedString1054(), 800));
			}
			else
			{
				registry = Registry.LocalMachine.OpenSubKey(StringTable.CachedString1055());
				if (registry != null)
				{
					processorId = StringTable.CachedString1053() + Convert.ToString(registry.GetValue(StringTable.CachedString1054(), 800));
				}
				else
				{
					registry = Registry.LocalMachine.OpenSubKey(StringTable.CachedString1056());
					if (registry != null)
					{
						processorId = StringTable.CachedString1053() + Convert.ToString(registry.GetValue(StringTable.CachedString1054(), 800));
					}
					else
					{
						registry = Registry.LocalMachine.OpenSubKey(StringTable.CachedString1057());
						if (registry != null)
						{
							processorId = StringTable.CachedString1053() + Convert.ToString(registry.GetValue(StringTable.CachedString1054(), 800));
						}
					}
				}
			}
		}
	}
}
