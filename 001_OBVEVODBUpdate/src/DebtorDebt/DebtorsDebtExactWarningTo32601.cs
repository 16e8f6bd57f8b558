using System.Collections.Generic;
using System.Data;
using System.Linq;
using log4net;

namespace OBVEVO.DBUpdate.DebtorDebt
{
    /// <summary>
    /// Check of release 3.260.1, which changes nothing: the procedures that have a receivable
    /// whose sum recovered under a writ (ExactSumm) and recovered sum (sum_exacted) are both set
    /// and differ, so that the manager checks them. A procedure is named as its debtor with the
    /// procedure's short name in brackets, once, in the debtors' order.
    /// </summary>
    public class DebtorsDebtExactWarningTo32601
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorsDebtExactWarningTo32601));

        public IEnumerable<string> GetWarningManagerProcedureNames(IDbConnection connection, IDbTransaction transaction)
        {
            log.InfoFormat("Start check debtors debt exact sums {0}", "3.260.1");
            DataTable rows = StepCommands.Select(connection, transaction,
                "SELECT D.name, P.shortname FROM ((DeptorsDebt AS DD INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = DD.manproc_id) " +
                "INNER JOIN Deptor AS D ON D.deptor_id = MP.deptor_id) LEFT JOIN ProcedureList AS P ON P.procedure_id = MP.procedure_id " +
                "WHERE DD.ExactSumm <> 0 AND DD.sum_exacted <> 0 AND DD.ExactSumm <> DD.sum_exacted ORDER BY D.name");
            return rows.Rows.Cast<DataRow>()
                .Select(r => r.IsNull("shortname") ? r["name"].ToString() : string.Format("{0} ({1})", r["name"], r["shortname"]))
                .Distinct().ToList();
        }
    }
}
