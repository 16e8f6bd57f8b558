/*
 * Contract for a document workspace tied to a Windows Forms owner. Open takes procedure, document,
 * template and contact ids with an owning Form. Other members read the status, title, current user
 * and project group, and build or update contact rows from a dictionary of values keyed by string.
 * Refresh, Save, Reload and Close drive the workspace's lifecycle.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CreditorRegistry;
using DataSync;
using OBVEVO.Analytics.Serialization;

namespace Accounts
{
	public interface IDocumentWorkspace
	{
		bool IsVisible { get; }
		bool IsReadOnly { get; }
		string Title { get; }
		void Open(Guid procedureId, Guid documentId, Guid templateId, Form owner, Guid contactId);
		string GetStatus();
		void Show(string title, string message, string details, Form owner);
		GARTARO.Domain.User GetCurrentUser();
		GARTARO.Domain.ProjectGroup GetProjectGroup();
		ContactFull BuildContact(Dictionary<string, object> values);
		BankContactCollection.ContactRow Apply(BankContactCollection.ContactRow row, ContactFull contact, Dictionary<string, object> values, string source);
		void Reset();
		string GetLink(Guid id, Form owner);
		AccountDataSet.TransactionRow SelectItem(IWin32Window owner, string filter = "");
		void Navigate(Guid id, Form owner);
		void Refresh();
		void Save();
		void Reload();
		void Close();
		void Focus();
		gartaro.datamart.Exposure_settings GetExposureSettings();
		void ApplySettings();
	}
}
