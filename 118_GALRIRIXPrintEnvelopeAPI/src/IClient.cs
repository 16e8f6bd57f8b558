/*
 * Declares the operations forwarded to the envelope-printing COM server: printing from files or
 * XML, reading and setting server flags, importing contacts, and creating, navigating and querying
 * letters and incoming items. Client implements it, and Dispose from IDisposable releases the
 * server instance.
 */
using System;

namespace GALRIRIX.PrintEnvelopeAPI
{
	public interface IClient: IDisposable
	{
		void PrintFromFileEnvelopes(string filename);

		void PrintFromFileNotifications(string filename);

		void PrintFromFileInventories(string filename);

		void PrintFromFileRegisters(string filename);

		void PrintFromXmlEnvelopes(string xml_text);

		void PrintFromXmlNotifications(string xml_text);

		void PrintFromXmlInventories(string xml_text);

		void PrintFromXmlRegisters(string xml_text);

		/// <summary>
		/// The returned value is what PrintEnvelope later passes to
		/// CloseDummyFormAndSetAsForeground.
		/// </summary>
		string OpenDummyFormToSetAsForeground();

		void CloseDummyFormAndSetAsForeground(string process);

		bool DatabaseIsLoaded();

		bool SafeLoadDatabase();

		bool GetFlagParseZipIndexFromAddress();

		bool SetFlagParseZipIndexFromAddress(bool f);

		bool GetFlagShowFormsAsModal();

		bool SetFlagShowFormsAsModal(bool f);

		string GetProductVersion();

		int GetAPIVersion();

		string[] GetRegisterTemplateNames();

		/// <summary>
		/// The only operation here besides OpenIncoming that sends three arguments in one call.
		/// </summary>
		void PrintFromXmlRegistersWithoutForm(string xml_text, string nametemplate, string resultFullPath);

		int GetWarningType();

		string[] GetStdRegisterTemplateNames();

		void ImportContragents(string fileName);

		bool GetUpdateContragents();

		bool SetUpdateContragents(bool f);

		void CreateFromFileLetters(string fileName);

		void CreateFromXmlLetters(string xml_text);

		void CreateFromFileIncoming(string fileName);

		void CreateFromXmlIncoming(string xml_text);

		bool GetFlagSenderFromFile();

		bool SetFlagSenderFromFile(bool f);

		void StartBlockerContact(string b);
		
		void StopBlockerContact();

		void UpdateContacts(string xml_text);

		void NavigateToLetters(string xml_text);

		void NavigateToIncomings(string xml_text);

		/// <summary>
		/// count is an output only: Client sends 0 in its place and overwrites count with the value
		/// the server writes back.
		/// </summary>
		string GetIncomingsInfo(string incomingDate, string xml_contacts, int position, int maxCol, ref int count);

		void OpenIncoming(string incomingNumber, string incomingDate, string xml_contacts);
	}
}
