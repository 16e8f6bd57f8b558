/*
 * Static entry points that drive the envelope-printing server through one shared Client, created
 * lazily by GetClient. Most public operations copy their arguments into static fields and start a
 * new thread that runs the operation; a few, such as GetRegisterTemplateNames and
 * GetIncomingsInPEP, run on the caller's thread. The wrapped operations first call
 * IsSuccessGetCOMObject. On a COMException they call ExceptionCOMObject, which releases the
 * instance and clears the cached type so the next attempt re-reads the registry, and then they
 * retry once. Envelope printing falls back to the built-in preview when integration is off or the
 * server cannot be used.
 */
using System;
using System.Collections.Generic;
using System.Text;
using log4net;
using System.Threading;
using System.Windows.Forms;
using GALRIRIX.PrintEnvelope;
using System.Xml;
using System.Runtime.InteropServices;

namespace GALRIRIX.PrintEnvelopeAPI
{
	public class PrintEnvelope
	{
		private static readonly ILog log = LogManager.GetLogger("PrintEnvelopeAPI.PrintEnvelope");

		/// <summary>
		/// Shared by every operation. UnloadComObject, LoadComObject and ExceptionCOMObject use it
		/// directly and need GetClient to have run first.
		/// </summary>
		private static Client m_Client;

		/// <summary>
		/// Holds only the most recently started worker thread.
		/// </summary>
		private static Thread ThreadPrintByPEP = null;
		/// <summary>
		/// Arguments handed from the public methods to their worker threads; each call overwrites
		/// them before it starts its thread.
		/// </summary>
		private static GALRIRIX.PrintEnvelope.Data[] data = null;
		private static IWin32Window owner = null;
		private static bool isUseIntegration = false;
		private static string xml_text = string.Empty;
		private static bool isIncoming = false;
		private static string incomingNumber;
		private static string incomingDate;
		private static string xml_contacts;
		/// <summary>
		/// Passed to StartBlockerContact before each create, update, navigate and query call; empty
		/// unless set from outside.
		/// </summary>
		public static string _blocker = string.Empty;

		public PrintEnvelope()
		{
		}

		private static bool IsSuccessGetCOMObject()
		{
			return GetClient().IsSuccessGetCOMObject();
		}

		public static Client GetClient()
		{
			if (m_Client == null)
				m_Client = new Client();

			return m_Client;
		}

		public static void UnloadComObject()
		{
			m_Client.DisposeInstance();
		}

		public static void LoadComObject()
		{
			m_Client.LoadCOMObject();
		}

		/// <summary>
		/// Logs the error, releases the instance and sets type to null, so the next LoadCOMObject
		/// repeats the registry, version and ProgID steps. The user sees the reconnect message
		/// unless the error is DISP_E_UNKNOWNNAME, which is detected by text in the exception
		/// message.
		/// </summary>
		public static void ExceptionCOMObject(Exception ex)
		{
			log.Error(ex);
			m_Client.DisposeInstance();
			m_Client.type = null;
			if (!IsUnknownNameException(ex))
			{
				OBVEVO.Common.Alert.Error(owner, 
					"Будет произведена попытка переподключения к серверу программы «Печать конвертов!»", ex);
			}
		}

		private static bool IsUnknownNameException(Exception ex)
		{
			return ex.Message.Contains("Exception from HRESULT: 0x80020006 (DISP_E_UNKNOWNNAME)");
		}

