using System.Data;
using log4net;

namespace OBVEVO.DBUpdate.DebtorDebt
{
    /// <summary>
    /// Update step 3.240 to 3.250 of the debtors' receivables: the flag that prints a debt in the
    /// reports (in_report), new in 3.250, is set for every debt entered before it, so the reports
    /// keep listing them.
    /// </summary>
    public class DeptorsDebt3240To3250
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DeptorsDebt3240To3250));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update debtors debt {0}", "3.240 -- 3.250");
            int count = StepCommands.Execute(connection, updateTrans,
                "UPDATE DeptorsDebt SET in_report = @in_report WHERE in_report IS NULL", "@in_report", true);
            log.InfoFormat("Дебиторская задолженность включена в отчёты: {0}", count);
        }
    }
}
