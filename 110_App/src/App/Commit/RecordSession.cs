/*
 * Base for a commit session over the ledger named by LedgerId; it creates typed records for the
 * import layer and hands out a save command. CreateSession must run first: it loads Ledger and
 * creates empty Schedules and Categories sets, which the Create methods and FindOrCreateAccount
 * use, and then asks the subclass for a command bound to the stored connection. Each Create method
 * stamps a new row with the current user's id, adds the row to the matching table and wraps it in
 * a binder or adapter. Apply forwards commit rows to the OnCommit hook.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using App.Rendering;

namespace App.Commit
{
	[ComVisible(true)]
	public abstract class RecordSession : global::App.Adapters2.IEntityFactory
	{
		private IDbConnection connection;

		public global::DataSync.AccountDataSet Ledger;

		public global::CreditorRegistry.DebtAccount Schedules;

		public global::CreditorRegistry.DebtorsDataSet Categories;

		public Guid LedgerId;

		private global::App.Views3.SystemTimeSource timeSource;

		protected abstract global::App.Core2.INode CreateCommand(IDbConnection dbConnection);

		public RecordSession(IDbConnection dbConnection, Guid ledgerId)
		{
			timeSource = new global::App.Views3.SystemTimeSource();
			connection = dbConnection;
			LedgerId = ledgerId;
		}

		public global::App.Core2.INode CreateSession()
		{
			// The ledger is loaded without the stored connection; that connection only reaches the
			// command built by CreateCommand.
			Ledger = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(LedgerId, (IDbTransaction)null, (IDbConnection)null);
			Schedules = new global::CreditorRegistry.DebtAccount();
			Categories = new global::CreditorRegistry.DebtorsDataSet();
			return CreateCommand(connection);
		}

		public global::App.CreditorDemands.IClock GetContext()
		{
			return timeSource;
		}

		public global::App.Adapters2.EntityHandle CreateIncomeRecord(global::App.Core2.INode node)
		{
			global::DataSync.AccountDataSet.TransactionRow entry = global::AppointmentSync.AccountRepository2.NewEntry(Ledger);
			// Income and expense creation differ only in the binder, which sets the row's Amount
			// to 1 or 2.
			entry.Status = global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId();
			Ledger.Transactions.AddTransactionRow(entry);
			// If NewEntry left the due date null, it defaults to the current date and time, while
			// the binders' date setters use the date only.
			if (entry.IsDueDateNull())
			{
				entry.DueDate = DateTime.Now;
			}
			return new IncomeRecordBinder(entry, this);
		}

		public global::App.Adapters2.EntityHandle CreateExpenseRecord(global::App.Core2.INode node)
		{
			global::DataSync.AccountDataSet.TransactionRow entry = global::AppointmentSync.AccountRepository2.NewEntry(Ledger);
			entry.Status = global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId();
			Ledger.Transactions.AddTransactionRow(entry);
			if (entry.IsDueDateNull())
			{
				entry.DueDate = DateTime.Now;
			}
			return new ExpenseRecordBinder(entry, this);
		}

		public IMetricsRecord CreateScheduleItem(global::App.Core2.INode node)
		{
			// Schedule item, transaction list and transaction report rows share the one Schedules
			// table and differ only in the adapter that wraps them.
			global::CreditorRegistry.DebtAccount.ItemListRow scheduleRow = global::DataAccess.RecordRepository2.CreateRecord(Schedules);
			scheduleRow.CreatedBy = global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId();
			ProfileRecordAdapter adapter = new ProfileRecordAdapter(scheduleRow, LedgerId);
			Schedules.Items.AddItemListRow(scheduleRow);
			return adapter;
		}

		public ITextRecord CreateCategory(global::App.Core2.INode node)
		{
			global::CreditorRegistry.DebtorsDataSet.DebtorsRow debtorRow = global::DataAccess.OrderDataAccess.CreateLineRow(Categories);
			// The category row's AccountId receives the current user id, where the schedule rows
			// use CreatedBy instead.
			debtorRow.AccountId = global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId();
			RecordAdapter adapter = new RecordAdapter(debtorRow, LedgerId);
			Categories.Debtors.AddDebtorsRow(debtorRow);
			return adapter;
		}

		public ChangeEventArgs CreateTransactionList(global::App.Core2.INode node)
		{
			global::CreditorRegistry.DebtAccount.ItemListRow scheduleRow = global::DataAccess.RecordRepository2.CreateRecord(Schedules);
			scheduleRow.CreatedBy = global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId();
			AuditRecordAdapter adapter = new AuditRecordAdapter(scheduleRow, LedgerId);
			Schedules.Items.AddItemListRow(scheduleRow);
			return adapter;
		}

		public IRecordFields CreateTransactionReport(global::App.Core2.INode node)
		{
			global::CreditorRegistry.DebtAccount.ItemListRow scheduleRow = global::DataAccess.RecordRepository2.CreateRecord(Schedules);
			scheduleRow.CreatedBy = global::AppointmentSync.ChangeTracker.GetCurrent().GetUserId();
			InvoiceRecordAdapter adapter = new InvoiceRecordAdapter(scheduleRow, LedgerId);
			Schedules.Items.AddItemListRow(scheduleRow);
			return adapter;
		}

		public global::App.Import2.ITypeProvider Find(global::App.Import2.ITypeProvider provider)
		{
			return null;
		}

		public IList GetEntries()
		{
			return null;
		}

		public IList GetCodes()
		{
			return null;
		}

		public IList GetProcessedCount()
		{
			return null;
		}

		public global::App.Import2.IDisplayTextProvider Create(global::App.Import2.ITypeProvider provider, string name, string text)
		{
			return null;
		}

		/// <summary>
		/// Subclasses react to each committed row by overriding OnCommit; the base version does
		/// nothing.
		/// </summary>
		public void Apply(global::App.Import2.ReportRow commitRow)
		{
			OnCommit(commitRow);
		}

		protected virtual void OnCommit(global::App.Import2.ReportRow commitRow)
		{
		}

		/// <summary>
		/// Matches Email without regard to case by lowering both sides, and returns the first hit.
		/// With no match, a new account row is added to Ledger with this Email and with Name set to
		/// LedgerId, so a second call with the same name in any case returns that row. A null name
		/// throws.
		/// </summary>
		public global::DataSync.AccountDataSet.AccountRow FindOrCreateAccount(string name)
		{
			global::DataSync.AccountDataSet.AccountRow account = Ledger.Accounts.FirstOrDefault((global::DataSync.AccountDataSet.AccountRow T) => Operators.CompareString(T.Email.ToLower(), name.ToLower(), TextCompare: false) == 0);
			if (account == null)
			{
				account = global::AppointmentSync.AccountRepository.NewAccountRow(Ledger);
				account.Email = name;
				account.Name = LedgerId;
				Ledger.Accounts.AddAccountRow(account);
			}
			return account;
		}

		public void Store(global::App.Import2.ITypeProvider provider)
		{
		}
	}
}
