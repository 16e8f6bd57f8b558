/*
 * Copies fields between the domain item and a typed ItemList row in both directions. The DAO uses
 * the row-to-item direction after filling and the item-to-row direction before inserting. Reason,
 * claim and price columns are checked for NULL before they are read, and a price that fails to
 * convert becomes 0.
 */
using System;
using GARTARO.PersonalProperty.Data.DataSet;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.PersonalProperty.Data
{
    /// <summary>
    /// Обеспечивает отображение объекта доменного мира в объект из набора данных
    /// и наоборот - объекта из набора данных в доменный объект
    /// </summary>
    internal static class PersonalPropertyItemMapper
    {
        /// <summary>
        /// Создает доменный объект в соответствии 
        /// переданному объекту набора данных
        /// </summary>
        public static PersonalPropertyItem Map(this PersonalPropertyDS.ItemListRow row)
        {
            // ReasonForExcluded falls back to an empty string when the column is NULL.
            PersonalPropertyItem entity = new PersonalPropertyItem
            {
                GroupId = row.group_id,
                ItemId = row.item_id,
                ItemInfo = row.json,
                ItemNumber = row.item_number,
                ManProcId = row.manproc_id,
                InventoryReport = row.inventory_report,
                ReportString = row.report_string,
                Name = row.name,
                IsExcluded = row.item_exclude,
                ReasonForExcluded = !row.Isreason_for_exclusionNull() ? row.reason_for_exclusion :  "",
                HasPinnedFile = row.has_pinned_file,
                OwnedByMortgagee = row.owned_by_mortgagee,
                MethodImplementation = row.method_implementation,
                IsSalePaid = row.is_sale_paid
            };
            // ClaimId is set only when the column is not NULL; otherwise it keeps the entity's
            // default.
            if (!row.Isclaim_idNull())
                entity.ClaimId = row.claim_id;

            if (!row.Isprice_soldNull())
            {
                try
                {
                    entity.PriceSold = Convert.ToDouble(row.price_sold);
                }
                catch (Exception)
                {

                    entity.PriceSold = 0;
                }       
            }

            if (!row.Isprice_estimationNull())
            {
                try
                {
                    entity.PriceByAppraisal = Convert.ToDouble(row.price_estimation);
                }
                catch (Exception)
                {
                    entity.PriceByAppraisal = 0;
                }
            }

            if (!row.Isprice_managerNull())
            {
                try
                {
                    entity.PriceByManager = Convert.ToDouble(row.price_manager);
                }
                catch (Exception)
                {
                    entity.PriceByManager = 0;
                }
            }
            return entity;
        }

        /// <summary>
        /// Отображает доменный объект в объект 
        /// переданного объекта набора данных 
        /// </summary>
        public static void Map(
            this PersonalPropertyDS.ItemListRow row, PersonalPropertyItem item)
        {
            // The item must already carry its id; Create assigns ItemId before calling this.
            row.item_id = item.ItemId;
            row.manproc_id = item.ManProcId;
            row.group_id = item.GroupId;
            // is_personal is forced to true, and balance, permanent price, sum and tag are written
            // as zeros, so these row columns never reflect the item.
            row.is_personal = true;
            row.name = item.Name;
            row.report_string = item.ReportString;
            row.inventory_report = item.InventoryReport;
            row.item_number = item.ItemNumber;
            row.price_balance = 0.0;
            row.price_permanent = 0.0;
            row.price_estimation = item.PriceByAppraisal;
            row.price_sold = item.PriceSold;
            row.price_manager = item.PriceByManager;
            row.json = item.ItemInfo;
            row.item_sum = 0.0;
            row.item_exclude = item.IsExcluded;
            row.reason_for_exclusion = item.ReasonForExcluded;
            row.tag = 0;
            row.has_pinned_file = item.HasPinnedFile;
            // item_deposit is copied from OwnedByMortgagee here, but Create binds its own
            // inMortgagee value for that column instead.
            row.item_deposit = item.OwnedByMortgagee;
            row.owned_by_mortgagee = item.OwnedByMortgagee;
            // A missing ClaimId is stored with the row's NULL marker rather than as an empty Guid.
            if (item.ClaimId.HasValue)
                row.claim_id = item.ClaimId.Value;
            else
                row.Setclaim_idNull();
        }
    }
}
