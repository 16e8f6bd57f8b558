/*
 * Creates demand records tied to a manager procedure, a debtor and a registry item, and inserts
 * them through EfrsbDemandDAO on the shared DbConnectionManager connection with no transaction.
 * CreateMissingDemands checks for existing demands of item type 6 and, when none exist, calls
 * CreateDemand twice: once for the need message and once for the estimate message.
 * CopyDemandsForItem duplicates a set of demands onto another item.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using AmaCore;
using App.Data4;
using App.Quarters;
using CreditorRegistry;

namespace DataSync
{
    [ComVisible(true)]
    public class EfrsbDemandService
    {
        private const short NeedMessageType = 25;

        private const short EstimateMessageType = 26;

        private const short NoDecreeType = -1;

        private const byte EstimateDays = 5;

        public EfrsbDemandService() { }

        /// <summary>
        /// A null item creates nothing; message number, date and EFRSB identity start as null.
        /// </summary>
        public static void CreateDemand(Guid managerProcedureId, Guid debtorId, CreditorRegistryDataSet.CreditorRegistryRow item, bool estimate)
        {
            if (item != null)
            {
                EfrsbDemandDS ds = new EfrsbDemandDS();
                EfrsbDemandDS.EfrsbDemandRow row = ds.EfrsbDemand.NewEfrsbDemandRow();
                row.id = Guid.NewGuid();
                row.manager_procedure_id = managerProcedureId;
                row.debtor_id = debtorId;
                row.item_id = item.Identifier;
                // Type 26 marks the estimate demand and 25 the need demand.
                row.message_type = estimate ? EstimateMessageType : NeedMessageType;
                row.message_arbitral_decree_type = NoDecreeType;
                row.Setmessage_numberNull();
                row.Setmessage_dateNull();
                row.Setmessage_efrsb_identityNull();
                SetDates(row, item, estimate);
                row.item_type = (short)6;
                ds.EfrsbDemand.AddEfrsbDemandRow(row);
                new EfrsbDemandDAO(DbConnectionManager.Connection).DoInsertCommand(ds, (IDbTransaction)null);
            }
        }

        public static void CopyDemandsForItem(
          EfrsbDemandDS source,
          Guid itemId)
        {
            // Each copy keeps all column values of its source except a new id and the given item
            // id, and all copies are inserted in one call; a null or empty source inserts nothing.
            if (source != null && source.EfrsbDemand.Any<EfrsbDemandDS.EfrsbDemandRow>())
            {
                EfrsbDemandDS ds = new EfrsbDemandDS();
                foreach (EfrsbDemandDS.EfrsbDemandRow sourceRow in source.EfrsbDemand)
                {
                    EfrsbDemandDS.EfrsbDemandRow copy = ds.EfrsbDemand.NewEfrsbDemandRow();
                    ((DataRow)copy).ItemArray = ((DataRow)sourceRow).ItemArray;
                    copy.id = Guid.NewGuid();
                    copy.item_id = itemId;
                    ds.EfrsbDemand.AddEfrsbDemandRow(copy);
                }
                new EfrsbDemandDAO(DbConnectionManager.Connection).DoInsertCommand(ds, (IDbTransaction)null);
            }
        }

        public static void CreateMissingDemands(Guid managerProcedureId, Guid debtorId, CreditorRegistryDataSet.CreditorRegistryRow item)
        {
            EfrsbDemandDS existing = new EfrsbDemandDAO(DbConnectionManager.Connection)
                .DoSelectCommandByManProcIditemIdAndItemType(managerProcedureId, item.Identifier, (short)6, (EfrsbDemandDS)null, (IDbTransaction)null);
            // Any existing demand for this procedure, item and type 6 stops creation, so the two
            // demands are created together or not at all.
            if (!existing.EfrsbDemand.Any<EfrsbDemandDS.EfrsbDemandRow>())
            {
                CreateDemand(managerProcedureId, debtorId, item, false);
                CreateDemand(managerProcedureId, debtorId, item, true);
            }
        }

        private static void SetDates(
          EfrsbDemandDS.EfrsbDemandRow row,
          CreditorRegistryDataSet.CreditorRegistryRow item,
          bool estimate)
        {
            // The estimate demand takes its need date from StartDate2 when Title is not null, and
            // the need demand takes CreatedDate when Column51 is not null; when the checked column
            // is null, both date fields stay unset.
            if (item == null)
                return;
            if (estimate)
            {
                if (item.IsTitleNull())
                    return;
                row.date_need_occurrence = item.StartDate2;
            }
            else
            {
                if (item.IsColumn51Null())
                    return;
                row.date_need_occurrence = item.CreatedDate;
            }
            // The estimated date is five days after the need date, as counted by PeriodCalendar
            // for the active folder.
            row.date_estimated = AddDays(row.date_need_occurrence, EstimateDays);
        }

        private static DateTime AddDays(DateTime date, int days)
        {
            PeriodCalendar calendar = new PeriodCalendar(AppConfig.Current().ActiveFolder());
            return calendar.AddDays2(date, days);
        }
    }
}
