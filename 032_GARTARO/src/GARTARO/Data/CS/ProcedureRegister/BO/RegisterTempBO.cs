/*
 * Rebuilds a CourtProcedureInfo from the ids held in a TempRecordsContainer. It loads the debtor
 * and the procedure separately, then attaches the debtor to the procedure info. Neither read is
 * given a transaction.
 */
using System;
using System.Data;

using GARTARO.Data.CS.ProcedureRegister.DAO;
using GARTARO.Data.CS.ProcedureRegister.Model;

using OBVEVO.Domain.Procedures;

namespace GARTARO.Data.CS.ProcedureRegister.BO
{
  public class RegisterTempBO : ProcedureBaseBO
  {
    private readonly RegisterTempDAO _dao;

    public RegisterTempBO(IDbConnection connection)
      : base(connection)
    {
      _dao = new RegisterTempDAO(connection);
    }

    public CourtProcedureInfo GetProcedureInfo(TempRecordsContainer tempContainer)
    {
      try
      {
        var debtor = _dao.GetDebtorData(tempContainer.DebtorId);
        var procedureInfo = _dao.GetProcedureInfo(tempContainer.ManProcId);
        procedureInfo.Debtor = debtor;
        return procedureInfo;
      }
      catch (Exception exc)
      {
        throw exc;
      }
    }
  }
}
