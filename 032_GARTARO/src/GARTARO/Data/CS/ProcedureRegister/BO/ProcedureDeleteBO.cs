/*
 * Removes the placeholder rows written by ProcedureCreateBO in one transaction, which is rolled
 * back if any delete fails.
 */
using System;
using System.Data;
using GARTARO.Data.CS.ProcedureRegister.DAO;
using GARTARO.Data.CS.ProcedureRegister.Model;

namespace GARTARO.Data.CS.ProcedureRegister.BO
{
  public sealed class ProcedureDeleteBO : ProcedureBaseBO
  {
    private readonly RegisterTempDAO _dao;
    public ProcedureDeleteBO(IDbConnection connection)
      : base(connection)
    {
      _dao = new RegisterTempDAO(connection);
    }

    /// <summary>
    /// The procedure row is deleted first because it refers to the debtor. The debtor row is kept
    /// when IsDebtorAlreadyExist is set, so a debtor that existed before is not removed.
    /// </summary>
    public void DeleteTempRecords(TempRecordsContainer container)
    {
      IDbTransaction trans = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
      try
      {
        DeleteProcedureRecord(trans, container);
        if (!container.IsDebtorAlreadyExist)
          DeleteDebtorRecord(trans, container);
        DeleteRelatedRecords(trans, container);
        trans.Commit();
      }
      catch (Exception ex)
      {
        if (trans != null)
          trans.Rollback();

        throw ex;
      }
    }

    internal void DeleteProcedureRecord(IDbTransaction trans, TempRecordsContainer container)
    {
      try
      {
        _dao.DeleteManagerProcedure(trans, container.ManProcId);
      }
      catch (Exception exc)
      {
        throw new Exception("Ошибка при удалении записи о процедуре", exc);
      }
    }

    internal void DeleteDebtorRecord(IDbTransaction trans, TempRecordsContainer container)
    {
      try
      {
        // The flag is checked again so that a direct call also leaves an existing debtor in place.
        if (!container.IsDebtorAlreadyExist)
          _dao.DeleteDebtor(trans, container.DebtorId);
      }
      catch (Exception exc)
      {
        throw new Exception("Ошибка при удалении записи о должнике", exc);
      }
    }

    internal void DeleteRelatedRecords(IDbTransaction trans, TempRecordsContainer container)
    {
    }
  }
}
