/*
 * Record session bound to a preselected account option, with SaveRecordsTask as its save command.
 * For each commit row, OnCommit gives the item the preselected option as its owner if it has none.
 * It then looks up the debtor account entry that matches the owner account's group and, if one is
 * found, sets the item's owner key to that entry. With no preselected option, OnCommit does
 * nothing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using App.Adapters;
using App.Commit;

namespace App.Rendering
{
	[ComVisible(true)]
	public class AccountLinkedSession : RecordSession
	{
		protected global::App.Import2.SettingsStore selectedItem;

		public global::App.Import2.SettingsStore GetSelectedItem()
		{
			return selectedItem;
		}

		public AccountLinkedSession(IDbConnection connection, Guid ledgerId, global::App.Import2.SettingsStore item)
			: base(connection, ledgerId)
		{
			selectedItem = item;
		}

		protected override global::App.Core2.INode CreateCommand(IDbConnection connection)
		{
			return new SaveRecordsTask(this, connection);
		}

		protected override void OnCommit(global::App.Import2.ReportRow commitRow)
		{
			if (selectedItem != null)
			{
				// The commit row's status must be an Item; any other object throws on the cast.
				global::App.Commit.Item item = (global::App.Commit.Item)commitRow.GetStatus();
				if (item.GetOwnerItem() == null)
				{
					item.AssignOwnerItem(selectedItem);
				}
				global::CreditorRegistry.AccountSet.AccountEntry entry = FindAccountEntry(item.GetOwnerItem().ReadPrimaryText());
				if (entry != null)
				{
					global::App.Import2.SettingsStore ownerKey = new global::App.Import2.SettingsStore(string.Format(global::App.Resources.StringTable.LocalText377(), entry.Bank, entry.Number));
					ownerKey.WritePrimary(entry.Id);
					item.AssignOwnerKey(ownerKey);
				}
			}
		}

		private global::CreditorRegistry.AccountSet.AccountEntry FindAccountEntry(string accountName)
		{
			// The debtor account set comes from the first procedure of this ledger, so a ledger
			// with no procedures throws. The account data is reloaded here rather than read from
			// Ledger.
			global::CreditorRegistry.AccountSet accounts = global::DataAccess.EntryRepository.LoadById(global::DataSync.ProcedureService.LoadByIdentifier(LedgerId).Procedures[0].DebtorId, (IDbConnection)null);
			global::DataSync.AccountDataSet workCaseDS = global::AppointmentSync.AccountRepository.LoadAccountDataOnConnection(LedgerId, (IDbTransaction)null, (IDbConnection)null);
			if (!string.IsNullOrEmpty(accountName))
			{
				global::DataSync.AccountDataSet.AccountRow selectedCase = null;
				// The loop does not stop on a hit, so with duplicate Emails the last matching
				// account is used; the comparison is case-sensitive.
				foreach (global::DataSync.AccountDataSet.AccountRow item in workCaseDS.Accounts)
				{
					if (Operators.CompareString(item.Email, accountName, TextCompare: false) == 0)
					{
						selectedCase = item;
					}
				}
				if (selectedCase != null)
				{
					global::CreditorRegistry.AccountSet.AccountEntry entry = null;
					if (!selectedCase.IsAccountGroupNull())
					{
						// Only the Mortgage, Makings and DebtorsFounds groups map to a stage; any
						// other group, or a null group, yields no entry.
						switch ((GARTARO.Domain.AccountingGroupsEnum)selectedCase.AccountGroup)
						{
						case GARTARO.Domain.AccountingGroupsEnum.Mortgage:
							entry = FindEntryByStage(accounts, global::App.Data4.RecordHelper.ProcessStage.Mortgage);
							break;
						case GARTARO.Domain.AccountingGroupsEnum.Makings:
							entry = FindEntryByStage(accounts, global::App.Data4.RecordHelper.ProcessStage.Makings);
							break;
						case  GARTARO.Domain.AccountingGroupsEnum.DebtorsFounds:
							entry = FindEntryByStage(accounts, global::App.Data4.RecordHelper.ProcessStage.DebtorFunds);
							break;
						}
					}
					if (entry != null)
					{
						return entry;
					}
				}
			}
			return null;
		}

        /// <summary>
        /// Returns the first entry that is not closed and whose stage equals the given one. Stages
        /// are compared as integers, so the two enums must share numeric values.
        /// </summary>
        private global::CreditorRegistry.AccountSet.AccountEntry FindEntryByStage(global::CreditorRegistry.AccountSet accounts, global::App.Data4.RecordHelper.ProcessStage stage)
        {
            using (IEnumerator<global::CreditorRegistry.AccountSet.AccountEntry> enumerator = accounts.Entries.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    global::CreditorRegistry.AccountSet.AccountEntry current = enumerator.Current;
                    if (!current.IsStageNull() && !current.IsClosed && (int)current.Stage == (int)stage)
                    {
                        return current;
                    }
                }
            }
            return null;
        }
    }
}
