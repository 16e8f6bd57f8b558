/*
 * Attaches bank and branch details to account records, working on groups of records that share the
 * same current bank name. For each name it first searches the address repository. A head contact
 * becomes the bank. Any other contact becomes the branch, and its parent contact becomes the bank.
 * When no contact is found, it asks the records client once for all group names and builds the
 * details from the returned record and its owner. Groups that end without bank details are left
 * untouched.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Addresses;
using App.Browser;
using App.Calendar.Refresh;
using App.Reports;
using App.Resources;
using App.Shared;
using CreditorRegistry;
using DataAccess;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Bank;

namespace Accounting
{
	public class BankImporter
	{
		private readonly RecordsClient _recordsClient;

		private readonly ILog _log = LogManager.GetLogger(typeof(BankImporter));

		public BankImporter(string address)
		{
			_recordsClient = new RecordsClient(address);
		}

		private BankContactCollection FindContacts(string name)
		{
			return AddressRepository.SearchText(name, true);
		}

		public void SaveBanks(IEnumerable<AccountRecord> records)
		{
			IEnumerable<IGrouping<string, AccountRecord>> groups = records.GroupBy((AccountRecord account) => account.e.Name);
			// Stays null until the first name with no contact. One call then fetches every group
			// key, and later misses reuse the result. If the call throws, the error is logged, the
			// value stays null, and the next miss tries again.
			Dictionary<string, RecordWithOwner> foundRecords = null;
			foreach (IGrouping<string, AccountRecord> group in groups)
			{
				BankInfo bankInfo = null;
				BankInfo branchInfo = null;
				BankContactCollection.ContactRow contact = FindContacts(group.Key).A.FirstOrDefault();
				if (contact != null)
				{
					// A contact is treated as the head bank when ba() is true or its aA equals its
					// own A. Otherwise aA is used as the key of the parent contact.
					if (contact.ba() || contact.aA == contact.A)
					{
						bankInfo = BankAccountMapper.ToBankInfo(contact);
					}
					else
					{
						branchInfo = BankAccountMapper.ToBankInfo(contact);
						// If the parent cannot be loaded, bankInfo stays null and the group is
						// skipped below, even though branchInfo was built.
						BankContactCollection.ContactRow parent = AddressRepository.LoadByKey(contact.aA, null, null).A.FirstOrDefault();
						if (parent != null)
						{
							bankInfo = BankAccountMapper.ToBankInfo(parent);
						}
					}
				}
				else
				{
					if (foundRecords == null)
					{
						try
						{
							string[] keys = (from grouping in groups
								select grouping.Key).ToArray();
							foundRecords = _recordsClient.MapByKeys(keys);
						}
						catch (Exception ex)
						{
							_log.Error(StringTable.CwL(), ex);
						}
					}
					if (foundRecords?.ContainsKey(group.Key) == true)
					{
						RecordWithOwner found = foundRecords[group.Key];
						bankInfo = CreateBankInfo(found);
						// A record without a name or BIK is logged together with its serialized
						// form, and its group is skipped.
						if (string.IsNullOrEmpty(bankInfo.Name) || string.IsNullOrEmpty(bankInfo.BIK))
						{
							_log.DebugFormat(StringTable.Cwl(), group.Key, JsonConvert.SerializeObject(found));
							continue;
						}
						// The bank is linked first so that its ContactId can serve as the branch's
						// parent. That ContactId must parse as a Guid, or the Guid constructor
						// throws.
						BankAccountMapper.LinkBankInfo(bankInfo, null);
						if (HasBranch(found.Owner))
						{
							branchInfo = CreateBranchInfo(found);
							BankAccountMapper.LinkBankInfo(branchInfo, new Guid(bankInfo.ContactId));
						}
					}
				}
				if (bankInfo == null)
				{
					continue;
				}
				foreach (AccountRecord item in group)
				{
					item.e = bankInfo;
					item.F = branchInfo;
				}
			}
		}

		/// <summary>
		/// A branch exists only when the owner record is present and carries an alternate code.
		/// </summary>
		private bool HasBranch(ExtendedRecord owner)
		{
			return owner != null && owner.CodeAlternate != null;
		}

		/// <summary>
		/// Starts from the record's own bank fields, so Director, INN and OGRN are kept. It then
		/// overrides address, BIK, correspondent account, KPP and name with the owner's values.
		/// </summary>
		private BankInfo CreateBranchInfo(RecordWithOwner record)
		{
			BankInfo bankInfo = CreateBankInfo(record);
			bankInfo.Address = record.Owner.ReferenceAlternate;
			bankInfo.Addressf = record.Owner.ReferenceAlternate;
			bankInfo.BIK = record.Owner.CodeAlternate;
			bankInfo.CorrespodentAccount = record.Owner.Description;
			bankInfo.KPP = record.Owner.Reference;
			bankInfo.Name = record.Owner.Code;
			return bankInfo;
		}

		/// <summary>
		/// Copies the record's fields into a new BankInfo. The same alternate reference fills both
		/// address fields.
		/// </summary>
		private BankInfo CreateBankInfo(DetailedRecord record)
		{
			return new BankInfo
			{
				Address = record.ReferenceAlternate,
				Addressf = record.ReferenceAlternate,
				BIK = record.CodeAlternate,
				CorrespodentAccount = record.Description,
				Director = record.Notes,
				INN = record.Category,
				KPP = record.Reference,
				Name = record.Code,
				OGRN = record.CategoryAlternate
			};
		}
	}
}
