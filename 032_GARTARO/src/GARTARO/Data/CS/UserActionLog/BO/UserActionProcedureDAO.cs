/*
 * Reads managed procedures with their debtor name, debtor INN and short procedure type, and counts
 * all procedures, using plain SQL over a connection supplied by the caller. GetProcedures runs a
 * left-joined query and maps each record through ReadRow, matching columns by name.
 */
using GARTARO.Data.CS.Documents.ExportExcel;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;


namespace GARTARO.Data.CS.UserActionLog.BO
{
    public class UserActionProcedureDAO
    {
        private readonly ILog logger = LogManager.GetLogger(typeof(UserActionProcedureDAO));
        /// <summary>
        /// Columns are matched by name, so their order doesn't matter and unknown columns are
        /// ignored. A null column is skipped and leaves its property at the default (Guid.Empty or
        /// a null string).
        /// </summary>
        private ProcedureInfoModel ReadRow(IDataRecord reader)
        {
            ProcedureInfoModel result = new ProcedureInfoModel();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                switch (reader.GetName(i))
                {
                    case "manproc_id":
                        result.ManProcId = reader.GetGuid(i);
                        break;
                    case "name":
                        result.DebtorName = reader.GetString(i);
                        break;
                    case "inn":
                        result.DebtorINN = reader.GetString(i);
                        break;
                    case "shortname":
                        result.ShortProcedureType = reader.GetString(i);
                        break;
                }
            }

            return result;
        }
        public List<ProcedureInfoModel> GetProcedures(IDbConnection conn)
        {
            List<ProcedureInfoModel> result = new List<ProcedureInfoModel>();
            // The LEFT JOINs keep every ManagerProcedure row even without a matching debtor or
            // procedure type. Those columns then come back as DBNull, so ReadRow leaves the
            // corresponding fields unset.
            const string EXPORT_PROCEDURES = "SELECT MP.manproc_id, D.name, D.inn, PL.shortname FROM (ManagerProcedure as MP LEFT JOIN Deptor as D ON MP.deptor_id = D.deptor_id) LEFT JOIN ProcedureList as PL ON MP.procedure_id = PL.procedure_id";
            using (IDbCommand command = conn.CreateCommand())
            {
                command.CommandText = EXPORT_PROCEDURES;
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        ProcedureInfoModel sro = ReadRow(reader);
                        result.Add(sro);
                    }
                }
            }

            return result;
        }
        public int GetProceduresCount(IDbConnection conn)
        {
            // Counts every procedure. The controller compares this total with the selection size
            // to tell whether all procedures are selected.
            const string SCRIPT = "SELECT COUNT(*) FROM ManagerProcedure";
            using (IDbCommand command = conn.CreateCommand())
            {
                command.CommandText = SCRIPT;
                object result = command.ExecuteScalar();
                // A null or DBNull result gives 0. A provider may return COUNT(*) as Int64, which
                // is narrowed to int.
                if (result == null || DBNull.Value.Equals(result))
                {
                    return 0;
                }
                else if (result is long lval)
                {
                    return (int)lval;
                }
                // Any other boxed type, such as decimal, makes this unboxing cast throw
                // InvalidCastException.
                return (int)result;
            }
        }
    }
}
