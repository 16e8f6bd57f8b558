/*
 * Wraps a late-bound COM automation server registered as "PEPro.Application". LoadCOMObject checks
 * the install path and product version in the registry, resolves the ProgID to a Type and creates
 * one instance. Each public wrapper then forwards to a server method of the same name through
 * reflection. Most wrappers go through the single-argument InvokeMetod, which serializes calls
 * with a mutex and, on any failure, logs, alerts the user, drops the instance and returns null.
 * The type, instance and version fields are public and are read and reset by PrintEnvelope, and
 * DisposeInstance releases the COM reference and replaces the mutex.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Reflection;
using System.Diagnostics;
using System.IO;
using log4net;
using GALRIRIX.PrintEnvelopeAPI;
using System.Runtime.InteropServices;

namespace GALRIRIX.PrintEnvelopeAPI
{
	public class Client : IClient
	{
		private static readonly ILog log = LogManager.GetLogger("PrintEnvelopeAPI.PrintEnvelope");

		/// <summary>
		/// Cached result of the ProgID lookup; while it is non-null, LoadCOMObject skips the
		/// registry and version checks.
		/// </summary>
		public Type type;
		/// <summary>
		/// The COM object created from type; null before creation, after a failed call and after
		/// DisposeInstance.
		/// </summary>
		public object instance;
		/// <summary>
		/// Product version as encoded by GetVersion, e.g. 2100 for 2.1. TryGetVersionPEP sets it
		/// even when it is too low; it is compared against 2100 here and 2200 in PrintEnvelope.
		/// </summary>
		public int version;

		public Client()
		{
		}

		public void LoadCOMObject()
		{
			// With a cached type only the instance is created, and CreateInstance does nothing if
			// one already exists.
			if (type != null)
			{
				CreateInstance();
				return;
			}

			if (TryGetVersionPEP())
			{
				// Reached only after the install and version check passed; a null type gets a
				// warning and leaves both type and instance null.
				type = Type.GetTypeFromProgID("PEPro.Application");
				if (type != null)
				{
					CreateInstance();
					return;
				}
				OBVEVO.Common.Alert.Warning(null, "Не удалось инициализировать сервер программы «Печать конвертов!».\r\n" +
					"Обратитесь в службу технической поддержки.");
			}
		}

		/// <summary>
		/// Reads InstallRoot under HKLM\SOFTWARE\&lt;company of the running
		/// application&gt;\...\1.0\, requires the executable to exist in that folder and reads its
		/// ProductVersion. Returns true only for an encoded version of 2100 or higher; a missing
		/// key, folder or file ends in the same install warning and false.
		/// </summary>
		private bool TryGetVersionPEP()
		{
			StringBuilder regBuilder = new StringBuilder();
			regBuilder.Append("SOFTWARE\\").Append(Application.CompanyName);
			regBuilder.Append("\\Печать конвертов!\\1.0\\");
			string strPath = regBuilder.ToString();
			Microsoft.Win32.RegistryKey subKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strPath, false);
			if (subKey != null)
			{
				try
				{
					// Convert.ToString gives an empty string for a missing value, and
					// Directory.Exists then returns false.
					string installRoot = Convert.ToString(subKey.GetValue("InstallRoot"));
					if (Directory.Exists(installRoot))
					{
						string exeff = Path.Combine(installRoot, "PrintEnvelopePro.exe");
						if (File.Exists(exeff))
						{
							FileVersionInfo myFileVersionInfo = FileVersionInfo.GetVersionInfo(exeff);
							version = GetVersion(myFileVersionInfo.ProductVersion);
	
							if (version < 2100)
							{
								OBVEVO.Common.Alert.Warning(null,"Использование интеграции с данной версией программы «Печать конвертов!» невозможно.\r\n" +
									"Необходимо установить версию не ниже 2.1.");
								return false;
							}
						
							return true;
						}
					}
				}
				finally
				{
					// Closed in finally so the key is released on every return path, including the
					// early returns above.
					subKey.Close();
				}
			}
			OBVEVO.Common.Alert.Warning(null,"Проверьте, что программа «Печать конвертов!» установлена на компьютере.");
			return false;
		
		}

		public int GetVersion(string version)
		{
			string[] parts = version.Split('.');
			int[] weights = new int[] {1000, 100, 10, 1};
			int result = 0;
			for (int i = 0; i < parts.Length && i < weights.Length; i++)
			{
				int n = int.Parse(parts[i]);
				if (i > 0 && n > 9)
					n = 9;
				result += n * weights[i];
			}
			return result;
		}

		/// <summary>
		/// Creates the instance only when none exists. A failure is logged and shown to the user
		/// and leaves instance null, which IsSuccessGetCOMObject then reports as false.
		/// </summary>
		public void CreateInstance()
		{
			try
			{
				if (instance == null)
				{
					instance = Activator.CreateInstance(type);
				}
			}
			catch (Exception e)
			{
				log.Error(e);
				OBVEVO.Common.Alert.Warning(null, "Не удалось подключиться к серверу программы «Печать конвертов!».");
			}
		}

		public void ReCreateInstance()
		{
			DisposeInstance();
			CreateInstance();
		}

		/// <summary>
		/// ReleaseComObject drops this wrapper's reference to the COM object, and
		/// GetTotalMemory(true) forces a garbage collection before returning.
		/// </summary>
		public void DisposeInstance()
		{     
			if (instance != null)
			{
				Marshal.ReleaseComObject(instance);
				System.GC.GetTotalMemory(true);
			}
			instance = null;
			// A new, unowned mutex replaces the old one, so the next InvokeMetod starts without an
			// owner.
			m_mutexInvoke = new System.Threading.Mutex();
		}

		#region IDisposable Members

		public void Dispose()
		{
			DisposeInstance();
		}

		#endregion

		/// <summary>
		/// Loads the type and instance if needed, and returns true only when both are present
		/// afterwards.
		/// </summary>
		public bool IsSuccessGetCOMObject()
		{
			LoadCOMObject();
			return type != null && instance != null;
		}

		public void PrintFromFileEnvelopes(string filename)
		{
			InvokeMetod("PrintFromFileEnvelopes", filename);
		}

		public void PrintFromFileNotifications(string filename)
		{
			InvokeMetod("PrintFromFileNotifications", filename);
		}

		public void PrintFromFileInventories(string filename)
		{
			InvokeMetod("PrintFromFileInventories", filename);
		}

		public void PrintFromFileRegisters(string filename)
		{
			InvokeMetod("PrintFromFileRegisters", filename);
		}

		public void PrintFromXmlEnvelopes(string xml_text)
		{
			InvokeMetod("PrintFromXmlEnvelopes", xml_text);
		}

		public void PrintFromXmlNotifications(string xml_text)
		{
			InvokeMetod("PrintFromXmlNotifications", xml_text);
		}

		public void PrintFromXmlInventories(string xml_text)
		{
			InvokeMetod("PrintFromXmlInventories", xml_text);
		}

		public void PrintFromXmlRegisters(string xml_text)
		{
			InvokeMetod("PrintFromXmlRegisters", xml_text);
		}

		private string m_InvokingMethod = null;
		public string InvokingMethod { get { return m_InvokingMethod; } }

		/// <summary>
		/// Serializes calls made through InvokeMetod; InvokingMethod names the call that holds it,
		/// for the timeout warning.
		/// </summary>
		private System.Threading.Mutex m_mutexInvoke = new System.Threading.Mutex();

		/// <summary>
		/// Waits up to one second for the mutex. On timeout it warns with the name of the call in
		/// progress and returns null without calling the server. A null args means a call with no
		/// arguments; otherwise args is passed as the single argument.
		/// </summary>
		private object InvokeMetod(string nameMetod, object args)
		{
			try
			{
				if (!m_mutexInvoke.WaitOne(1000, true))
				{
					string s = m_InvokingMethod == null ? "?": m_InvokingMethod;
					OBVEVO.Common.Alert.Warning(null, string.Format(
						"Предыдущий вызов «Печать конвертов!» ({0}) ещё не завершён!", s));
					return null;
				}
				m_InvokingMethod = nameMetod;
				object[] arg_args;
				if (args != null)
					arg_args = new object[] {args};
				else
					arg_args = new object[]{};
				try 
				{
					return type.InvokeMember(nameMetod,
						BindingFlags.InvokeMethod, null, instance, arg_args);
				}
				finally
				{
					// Runs whether the call returns or throws, so the name is cleared and the
					// mutex released either way.
					m_InvokingMethod = null;
					m_mutexInvoke.ReleaseMutex();
				}
			}
			catch (Exception e)
			{
				// Any failure, including a server error that reflection wraps, is logged, drops
				// the instance and is shown to the user. The caller gets null instead of an
				// exception.
				log.ErrorFormat("catch exception on PEP.{0}", nameMetod); 
				log.Error("can not invoke PEP method", e);
				DisposeInstance();
				OBVEVO.Common.Alert.Error(
					null, "Ошибка при вызове метода COM-объекта «Печать конвертов!»", e);
				return null;
			}
		}

		/// <summary>
		/// The three-argument form calls the server directly, without the mutex or the catch above,
		/// so its exceptions reach the caller.
		/// </summary>
		private object InvokeMetod(string nameMetod, object args1, object args2, object args3)
		{
			return type.InvokeMember(nameMetod, BindingFlags.InvokeMethod, null, instance,
				new object[]{args1, args2, args3});
		}

		public string OpenDummyFormToSetAsForeground()
		{
			return InvokeMetod("OpenDummyFormToSetAsForeground", null).ToString();
		}

		public void CloseDummyFormAndSetAsForeground(string process)
		{
			InvokeMetod("CloseDummyFormAndSetAsForeground", process);
		}

		public bool DatabaseIsLoaded()
		{
			return (bool)InvokeMetod("DatabaseIsLoaded", null);
		}

		public bool SafeLoadDatabase()
		{
			return (bool)InvokeMetod("SafeLoadDatabase", null);
		}

		public bool GetFlagParseZipIndexFromAddress()
		{
			return (bool)InvokeMetod("GetFlagParseZipIndexFromAddress", null);
		}

		public bool SetFlagParseZipIndexFromAddress(bool f)
		{
			return (bool)InvokeMetod("SetFlagParseZipIndexFromAddress", f);
		}

		public bool GetFlagShowFormsAsModal()
		{
			return (bool)InvokeMetod("GetFlagShowFormsAsModal", null);
		}

		public bool SetFlagShowFormsAsModal(bool f)
		{
			return (bool)InvokeMetod("SetFlagShowFormsAsModal", f);
		}

		public string GetProductVersion()
		{
			return InvokeMetod("GetProductVersion", null).ToString();
		}

		public string GetMainWindowTitle()
		{
			// InvokeMetod returns null when it failed or timed out; an empty title is returned in
			// that case.
			object ret = InvokeMetod("GetMainWindowTitle", null);
			if (ret == null)
				return "";
			return ret.ToString();
		}

		public int GetAPIVersion()
		{
			return (int)InvokeMetod("GetAPIVersion", null);
		}

		/// <summary>
		/// Read with GetProperty|GetField rather than InvokeMethod, outside InvokeMetod, so
		/// exceptions reach the caller; `as` yields null if the server returns anything other than
		/// a string array.
		/// </summary>
		public string[] GetRegisterTemplateNames()
		{
			return type.InvokeMember("GetRegisterTemplateNames", 
				BindingFlags.GetProperty | BindingFlags.GetField, null, instance, new object[]{}) as string[];
		} 

		public void PrintFromXmlRegistersWithoutForm(string xml_text, string nametemplate, string resultFullPath)
		{
			InvokeMetod("PrintFromXmlRegistersWithoutForm", xml_text, nametemplate, resultFullPath);
		}

		public int GetWarningType()
		{
			return (int)InvokeMetod("GetWarningType", null);
		}

		public string[] GetStdRegisterTemplateNames()
		{
			return type.InvokeMember("GetStdRegisterTemplateNames", 
				BindingFlags.GetProperty | BindingFlags.GetField, null, instance, new object[]{}) as string[];
		}

		public void ImportContragents(string fileName)
		{
			InvokeMetod("ImportContragents", fileName);
		}

		public bool GetUpdateContragents()
		{
			return (Boolean)InvokeMetod("GetUpdateContragents", null);
		}

		public bool SetUpdateContragents(bool f)
		{
			return (Boolean)InvokeMetod("SetUpdateContragents", f);
		}

		public void CreateFromFileLetters(string fileName)
		{
			InvokeMetod("CreateFromFileLetters", fileName);
		}

		public void CreateFromXmlLetters(string xml_text)
		{
			InvokeMetod("CreateFromXmlLetters", xml_text);
		}

		public void CreateFromFileIncoming(string fileName)
		{
			InvokeMetod("CreateFromFileIncoming", fileName);
		}

		public void CreateFromXmlIncoming(string xml_text)
		{
			InvokeMetod("CreateFromXmlIncoming", xml_text);
		}

		public bool GetFlagSenderFromFile()
		{
			return (bool)InvokeMetod("GetFlagSenderFromFile", null);
		}

		public void SafeRunApp()
		{
			InvokeMetod("SafeRunApp", null);
		}

		public bool SetFlagSenderFromFile(bool f)
		{
			return (bool)InvokeMetod("SetFlagSenderFromFile", f);
		}

		public bool SetShowProgressBarOnImport(bool f)
		{
			return (bool)InvokeMetod("SetShowProgressBarOnImport", f);
		}

		public bool SetWriteToNoteOnImport(bool f)
		{
			return (bool)InvokeMetod("SetWriteToNoteOnImport", f);
		}

		public void StartBlockerContact(string b)
		{
			 InvokeMetod("StartBlockerContact", b);
		}

		public void StopBlockerContact()
		{
			InvokeMetod("StopBlockerContact", null);
		}

		public void UpdateContacts(string xml_text)
		{
			InvokeMetod("UpdateContacts", xml_text);
		}

		public void NavigateToLetters(string xml_text)
		{
			InvokeMetod("NavigateToLetters", xml_text);
		}

		public void NavigateToIncomings(string xml_text)
		{
			InvokeMetod("NavigateToIncomings", xml_text);
		}

		/// <summary>
		/// Marks the fifth argument as by-reference so the server can write the count into
		/// invocationArgs[4], which is copied to count after the call. The initial 0 replaces
		/// whatever count held on entry, and the call bypasses both the mutex and the catch in
		/// InvokeMetod.
		/// </summary>
		public string GetIncomingsInfo(string incomingDate, string xml_contacts, int position, int maxCol, ref int count)
		{
			ParameterModifier [] cmod_arr;
			object[] invocationArgs;
			string ret;
			
			ParameterModifier mod = new ParameterModifier(5);
			mod[4] = true;
			cmod_arr= new ParameterModifier[]{mod};
			invocationArgs = new object[] {incomingDate, xml_contacts, position, maxCol, 0};
			ret =  (type.InvokeMember("GetIncomingsInfo",
				BindingFlags.Public | BindingFlags.Static | BindingFlags.InvokeMethod, null, instance, invocationArgs,
				cmod_arr, null, null ) as Object).ToString();
			count = (int)invocationArgs[4];
			return ret;
		}

		public void OpenIncoming(string incomingNumber, string incomingDate, string xml_contacts)
		{
			InvokeMetod("OpenIncoming", incomingNumber, incomingDate, xml_contacts);
		}
	}
}
