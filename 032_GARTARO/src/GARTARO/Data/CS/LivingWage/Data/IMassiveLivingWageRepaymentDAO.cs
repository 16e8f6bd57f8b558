using System;
using OBVEVO.Data;

namespace GARTARO.Data.CS.LivingWage.Data
{
    /// <summary>
    /// The debtors still lacking a living-wage repayment, page by page, for the mass repayment window;
    /// MassiveLivingWageRepaymentDAOFactory.Create picks the database's implementation.
    /// </summary>
    public interface IMassiveLivingWageRepaymentDAO
    {
        DeptorDS GetDebtorsWithoutLivingWageRepayments(int limit, int page, string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd);
        int GetResultCount(string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd);
        void ClearCache();
    }
}
