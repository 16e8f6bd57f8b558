/*
 * Gateway contract that returns scan service and repository objects, links two ids, and finds
 * manager, debtor and procedure rows. It also sends an email letter, removes entries by key and
 * reports whether it is active.
 */
using System;
using App.DocumentScanning;
using CreditorRegistry;
using DataSync;
using OBVEVO.Domain.Mails;

namespace Efrsb.Messages
{
	public interface IEntityGateway
	{
		IDocumentScanService FetchCurrent();
		IDocumentScanRepository FetchSummary();
		void Link(Guid firstId, Guid secondId);
		ManagerDataSet.ManagerRow FindRecord(Guid id);
		DebtorTable.DebtorRow FindRecordByCode(Guid id, string code = null);
		ManagerProcedureDataSet.ManagerProcedureRow GetRecordDetails(Guid id);
		void SendEmail(EmailLetterModel letter);
		void RemoveByKey(string key);
		bool IsActive { get; }
	}
}
