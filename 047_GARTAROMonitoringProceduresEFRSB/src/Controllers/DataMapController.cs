/*
 * Turns rows from an open IDataReader into TabItemInfo models or Guid lists. GetTabItem and
 * GetTabItems advance the reader with Read and hand each row to ParseTabItem, which maps columns
 * by name onto the model's nested parts, while GetListIds reads Guids directly. None of the
 * methods open, close or rewind the reader, so the caller owns it and each reader can be consumed
 * only once.
 */
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers
{
    /// <summary>
    /// Контроллер маппинга данных базы данных
    /// </summary>
    internal class DataMapController
    {
        /// <summary>
        /// Получить данные одной строки
        /// </summary>
        /// <param name="reader">Объект SqlReader</param>
        /// <returns></returns>
        public static TabItemInfo GetTabItem(IDataReader reader)
        {
            // Starts as null, so an empty result set returns null; when several rows come back
            // each one is parsed in turn and the last row wins.
            TabItemInfo result = null;
            while (reader.Read())
                result = ParseTabItem(reader);
            return result;
        }

        /// <summary>
        /// Получить список данных документов
        /// </summary>
        /// <param name="reader">Объект SqlReader</param>
        /// <returns></returns>
        public static List<TabItemInfo> GetTabItems(IDataReader reader)
        {
            // An empty result set yields an empty list rather than null; rows are added in the
            // order the reader returns them.
            List<TabItemInfo> result = new List<TabItemInfo>();
            while (reader.Read())
                result.Add(ParseTabItem(reader));

            return result;
        }

        /// <summary>
        /// Collects every non-null column of every row as a Guid, row by row and in column order,
        /// so a query returning two Guid columns per row gives two entries per row.
        /// </summary>
        public static List<Guid> GetListIds(IDataReader reader)
        {
            List<Guid> result = new List<Guid>();

            while (reader.Read())
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    if (reader.IsDBNull(i))
                        continue;
                    result.Add(reader.GetGuid(i));
                }

            return result;
        }

        /// <summary>
        /// Разбор строкового представления модели
        /// </summary>
        /// <param name="reader">Объект DataReader</param>
        /// <returns></returns>
        public static TabItemInfo ParseTabItem(IDataReader reader)
        {
            // Columns are matched by name rather than position, so the SELECT list may come in any
            // order; column names without a case below are ignored.
            TabItemInfo dataInfo = new TabItemInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // A NULL column is skipped, leaving that property at whatever value the new
                // TabItemInfo gave it, instead of calling a typed getter on a DBNull value.
                if (reader.IsDBNull(i))
                    continue;

                // Prefixes route values into the model's parts: mp_, d_ and p_ go to
                // ManagerProcedure, m_ to Manager, and ed_ to PublicationDemand; for example a row
                // with d_inn set fills ManagerProcedure.DebtorINN.
                switch (reader.GetName(i))
                {
                    case "mp_manproc_id":
                        dataInfo.ManagerProcedure.ManProcId = reader.GetGuid(i);
                        break;
                    case "mp_procedure_start":
                        dataInfo.ManagerProcedure.ProcedureStartDate = reader.GetDateTime(i);
                        break;
                    case "mp_proc_start_resolute":
                        dataInfo.ManagerProcedure.ProcedureStartResoluteDate = reader.GetDateTime(i);
                        break;
                    case "mp_assigned_manager_date":
                        dataInfo.ManagerProcedure.AssignedManagerDate = reader.GetDateTime(i);
                        break;
                    case "mp_assigned_manager_resolute":
                        dataInfo.ManagerProcedure.AssignedManagerResoluteDate = reader.GetDateTime(i);
                        break;
                    case "m_lastname":
                        dataInfo.Manager.LastName = reader.GetString(i);
                        break;
                    case "m_firstname":
                        dataInfo.Manager.FirstName = reader.GetString(i);
                        break;
                    case "m_middlename":
                        dataInfo.Manager.MiddleName = reader.GetString(i);
                        break;
                    case "d_deptor_id":
                        dataInfo.ManagerProcedure.DebtorId = reader.GetGuid(i);
                        break;
                    case "d_name":
                        dataInfo.ManagerProcedure.DebtorName = reader.GetString(i);
                        break;
                    case "d_inn":
                        dataInfo.ManagerProcedure.DebtorINN = reader.GetString(i);
                        break;
                    case "p_procedure_id":
                        dataInfo.ManagerProcedure.ProcedureId = reader.GetGuid(i);
                        break;
                    case "p_shortname":
                        dataInfo.ManagerProcedure.ProcedureShortName = reader.GetString(i);
                        break;
                    case "ed_id":
                        dataInfo.PublicationDemand.Id = reader.GetGuid(i);
                        break;
                    case "ed_message_number":
                        dataInfo.PublicationDemand.MessageNumber = reader.GetString(i);
                        break;
                    case "ed_message_date":
                        dataInfo.PublicationDemand.MessageDate = reader.GetDateTime(i);
                        break;
                    // This column is read with GetGuid and stored as a Guid in MessageGuidText.
                    case "ed_message_efrsb_identity":
                        dataInfo.PublicationDemand.MessageGuidText = reader.GetGuid(i);
                        break;
                }
            }
            return dataInfo;
        }
    }
}
