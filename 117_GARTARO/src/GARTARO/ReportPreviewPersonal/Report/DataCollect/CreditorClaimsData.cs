/*
 * Collects the creditor-claims registry section of the report. Collect loads the registry queue
 * table for the report date into the static queue field and resets the static q_number counter
 * before calling GetCreditorDemands. Both fields are static, so every call on the class shares and
 * overwrites them.
 */
using System;
using System.Collections.Generic;

using OBVEVO.Data;
using OBVEVO.Common;

using GARTARO.PersonalProperty.Core.Interfaces;
using GARTARO.ReportPreviewPersonal.Report.Models;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    public partial class CreditorClaimsData
    {
        private static List<QueueItem> queue;
        private static int q_number = 0;
        
        public static СведенияОРеестреТребованийКредиторов Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
        {
            queue = GetQueue(manProcRow, dateReport);
            q_number = 0;
            return new СведенияОРеестреТребованийКредиторов()
            {
                Список_требований_кредиторов = GetCreditorDemands(manProcRow, isThousand)
            };
        }

        /// <summary>
        /// Builds registry arguments from the row's manager, procedure and debtor ids plus the
        /// global registry settings, then fetches the queue table for the report date.
        /// </summary>
        private static List<QueueItem> GetQueue(ManagerProcedureDS.ManagerProcedureRow managerProcedureRow, DateTime reportDate)
        {
            RegistryTotalsArgs args = new RegistryTotalsArgs(managerProcedureRow.manager_id, managerProcedureRow.procedure_id, managerProcedureRow.deptor_id);
            args.RegistryOff = OBVEVO.Common.Settings.Instance.ARegistryOff;
            args.InitAdvancedQueue(OBVEVO.Common.Settings.Instance.AdvancedQueue1, OBVEVO.Common.Settings.Instance.AdvancedQueue2,
                OBVEVO.Common.Settings.Instance.AdvancedQueue3, OBVEVO.Common.Settings.Instance.AdvancedQueue4);
            return RegistryFacade.GetQueueTable(args, reportDate, false, managerProcedureRow.deptor_id, true);
        }

        /// <summary>
        /// In thousands mode, 1234567 gives "1,234.567"; otherwise it gives "1,234,567.00".
        /// Separators follow the current culture.
        /// </summary>
        private static string GetCheck(double iNumber, bool iIsThousand)
        {
            string str = string.Empty;
            if (iIsThousand)
            {
                str = string.Format("{0:#,0.000}", (iNumber / 1000));
            }
            else
            {
                str = string.Format("{0:#,0.00}", iNumber);
            }

            return str;
        }

        /// <summary>
        /// An object whose exact type is QueueItem resets the counter and yields "0"; any other
        /// object increments it. A QueueItem followed by two other rows therefore gives 0, 1, 2.
        /// </summary>
        private static string GetQueueNum(object iQueueItem)
        {
            if (iQueueItem.GetType() == typeof(QueueItem))
            {
                q_number = 0;
            }
            else
            {
                q_number++;
            }

            return q_number.ToString();
        }

        /// <summary>
        /// A null or empty list gives an empty string. Otherwise each date is written in short
        /// format followed by a space.
        /// </summary>
        private static string GetDateContract(List<DateTime> iDates)
        {
            string dt = string.Empty;

            if (iDates != null)
            {
                for (int i = 0; i < iDates.Count; i++)
                {
                    dt += iDates[i].ToShortDateString() + " ";
                }
            }

            return dt;
        }
    }
}
