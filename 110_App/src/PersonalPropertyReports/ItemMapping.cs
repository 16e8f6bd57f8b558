using System;

namespace PersonalPropertyReports
{
    internal static class ItemMapping
    {
        public static OBVEVO.Domain.PersonalProperty.PersonalPropertyItem ToDomainItem(this PersonalPropertyDataSet.ItemRecord row)
        {
            OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item = new OBVEVO.Domain.PersonalProperty.PersonalPropertyItem()
            {
                GroupId = row.GroupId,
                ItemId = row.ItemId,
                ItemInfo = row.ItemInfo,
                ItemNumber = row.ItemNumber,
                ManProcId = row.ManProcId,
                InventoryReport = row.InventoryReport,
                ReportString = row.ReportString,
                Name = row.Name,
                IsExcluded = row.IsExcluded,
                ReasonForExcluded = row.IsReasonForExcludedNull() ? App.Resources.StringTable.ao() : row.ReasonForExcluded,
                HasPinnedFile = row.HasPinnedFile,
                OwnedByMortgagee = row.OwnedByMortgagee,
                MethodImplementation = row.MethodImplementation,
                IsSalePaid = row.IsSalePaid,
            };
            // ClaimId is assigned only when the column holds a value; otherwise the item keeps the
            // ClaimId it was constructed with.
            if (!row.IsClaimIdNull())
                item.ClaimId = row.ClaimId;

            if (!row.IsPriceSoldNull())
            {
                try
                {
                    item.PriceSold = Convert.ToDouble(row.PriceSold);
                }
                catch (Exception ex)
                {
                    item.PriceSold = 0;
                }
            }
            if (!row.IsPriceByAppraisalNull())
            {
                try
                {
                    item.PriceByAppraisal = Convert.ToDouble(row.PriceByAppraisal);
                }
                catch (Exception ex)
                {
                    item.PriceByAppraisal = 0;
                }
            }
            if (!row.IsPriceByManagerNull())
            {
                try
                {
                    item.PriceByManager = Convert.ToDouble(row.PriceByManager);
                }
                catch (Exception ex)
                {
                    item.PriceByManager = 0;
                }
            }
            
            return item;
        }

        public static void ApplyDomainItem(this PersonalPropertyDataSet.ItemRecord row, OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item)
        {
            row.ItemId = item.ItemId;
            row.ManProcId = item.ManProcId;
            row.GroupId = item.GroupId;
            // IsActive is set to true and BalancePrice, MarketPrice, StartPrice and SortOrder are
            // set to 0 on every call, so a reused row loses its earlier values in these columns.
            row.IsActive = true;
            row.Name = item.Name;
            row.ReportString = item.ReportString;
            row.InventoryReport = item.InventoryReport;
            row.ItemNumber = item.ItemNumber;
            row.BalancePrice = 0;
            row.MarketPrice = 0;
            row.PriceByAppraisal = item.PriceByAppraisal;
            row.PriceSold = item.PriceSold;
            row.PriceByManager = item.PriceByManager;
            row.ItemInfo = item.ItemInfo;
            row.StartPrice = 0;
            row.IsExcluded = item.IsExcluded;
            row.ReasonForExcluded = item.ReasonForExcluded;
            row.SortOrder = 0;
            row.HasPinnedFile = item.HasPinnedFile;
            row.MethodImplementation = item.MethodImplementation;
            row.IsSalePaid = item.IsSalePaid;
            // Both IsPledged and OwnedByMortgagee take item.OwnedByMortgagee, so the two columns
            // always match after this call.
            row.IsPledged = item.OwnedByMortgagee;
            row.OwnedByMortgagee = item.OwnedByMortgagee;
            // A null ClaimId explicitly marks the column null, so a reused row does not keep an
            // earlier claim.
            if (item.ClaimId != null)
                row.ClaimId = item.ClaimId.Value;
            else
                row.SetClaimIdNull();
        }
    }
}
