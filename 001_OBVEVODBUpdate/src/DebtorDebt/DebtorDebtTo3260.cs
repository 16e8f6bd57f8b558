using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.DebtorDebt
{
    /// <summary>
    /// Update step to 3.260 of the debtors' receivables: the sum recovered under a writ, which
    /// the debt kept in ExactSumm, becomes its recovered sum (sum_exacted) where that is still
    /// empty or zero. A debt that has both sums, and they differ, is left for the manager: the
    /// step to 3.260.1 (DebtorsDebtExactWarningTo32601) names its procedure.
    /// </summary>
    public class DebtorDebtTo3260
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtTo3260));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update debtors debt {0}", "3.250 -- 3.260");
            int count = StepCommands.Execute(connection, updateTrans,
                "UPDATE DeptorsDebt SET sum_exacted = ExactSumm WHERE ExactSumm <> 0 AND (sum_exacted IS NULL OR sum_exacted = 0)");
            log.InfoFormat("Суммы взыскания перенесены: {0}", count);
        }
    }
}
