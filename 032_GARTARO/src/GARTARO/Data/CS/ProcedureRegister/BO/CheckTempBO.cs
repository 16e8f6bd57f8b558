/*
 * Checks whether a debtor is already in the database by name and INN. Any data error is wrapped in
 * a new exception with a Russian message, with the original kept as the inner exception.
 */
using System;
using System.Data;
using GARTARO.Data.CS.ProcedureRegister.DAO;

using OBVEVO.Domain.Debtor;

namespace GARTARO.Data.CS.ProcedureRegister.BO
{
  public sealed class CheckTempBO : ProcedureBaseBO
  {
    private readonly RegisterTempDAO _dao;
    public CheckTempBO(IDbConnection connection)
      : base(connection)
    {
      _dao = new RegisterTempDAO(connection);
    }

    public Guid GetDebtorByNameByInn(string name, string inn)
    {
      try
      {
        return _dao.GetDebtorIdByInnAndName(name, inn);
      }
      catch (Exception exc)
      {
        throw new Exception("Ошибка при получении должника из БД", exc);
      }
    }

    /// <summary>
    /// A match on either the full name or the short name with the same INN counts as an existing
    /// debtor.
    /// </summary>
    public bool CheckDebtorAlreadyExist(string fullName, string shortName, string inn)
    {
      try
      {
        var debtorExist = _dao.CountDebtorsByInnAndName(fullName, inn);
        var debtorExistShorName = _dao.CountDebtorsByInnAndName(shortName, inn);

        if (debtorExist == 0 && debtorExistShorName == 0)
          return false;
        return true;
      }
      catch (Exception exc)
      {
        throw new Exception("Ошибка при проверке наличия должника в БД", exc);
      }
    }
  }
}
