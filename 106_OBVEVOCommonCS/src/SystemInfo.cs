using System;
using Microsoft.Win32;

namespace OBVEVO.Common.CS {
	/// <summary>
	/// SystemInfo used to give the various information about the OS and installed Office 
	/// </summary>
	public class SystemInfo {
		/// <summary>
		/// A single shared instance is created lazily on first access to Instance.
		/// </summary>
		private static SystemInfo ms_SysParams = null;
		/// <summary>
		/// Method allows to get the single instance of the class   
		/// </summary>
		public static SystemInfo Instance
		{
			get
			{
				// The check is not locked, so two threads arriving first could each build an
				// instance.
				if (ms_SysParams == null)
					ms_SysParams = new SystemInfo();
				return ms_SysParams;
			}
		}

		private string m_oFOSVersion = String.Empty;
		/// <summary>
		/// Returns the Operation System version
		/// </summary>
		public string OSVersion
		{
			get { return m_oFOSVersion; }
		}

		private string m_oNETFramework = String.Empty;
		/// <summary>
		/// Returns the Microsoft Framework version
		/// </summary>
		public string NETFramework { get { return m_oNETFramework; } }

		private string m_oMicrosoftOffice = String.Empty;
		/// <summary>
		/// Returns the Microsoft Office version
		/// </summary>
		public string MicrosoftOffice { get { return m_oMicrosoftOffice; } }

		private string m_oComputerDescription = String.Empty;
		/// <summary>
		/// Returns the Computer description  
		/// </summary>
		public string ComputerDescription { get { return m_oComputerDescription; } }

		/// <summary>
		/// Constructor of SystemInfo class  
		/// </summary>
		public SystemInfo() {
			m_oFOSVersion = System.Environment.OSVersion.ToString();
			m_oNETFramework = "Microsoft .NET Framework " + System.Environment.Version.ToString();
			// Reading the registry happens once, in the constructor, so later Office changes are
			// not seen by the shared instance.
			SetMicrosoftOfficeVersion();
			m_oComputerDescription = System.Environment.UserName + "/" + System.Environment.MachineName;
		}

		/// <summary>
		/// Set's the Microsoft Office version
		/// </summary>
		private void SetMicrosoftOfficeVersion() {
			// Office versions are probed from 11.0 down to 8.0, and the first key found wins.
			RegistryKey oKeyOfice = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office\11.0\Common\ProductVersion");
			if (oKeyOfice != null) {
				// When LastProduct is missing, 800 is used, giving "Microsoft Office 800".
				m_oMicrosoftOffice = "Microsoft Office " + Convert.ToString(oKeyOfice.GetValue("LastProduct", 800));
				return;
			}
			oKeyOfice = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office\10.0\Common\ProductVersion");
			if (oKeyOfice != null) {
				m_oMicrosoftOffice = "Microsoft Office " + Convert.ToString(oKeyOfice.GetValue("LastProduct", 800));
				return;
			}
			oKeyOfice = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Common\ProductVersion");
			if (oKeyOfice != null) {
				m_oMicrosoftOffice = "Microsoft Office " + Convert.ToString(oKeyOfice.GetValue("LastProduct", 800));
				return;
			}
			oKeyOfice = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office\8.0\Common\ProductVersion");
			if (oKeyOfice != null) {
				// If none of the four keys exists, MicrosoftOffice stays an empty string.
				m_oMicrosoftOffice = "Microsoft Office " + Convert.ToString(oKeyOfice.GetValue("LastProduct", 800));
			}
		}
	}
}