		/// <summary>
		/// Returns an empty array without calling the server when the version is below 2200. It
		/// also returns an empty array when the server cannot be reached, including after a failed
		/// reconnect.
		/// </summary>
		public static string [] GetRegisterTemplateNames()
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					if (m_Client.version < 2200)
					{
						OBVEVO.Common.Alert.Warning(owner, "Использование пользовательских реестров невозможно. \r\n" +
							"Необходимо установить версию программы «Печать конвертов!» 2.2");
						return new string[]{};
					}
					return GetRegisterTemplateName();
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						return GetRegisterTemplateName();
					}
				}
			}
			return new string[]{};
		}

		/// <summary>
		/// Standard names come first, then user names: standard {"A","B"} and user {"C"} give
		/// {"A","B","C"}. The server's warning code is shown afterwards, with the wording for
		/// loading rather than printing.
		/// </summary>
		private static string[] GetRegisterTemplateName()
		{
			string[] ret = m_Client.GetRegisterTemplateNames();
			string[] std_ret = m_Client.GetStdRegisterTemplateNames();
			string[] arr = new string[std_ret.Length + ret.Length];
			std_ret.CopyTo(arr, 0);
			ret.CopyTo(arr, std_ret.Length);
			AlertWarning(m_Client.GetWarningType(), false);
			return arr;
		}

		public static void PrintRegisterByPEP(string xml_text, string nameTemplate, string resultFullPath)
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					PrintRegister(xml_text, nameTemplate, resultFullPath);
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						PrintRegister(xml_text, nameTemplate, resultFullPath);
					}
				}
			}
		}
	
		/// <summary>
		/// Has no connection check or retry; PrintRegisterByPEP wraps it with both. The warning
		/// code read afterwards selects the printing wording.
		/// </summary>
		public static void PrintRegister(string xml_text, string nameTemplate, string resultFullPath)
		{
			m_Client.PrintFromXmlRegistersWithoutForm(xml_text, nameTemplate, resultFullPath);
			AlertWarning(m_Client.GetWarningType(), true);
		}

		/// <summary>
		/// Reads the integration flag from settings; the overload below takes it from the caller
		/// instead.
		/// </summary>
		public static void ShowPrintPreview(IWin32Window _owner, GALRIRIX.PrintEnvelope.Data [] dataarr)
		{
			data = dataarr;
			owner = _owner;
			isUseIntegration = IsUseIntegration();
			PrintByPEPInNewProcess();
		}

		public static void ShowPrintPreview(IWin32Window _owner, GALRIRIX.PrintEnvelope.Data[] dataarr, 
			bool _isUseIntegration)
		{
			data = dataarr;
			owner = _owner;
			isUseIntegration = _isUseIntegration;
			PrintByPEPInNewProcess();
		}

		/// <summary>
		/// The server call or preview runs on a new thread, so the caller returns at once.
		/// </summary>
		private static void PrintByPEPInNewProcess()
		{
			ThreadPrintByPEP = new Thread(new ThreadStart(PrintByPEP));
			ThreadPrintByPEP.Start();
		}

		/// <summary>
		/// Falls back to the built-in preview whenever integration is off or IsPrintByPEP returns
		/// false.
		/// </summary>
		private static void PrintByPEP()
		{
			if (isUseIntegration && IsPrintByPEP(true)) return;

			GALRIRIX.PrintEnvelope.UI.ShowPrintPreview(owner, data);
		}

		/// <summary>
		/// With no data set, prints one envelope built from the stored settings. After a
		/// COMException and a reconnect it calls itself again, without the foreground form when the
		/// error was DISP_E_UNKNOWNNAME. Returns false if the server cannot be reached.
		/// </summary>
		public static bool IsPrintByPEP(bool IsUseFormAsForeground)
		{		
			if (IsSuccessGetCOMObject())
			{
				if (data == null)
					data = CreateData();

				try
				{
					return IsPrintEnvelope(IsUseFormAsForeground);

				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (m_Client.IsSuccessGetCOMObject())
					{
						return IsPrintByPEP(!IsUnknownNameException(e));
					}
				}
			}
			return false;
		}

		/// <summary>
		/// The dummy form is opened only when requested and the server version is 2200 or newer,
		/// and the value it returns is passed back to close it. Returns true whenever no exception
		/// escapes.
		/// </summary>
		private static bool IsPrintEnvelope(bool IsUseFormAsForeground)
		{
			string lastProcessHaveName = string.Empty;
			bool isUseForm = IsUseFormAsForeground && m_Client.version >= 2200;
			if (isUseForm)
				 lastProcessHaveName = m_Client.OpenDummyFormToSetAsForeground();
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow("Печать конвертов!");
			m_Client.SafeLoadDatabase();
			m_Client.PrintFromXmlEnvelopes(WriteXml(data));
			if (isUseForm)
				m_Client.CloseDummyFormAndSetAsForeground(lastProcessHaveName);
			return true;
		}

		private static GALRIRIX.PrintEnvelope.Data[] CreateData()
		{
			Settings settings = Settings.GetInstance();
			return new Data[] { settings.CreateEnvelopeData() };
		}

		/// <summary>
		/// The per-user opt-in flag the settings window saves (settings.config); unset means off.
		/// </summary>
		public static bool IsUseIntegration()
		{
			return OBVEVO.Common.Settings.Instance.AIntegrationPEP;
		}

		/// <summary>
		/// Builds &lt;EnvelopesData&gt; with one &lt;EnvelopeData&gt; per item, each holding From
		/// and To contacts followed by Number and Note. Each part is built in its own XmlDocument
		/// and carried over as an InnerXml string; InnerText escapes the values, so reparsing keeps
		/// them as text.
		/// </summary>
		private static string WriteXml(Data [] datas)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml("<EnvelopesData></EnvelopesData>");

			foreach (Data data in datas)
			{
				XmlNode docElem = doc.DocumentElement;
				XmlElement envelopeData = doc.CreateElement("EnvelopeData");
				envelopeData.InnerXml = WriteXmlEnvelopeData(data);
				docElem.AppendChild(envelopeData);
			}
			return doc.InnerXml;
		}

		private static string WriteXmlEnvelopeData(Data data)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml("<EnvelopeData></EnvelopeData>");
			XmlNode docElem = doc.DocumentElement;

			XmlElement from = doc.CreateElement("From");
			from.InnerXml = WriteXmlElem(data.FromName, data.FromAddr, data.FromIndex);

			XmlElement to = doc.CreateElement("To");
			to.InnerXml = WriteXmlElem(data.ToName, data.ToAddr, data.ToIndex);

			docElem.AppendChild(from);
			docElem.AppendChild(to);
			docElem.AppendChild(CreateXmlElement(doc, "Number", data.Number));

			docElem.AppendChild(CreateXmlElement(doc, "Note", data.Note));
			return docElem.InnerXml;
		}

		private static XmlElement CreateXmlElement(XmlDocument doc, string name, string innerText)
		{
			XmlElement elem = doc.CreateElement(name);
			elem.InnerText = innerText;
			return elem;
		}

		/// <summary>
		/// Children are appended as Address, Name, ZipCode, an order that differs from the
		/// parameter order; the output follows the append order.
		/// </summary>
		private static string WriteXmlElem(string name, string address, string zipCode)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml("<Contact></Contact>");
			XmlNode docElem = doc.DocumentElement;

			XmlElement Name = doc.CreateElement("Name");
			Name.InnerText = name;

			XmlElement Address = doc.CreateElement("Address");
			Address.InnerText = address;

			XmlElement ZipCode = doc.CreateElement("ZipCode");
			ZipCode.InnerText = zipCode;

			docElem.AppendChild(Address);
			docElem.AppendChild(Name);
			docElem.AppendChild(ZipCode);
			return docElem.InnerXml;
		}

		/// <summary>
		/// Shows a message for codes 1 to 4; any other code, including 0, shows nothing. isPrint
		/// changes only the first sentence of the code-1 message.
		/// </summary>
		private static void AlertWarning(int warningType, bool isPrint)
		{
			switch (warningType)
			{
				case 1:
					OBVEVO.Common.Alert.Warning(owner, string.Format("{0} \r\n" +
						"База данных программы «Печать конвертов!» отсутствует или некорректна.", 
						isPrint ? "Реестр не может быть напечатан." : "Пользовательские реестры не могут быть загружены."));
					break;
				case 2:
					OBVEVO.Common.Alert.Warning(owner, "Ошибка при чтении XML");
					break;
				case 3:
					OBVEVO.Common.Alert.Warning(owner, "Не удалось создать объект Word.");
					break;
				case 4:
					OBVEVO.Common.Alert.Warning(owner, "Не найден файл шаблона.");
					break;
				default:
					break;
			}
		}
	
		public static void CreateIncomings(string _xml_text)
		{
			CreateLetterByPEP(_xml_text, true);
		}

		public static void CreateOutcomings(string _xml_text)
		{
			CreateLetterByPEP(_xml_text, false);
		}

		/// <summary>
		/// Stores the XML and the direction in the shared fields, then runs the parameterless
		/// overload on a new thread.
		/// </summary>
		public static void CreateLetterByPEP(string _xml_text, bool _isIncoming)
		{
			xml_text = _xml_text;
			isIncoming = _isIncoming;
			ThreadPrintByPEP = new Thread(new ThreadStart(CreateLetterByPEP));
			ThreadPrintByPEP.Start();
		}

		private static void CreateLetterByPEP()
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					CreateLetter(xml_text, isIncoming);
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						CreateLetter(xml_text, isIncoming);
					}
				}
			}
		}

		/// <summary>
		/// Order: activate the main window, open the dummy form, activate the window titled with
		/// the product name, set the blocker and the import flags, import as incoming or outgoing,
		/// then close the dummy form and reactivate the main window. The flags are set again on
		/// every call, before the import.
		/// </summary>
		private static void CreateLetter(string xml_text, bool isIncoming)
		{
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow(m_Client.GetMainWindowTitle());
			string lastProcessHaveName = string.Empty;
			lastProcessHaveName = m_Client.OpenDummyFormToSetAsForeground();
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow("Печать конвертов!");

			m_Client.StartBlockerContact(PrintEnvelope._blocker);
			m_Client.SetUpdateContragents(true);

			m_Client.SetFlagSenderFromFile(true);
			m_Client.SetWriteToNoteOnImport(false);
			m_Client.SetShowProgressBarOnImport(false);
			if (isIncoming)
			{
				m_Client.CreateFromXmlIncoming(xml_text);
			}
			else
			{
				m_Client.CreateFromXmlLetters(xml_text);
			}

			m_Client.CloseDummyFormAndSetAsForeground(lastProcessHaveName);
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow(m_Client.GetMainWindowTitle());
		}

		public static void UpdateContragentsInPEP(string xml_text)
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					UpdateContacts(xml_text);
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						UpdateContacts(xml_text);
					}
				}
			}
		}

		/// <summary>
		/// The blocker is set before the contacts are sent.
		/// </summary>
		private static void UpdateContacts(string xml_text)
		{
			m_Client.StartBlockerContact(PrintEnvelope._blocker);
			m_Client.UpdateContacts(xml_text);
		}

		public static void NavigateToIncomings(string _xml_text)
		{
			NavigateToLettersInPEP(_xml_text, true);
		}

		public static void NavigateToOutcomings(string _xml_text)
		{
			NavigateToLettersInPEP(_xml_text, false);
		}

		public static void NavigateToLettersInPEP(string _xml_text, bool _isIncoming)
		{
			log.Debug("NavigateToLettersInPEP {");
			xml_text = _xml_text;
			isIncoming = _isIncoming;
			ThreadPrintByPEP = new Thread(new ThreadStart(NavigateToLetters));
			ThreadPrintByPEP.Start();
		}

		public static void NavigateToLetters()
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					NavigateToLetter(xml_text, isIncoming);
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						NavigateToLetter(xml_text, isIncoming);
					}
				}
			}
		}

		/// <summary>
		/// SafeRunApp runs before the main window is activated, and the window is activated again
		/// after navigation.
		/// </summary>
		private static void NavigateToLetter(string xml_text, bool isIncoming)
		{
			m_Client.StartBlockerContact(PrintEnvelope._blocker);
			m_Client.SafeRunApp();
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow(m_Client.GetMainWindowTitle());
			if (isIncoming)
			{
				m_Client.NavigateToIncomings(xml_text);
			}
			else
			{
				m_Client.NavigateToLetters(xml_text);
			}
			
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow(m_Client.GetMainWindowTitle());
		}

		/// <summary>
		/// Runs on the caller's thread. Returns an empty string and leaves count unchanged when the
		/// connection check fails.
		/// </summary>
		public static string GetIncomingsInPEP(string incomingDate, string xml_contacts, int position, int maxCol, ref int count)
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					return GetIncomings(incomingDate, xml_contacts, position, maxCol, ref count);
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						return GetIncomings(incomingDate , xml_contacts, position, maxCol, ref count);
					}
				}
			}
			return string.Empty;
		}

		private static string GetIncomings(string incomingDate, string xml_contacts, int position, int maxCol, ref int count)
		{
			m_Client.StartBlockerContact(PrintEnvelope._blocker);
			string retString = m_Client.GetIncomingsInfo(incomingDate, xml_contacts, position, maxCol, ref count);
			AlertWarning(m_Client.GetWarningType(), false);
			return retString;
		}

		public static void OpenIncomingInPEP(string _incomingNumber, string _incomingDate, string _xml_contacts)
		{
			incomingNumber = _incomingNumber;
			incomingDate = _incomingDate;
			xml_contacts = _xml_contacts;
			ThreadPrintByPEP = new Thread(new ThreadStart(OpenIncomingInPEP));
			ThreadPrintByPEP.Start();
		}

		private static void OpenIncomingInPEP()
		{
			if (IsSuccessGetCOMObject())
			{
				try
				{
					OpenIncoming(incomingNumber, incomingDate, xml_contacts);
				}
				catch (COMException e)
				{
					ExceptionCOMObject(e);
					if (IsSuccessGetCOMObject())
					{
						OpenIncoming(incomingNumber, incomingDate, xml_contacts);
					}
				}
			}
		}

		/// <summary>
		/// The dummy form's return value is not kept; the form is closed with an empty process name
		/// after SafeRunApp, and the incoming item is opened last.
		/// </summary>
		private static void OpenIncoming(string incomingNumber, string incomingDate, string xml_contacts)
		{
			m_Client.OpenDummyFormToSetAsForeground();
			OBVEVO.Common.CS.WinAPIWrapper.ActivateWindow("Печать конвертов!");
			m_Client.SafeRunApp();
			m_Client.CloseDummyFormAndSetAsForeground(string.Empty);
			m_Client.OpenIncoming(incomingNumber, incomingDate, xml_contacts);
		}
	}
}
