/*
 * Writes a record session's ledger to the database inside the unit of work's transaction, with an
 * audit entry for each transaction row. Flush first passes the ledger to InsertAccountWithBalance
 * with a zero balance. It then reads the account name and owner key from the first account row,
 * loads that owner's debtors, and adds one audit entry per transaction with text from
 * BuildDescription. After the audit store is saved it warns once about duplicate references, runs
 * UpdateAndCollect and commits; Commit is the last step, so a throw anywhere earlier leaves the
 * transaction uncommitted.
 */
using System;
using System.Data;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using App.Commit;


namespace App.Adapters
{
	internal class SaveRecordsTask : global::App.Dialogs.UnitOfWork
	{
		protected RecordSession session;

		public SaveRecordsTask(RecordSession recordSession, IDbConnection connection)
			: base(connection)
		{
			session = recordSession;
		}

		protected override void Flush()
        {
			global::AppointmentSync.AccountRepository.InsertAccountWithBalance(session.Ledger, Decimal.Zero, transaction);
			// Accounts[0] must exist, so an empty account table throws here.
			string accountName = session.Ledger.Accounts[0].Email;
			Guid ownerId = session.Ledger.Accounts[0].Name;
			global::App.Data4.AuditStore auditStore = new global::App.Data4.AuditStore();
			global::CreditorRegistry.DebtorsDataSet debtors = global::DataAccess.OrderDataAccess.FetchByIdOnConnection(ownerId, transaction, (IDbConnection)null);
			bool notAccounted = false;

			foreach (var entity in session.Ledger.Transactions)
			{
				// Amount 1 is the value IncomeRecordBinder sets, so every income row loses its
				// flag.
				if (entity.Amount == 1)
				{
					entity.IsFlagged = false;
				}
				// Only income rows whose reference equals some debtor Code (case-sensitive) raise
				// the warning, and it is shown once however many rows match.
				if (!entity.IsReferenceNumberNull() && entity.Amount == 1 && debtors.Debtors.Where(T => Operators.CompareString(T.Code, entity.ReferenceNumber, false) == 0).ToList().Count() > 0)
				{
					notAccounted = true;
				}

				string detail = BuildDescription(entity, accountName);
				auditStore.Add(entity, global::App.Resources.StringTable.TransactionAuditText(), detail, global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId(), ownerId);
			}

			auditStore.Save(transaction);
			// The message appears while the transaction is still open, before UpdateAndCollect and
			// Commit run.
			if (notAccounted)
			{
				global::AmaCore.MessageDisplay.ShowInformation(null, global::App.Resources.StringTable.DuplicateReferenceWarning());
			}
			global::AppointmentSync.AccountRepository2.UpdateAndCollect(session.Ledger, transaction);
			transaction.Commit();
		}
		/// <summary>
		/// Appends a caption and value for each present field in a fixed order: fee, payee, memo,
		/// code, due date, reference, title. Null or empty fields are skipped; with only Payee set
		/// the result is AccountCaption + accountName + PayeeCaption + Payee.
		/// </summary>
		public string BuildDescription(global::DataSync.AccountDataSet.TransactionRow entry, string accountName)
		{
			string description = global::App.Resources.StringTable.AccountCaption() + accountName;
			if (!entry.IsFeeNull() && !Conversions.ToString(entry.Fee).Equals(""))
			{
				description = description + global::App.Resources.StringTable.AmountCaption() + Conversions.ToString(entry.Fee);
			}
			if (!entry.IsPayeeNull() && !string.IsNullOrEmpty(entry.Payee))
			{
				description = description + global::App.Resources.StringTable.PayeeCaption() + entry.Payee;
			}
			if (!entry.IsMemoNull() && !string.IsNullOrEmpty(entry.Memo))
			{
				description = description + global::App.Resources.StringTable.MemoCaption() + entry.Memo;
			}
			if (!entry.IsCodeNull() && !string.IsNullOrEmpty(entry.Code))
			{
				description = description + global::App.Resources.StringTable.CodeCaption() + entry.Code;
			}
			if (!entry.IsDueDateNull())
			{
				description = description + global::App.Resources.StringTable.DueDateCaption() + entry.DueDate.ToShortDateString();
			}
			if (!entry.IsReferenceNumberNull() && !string.IsNullOrEmpty(entry.ReferenceNumber))
			{
				description = description + global::App.Resources.StringTable.ReferenceCaption() + entry.ReferenceNumber;
			}
			if (!entry.IsTitleNull() && !string.IsNullOrEmpty(entry.Title))
			{
				description = description + global::App.Resources.StringTable.LocalText487() + entry.Title;
			}
			return description;
		}
	}
}
