/*
 * Builds report rows for the cashbox account, where each posting up to an optional cut-off date
 * becomes a MeasureEntry holding a display name, a formatted date and a price string.
 * GetCashboxByDebtor reads the account and its postings through the repositories by work id.
 * GetCashboxByCase reads them from an already loaded PersonalPropertyContext. Both then apply the
 * same per-row mapping and return the rows ordered by parsed date, oldest first.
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

    internal class CashboxHistory
    {
        public static MeasureEntry[] GetCashboxByDebtor(Guid WorkId, DateTime? dateEnd = default)
        {
            List<MeasureEntry> dtos = new List<MeasureEntry>();
            // Only the first account of the cashbox group is read. When the group has no account,
            // the result is an empty array.
            AccountDataSet Cashboxs = AccountRepository.LoadAccountDataByGroup(WorkId, AccountingGroupsEnum.Cashbox, null);
            if (Cashboxs.Accounts.Count > 0)	// Касса
            {
                // This descending order is overridden by the final OrderBy on the parsed date.
                // Because OrderBy is stable, it only survives among entries whose parsed dates are
                // equal.
                foreach (var Item in AccountRepository2.LoadRowsForOwner(WorkId, Cashboxs.Accounts[0].AccountId).Records.ToList().OrderByDescending(i => i.IsUpdatedAtNull() ? (DateTime?)null : i.UpdatedAt))
                {
                    // Undated postings are kept whatever dateEnd is. A dated posting is dropped
                    // only when dateEnd is given and the posting is later, so with dateEnd at
                    // midnight a posting at 10:00 on that same day is dropped.
                    if (!Item.IsUpdatedAtNull() && dateEnd.HasValue && Item.UpdatedAt > dateEnd)
                    {
                        continue;
                    }
                    // The name stays empty when Description is null. When Title is present,
                    // non-empty and differs from the trimmed description, both are combined
                    // through localized format 377, with the description as the first argument and
                    // the title as the second. A title equal to the description is not repeated.
                    string debtorsFoundsName = string.Empty;
                    if (!Item.IsDescriptionNull())
                    {
                        debtorsFoundsName = Item.Description.Trim();
                        if (!Item.IsTitleNull() && Item.Title.Length != 0 && !(debtorsFoundsName == Item.Title.Trim()))
                        {
                            debtorsFoundsName = string.Format(StringTable.LocalText377(), debtorsFoundsName, Item.Title.Trim());
                        }
                    }
                    MeasureEntry dto = new MeasureEntry();
                    dto.Key = debtorsFoundsName;
                    // A null date leaves Value null, which puts the entry first in the final sort.
                    dto.Value = !Item.IsUpdatedAtNull() ? DateFormatter.FormatDate(Item.UpdatedAt) : null;
                    dto.Reference = !Item.IsWeightNull() ? Convert.ToString(Item.UnitPrice) : null;
                    MeasureEntry dtoSP = dto;
                    dtos.Add(dtoSP);
                }
            }
            // TryParse leaves date at DateTime.MinValue when Value is null or unparsable, so
            // undated postings come first. Parsing follows the current culture's date rules.
            return dtos.OrderBy(i => { DateTime.TryParse(i.Value, out DateTime date); return date; }).ToArray();
        }

        public static MeasureEntry[] GetCashboxByCase(PersonalPropertyContext request, DateTime? dateEnd = default)
        {
            List<MeasureEntry> dtos = new List<MeasureEntry>();
            // The case variant returns an empty array when the context has no cashbox account.
            AccountDataSet.AccountRow Cashboxes = request.FindAccountingGroup(AccountingGroupsEnum.Cashbox);
            if (Cashboxes == null)
            {
                return dtos.ToArray();
            }
            foreach (var Item in request.GetPolicyItemsForRecord(Cashboxes.AccountId).ToList().OrderByDescending(i => i.IsUpdatedAtNull() ? (DateTime?)null : i.UpdatedAt))
            {
                // The cut-off rule is the same as in GetCashboxByDebtor: undated postings always
                // pass.
                if (!Item.IsUpdatedAtNull() && dateEnd.HasValue && Item.UpdatedAt > dateEnd)
                {
                    continue;
                }
                string debtorsFoundsName = string.Empty;
                if (!Item.IsDescriptionNull())
                {
                    debtorsFoundsName = Item.Description.Trim();
                    if (!Item.IsTitleNull() && Item.Title.Length != 0 && !(debtorsFoundsName == Item.Title.Trim()))
                    {
                        debtorsFoundsName = string.Format(StringTable.LocalText377(), debtorsFoundsName, Item.Title.Trim());
                    }
                }
                MeasureEntry dto = new MeasureEntry();
                dto.Key = debtorsFoundsName;
                dto.Value = !Item.IsUpdatedAtNull() ? DateFormatter.FormatDate(Item.UpdatedAt) : null;
                dto.Reference = !Item.IsWeightNull() ? Convert.ToString(Item.UnitPrice) : null;
                MeasureEntry dtoSP = dto;
                dtos.Add(dtoSP);
            }
            return dtos.OrderBy(i => { DateTime.TryParse(i.Value, out DateTime date); return date; }).ToArray();
        }
    }
}
