/*
 * Copies manager–debtor pairs from ManagerProcedure into ManagerDeptor, but only for debtors that
 * have no ManagerDeptor row yet. The copy is a single INSERT … SELECT. Update gets the command
 * from CopyFromManagerProcedure, attaches the caller's transaction, runs it and logs before and
 * after.
 */
#region Usings

using System.Data;
using System.Text;
using log4net;
using OBVEVO.Data;

#endregion

namespace OBVEVO.DBUpdate.ManagerDeptorUpdate
{
    public class ManagerDeptorUpdate3240__3250
    {
        private static ILog log = LogManager.GetLogger(typeof(ManagerDeptorUpdate3240__3250));

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            log.Info("Начало обновления связки Управляющий-должник, версии 3.240 -- 3.250.");

            using (IDbCommand copyCommand = CopyFromManagerProcedure(conn))
            {
                copyCommand.Transaction = updateTrans;
                copyCommand.ExecuteNonQuery();
            }

            log.Info("Завершение обновления связки Управляющий-должник, версии 3.240 -- 3.250.");
        }
        /// <summary>
        /// The command is returned without a transaction, so the caller must set one before it
        /// executes, as Update does.
        /// </summary>
        private IDbCommand CopyFromManagerProcedure(IDbConnection conn)
        {
            StringBuilder query = new StringBuilder();
            query.Append("INSERT INTO ManagerDeptor (manager_id, deptor_id) ");
            query.Append("SELECT MP.manager_id, MP.deptor_id FROM ManagerProcedure MP ");
            // The LEFT JOIN with the IS NULL filter skips every debtor already present in
            // ManagerDeptor, so a rerun adds nothing for them. GROUP BY folds repeated procedure
            // rows for the same pair into one, but a debtor with two different managers still
            // yields two rows.
            query.Append("LEFT JOIN ManagerDeptor MD ");
            query.Append("ON MD.deptor_id = MP.deptor_id ");
            query.Append("WHERE MD.deptor_id IS NULL ");
            query.Append("GROUP BY MP.deptor_id, MP.manager_id");
            
            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = query.ToString();
            return cmd;
        }
    }
}
