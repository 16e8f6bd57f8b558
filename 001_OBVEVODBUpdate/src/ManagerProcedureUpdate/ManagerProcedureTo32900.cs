using System;
using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.ManagerProcedureUpdate
{
    /// <summary>
    /// Update step to 3.290 of the procedures: the court act that opened a procedure
    /// (open_proc_court_doc_id), new in 3.290, is set for the procedures entered before it, to the
    /// procedure's court act published on the day the manager was assigned; that is the act the
    /// program looks up by date when a procedure has none linked. Procedures without such an act
    /// keep none.
    /// </summary>
    public class ManagerProcedureTo32900
    {
        private readonly ILog log = LogManager.GetLogger(typeof(ManagerProcedureTo32900));
        private readonly IDbConnection _connection;
        private readonly IDbTransaction _updateTrans;

        public ManagerProcedureTo32900(IDbConnection connection, IDbTransaction updateTrans)
        {
            _connection = connection;
            _updateTrans = updateTrans;
        }

        public void Update()
        {
            log.InfoFormat("Start update manager procedures {0}", "3.280 -- 3.290");
            DataTable procedures = StepCommands.Select(_connection, _updateTrans,
                "SELECT manproc_id, assigned_manager_date FROM ManagerProcedure WHERE open_proc_court_doc_id IS NULL AND assigned_manager_date IS NOT NULL");
            foreach (DataRow procedure in procedures.Rows)
            {
                DateTime day = ((DateTime)procedure["assigned_manager_date"]).Date;
                DataTable acts = StepCommands.Select(_connection, _updateTrans,
                    "SELECT id FROM CourtDocuments WHERE manproc_id = @manproc_id AND publish_date >= @day AND publish_date < @next ORDER BY publish_date",
                    "@manproc_id", procedure["manproc_id"], "@day", day, "@next", day.AddDays(1));
                if (acts.Rows.Count > 0)
                    StepCommands.Execute(_connection, _updateTrans,
                        "UPDATE ManagerProcedure SET open_proc_court_doc_id = @doc_id WHERE manproc_id = @manproc_id",
                        "@doc_id", acts.Rows[0]["id"], "@manproc_id", procedure["manproc_id"]);
            }
        }
    }
}
