using System;
using System.Data;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorDebt
{
    /// <summary>
    /// Update step to 3.230 of the debtors' receivables: a debt without a region (region_code)
    /// gets the region of the procedure's debtor, as a new debt gets it when it is entered (the
    /// debtor's region code, else the code of its region name).
    /// </summary>
    public class DeptorsDebtTo32300
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DeptorsDebtTo32300));
        private readonly IDbConnection _connection;
        private readonly IDbTransaction _updateTrans;

        public DeptorsDebtTo32300(IDbConnection connection, IDbTransaction updateTrans)
        {
            _connection = connection;
            _updateTrans = updateTrans;
        }

        public void Update()
        {
            log.InfoFormat("Start update debtors debt regions {0}", "3.220 -- 3.230");
            try
            {
                DataTable debts = StepCommands.Select(_connection, _updateTrans,
                    "SELECT DD.ID, D.id_region, D.region1 FROM (DeptorsDebt AS DD INNER JOIN ManagerProcedure AS MP ON MP.manproc_id = DD.manproc_id) " +
                    "INNER JOIN Deptor AS D ON D.deptor_id = MP.deptor_id WHERE DD.region_code IS NULL");
                foreach (DataRow debt in debts.Rows)
                {
                    short? code = DebtorRegion.Code(debt);
                    if (code.HasValue)
                        StepCommands.Execute(_connection, _updateTrans, "UPDATE DeptorsDebt SET region_code = @region_code WHERE ID = @ID",
                            "@region_code", code.Value, "@ID", debt["ID"]);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при заполнении региона дебиторской задолженности до версии 3.23", ex);
            }
        }
    }

    /// <summary>The region code of a debtor row (id_region, region1), or none.</summary>
    internal static class DebtorRegion
    {
        public static short? Code(DataRow debtor)
        {
            if (!debtor.IsNull("id_region"))
                return Convert.ToInt16(debtor["id_region"]);
            string code = debtor.IsNull("region1") ? string.Empty : RegionAddressHelper.CodeByRegion(debtor["region1"].ToString());
            return code == string.Empty ? (short?)null : short.Parse(code);
        }
    }
}
