/*
 * Lists postings of the debtor funds account up to an optional cut-off date as MeasureEntry rows
 * with a display name, a formatted date and a price string. GetFundsByDebtor loads the account and
 * its postings by work id through the repositories, while GetFundsByCase takes them from a loaded
 * PersonalPropertyContext. Both use the same mapping as the cashbox history, but the rows come
 * back in ascending UpdatedAt order with no later re-sort.
 */
namespace Reports2
{
	using GARTARO.Domain;
	using App.Core;
	using App.Forms2;
	using App.Resources;
	using AppointmentSync;
	using CreditorRegistry;
	using DataSync;
	using System;
	using System.Collections.Generic;
	using System.Linq;

	internal class DebtorFundsHistory
	{
		public static MeasureEntry[] GetFundsByDebtor(Guid WorkId, DateTime? dateEnd = default)
		{
			List<MeasureEntry> dtos = new List<MeasureEntry>();
			// Only the first account of the group is used. When the group has none, the result is
			// an empty array.
			AccountDataSet PersistenceMeans = AccountRepository.LoadAccountDataByGroup(WorkId, AccountingGroupsEnum.DebtorsFounds, null);
			if (PersistenceMeans.Accounts.Count > 0)
			{
				// The rows are sorted ascending by raw UpdatedAt before filtering, and this is the
				// order the caller receives.
				foreach (var detail in AccountRepository2.LoadRowsForOwner(WorkId, PersistenceMeans.Accounts[0].AccountId).Records.ToList().OrderBy(i => i.UpdatedAt))
				{
					// Undated postings pass regardless of dateEnd. Dated ones later than dateEnd
					// are skipped.
					if (!detail.IsUpdatedAtNull() && dateEnd.HasValue && detail.UpdatedAt > dateEnd)
					{
						continue;
					}
					string debtorsFoundsName = string.Empty;
					if (!detail.IsDescriptionNull())
					{
						debtorsFoundsName = detail.Description.Trim();
						// Title is appended through localized format 377 only when it is present,
						// non-empty and differs from the trimmed description. A null description
						// leaves the name empty even when Title is set.
						if (!detail.IsTitleNull() && detail.Title.Length != 0 && !(debtorsFoundsName == detail.Title.Trim()))
						{
							debtorsFoundsName = string.Format(StringTable.LocalText377(), debtorsFoundsName, detail.Title.Trim());
						}
					}
					MeasureEntry dto = new MeasureEntry();
					dto.Key = debtorsFoundsName;
					dto.Value = !detail.IsUpdatedAtNull() ? DateFormatter.FormatDate(detail.UpdatedAt) : null;
					dto.Reference = !detail.IsWeightNull() ? Convert.ToString(detail.UnitPrice) : null;
					MeasureEntry dtoSP = dto;
					dtos.Add(dtoSP);
				}
			}
			return dtos.ToArray();
		}

		public static MeasureEntry[] GetFundsByCase(PersonalPropertyContext request, DateTime? dateEnd = default)
		{
			List<MeasureEntry> dtos = new List<MeasureEntry>();
			AccountDataSet.AccountRow PersistenceMeans = request.FindAccountingGroup(AccountingGroupsEnum.DebtorsFounds);
			// The context has no debtor funds account, so an empty array is returned.
			if (PersistenceMeans == null)
			{
				return dtos.ToArray();
			}
			// The same ascending UpdatedAt order as GetFundsByDebtor is returned as is.
			foreach (var detail in request.GetPolicyItemsForRecord(PersistenceMeans.AccountId).ToList().OrderBy(i => i.UpdatedAt))
			{
				if (!detail.IsUpdatedAtNull() && dateEnd.HasValue && detail.UpdatedAt > dateEnd)
				{
					continue;
				}
				string debtorsFoundsName = string.Empty;
				if (!detail.IsDescriptionNull())
				{
					debtorsFoundsName = detail.Description.Trim();
					if (!detail.IsTitleNull() && detail.Title.Length != 0 && !(debtorsFoundsName == detail.Title.Trim()))
					{
						debtorsFoundsName = string.Format(StringTable.LocalText377(), debtorsFoundsName, detail.Title.Trim());
					}
				}
				MeasureEntry dto = new MeasureEntry();
				dto.Key = debtorsFoundsName;
				dto.Value = !detail.IsUpdatedAtNull() ? DateFormatter.FormatDate(detail.UpdatedAt) : null;
				dto.Reference = !detail.IsWeightNull() ? Convert.ToString(detail.UnitPrice) : null;
				MeasureEntry dtoSP = dto;
				dtos.Add(dtoSP);
			}
			return dtos.ToArray();
		}
	}

}
