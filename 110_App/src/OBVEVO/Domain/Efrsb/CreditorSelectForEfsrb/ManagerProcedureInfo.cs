/*
 * Loads manager procedures from a database reader as an id plus the debtor and procedure names,
 * and combines the two names into a label for selection lists. GetItems reads every remaining row,
 * and Parsetem maps the current row's columns by name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Информация о процедуре
    /// </summary>
    public class ManagerProcedureInfo
    {
        public Guid ManProcId { get; set; }
        public string DebtorName { get; set; }
        public string ProcedureShortName { get; set; }
        /// <summary>
        /// Null parts concatenate as empty text: DebtorName "Alpha" and ProcedureShortName "OBS"
        /// give "Alpha, OBS", while a missing procedure name gives "Alpha, ".
        /// </summary>
        public string DisplayName 
            => DebtorName + ", " + ProcedureShortName;
        
        public static List<ManagerProcedureInfo> GetItems(IDataReader reader)
        {
            List<ManagerProcedureInfo> items = new List<ManagerProcedureInfo>();
            while (reader.Read())
            {
                items.Add(Parsetem(reader));
            }
            return items;
        }

        /// <summary>
        ///     Парсинг из БД 
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static ManagerProcedureInfo Parsetem(IDataReader reader)
        {
            ManagerProcedureInfo row = new ManagerProcedureInfo();
            // NULL and unlisted columns are skipped, so when a column is absent ManProcId stays
            // Guid.Empty and the names stay null.
            for (int index = 0; index < reader.FieldCount; index++)
            {
                if (reader.IsDBNull(index))
                    continue;

                string name = reader.GetName(index);
                switch (name)
                {
                    case "mp_manproc_id":
                        row.ManProcId = reader.GetGuid(index);
                        break;
                    case "d_name":
                        row.DebtorName = reader.GetString(index);
                        break;
                    case "pl_shortname":
                        row.ProcedureShortName = reader.GetString(index);
                        break;
                }
            }
            return row;
        }
    }
}
