/*
 * Creates a placeholder debtor and a placeholder procedure linked to it, so registration has ids
 * to work with before the real data is entered. The constructor already queries the first contact
 * and, when managerId is empty, the first manager. CreateTempRecords then writes both rows in one
 * transaction and returns the container holding their ids.
 */
using System;
using GARTARO.Data.CS.ProcedureRegister.DAO;
using GARTARO.Data.CS.ProcedureRegister.Model;
using System.Data;

namespace GARTARO.Data.CS.ProcedureRegister.BO
{
  public sealed class ProcedureCreateBO
  {
    private TempRecordsContainer _tempContainer;
    private readonly IDbConnection _connection;
    private readonly RegisterTempDAO _dao;
    private Guid _contactId;

    public ProcedureCreateBO(IDbConnection connection, Guid managerId)
    {
      _connection = connection;
      _dao = new RegisterTempDAO(_connection);
      _tempContainer = new TempRecordsContainer();
      // This is read outside any transaction, and the same contact id is used for every procedure
      // this instance creates.
      _contactId = GetFirstContactId();
      _tempContainer.ManagerId = managerId;
      if(_tempContainer.ManagerId == Guid.Empty)
        _tempContainer.ManagerId = GetFirstManager();
    }

    public TempRecordsContainer CreateTempRecords()
    {
      // The debtor is inserted first because the procedure row is built from its id; both rows
      // commit or roll back together.
      IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
      try
      {
        _tempContainer.DebtorId = CreateTempDebtorRecord(transaction);
        _tempContainer.ManProcId = CreateTempManProcRecord(transaction, _tempContainer);
        transaction.Commit();
        return _tempContainer;
      }
      catch (Exception exc)
      {
        transaction.Rollback();
        throw exc;
      }
    }

    private Guid CreateTempDebtorRecord(IDbTransaction trans)
    {
      try
      {
        // Id is left empty here; the container stores whatever id CreateTempDebtor returns.
        var debtor = new TempDebtor()
        {
          FullName = "Временная запись о должнике",
          Name = "Вр. запись должнике",
          Inn = "000000000",
          Id = Guid.Empty,
          ManagerType = 1
        };
        return _dao.CreateTempDebtor(trans, debtor);
      }
      catch (Exception exc)
      {
        throw exc;
      }
    }

    private Guid CreateTempManProcRecord(IDbTransaction trans, TempRecordsContainer tempContainer)
    {
      try
      {
        var manProc = new TempManagerProcedure(tempContainer.DebtorId, tempContainer.ManagerId);
        manProc.ContactId = _contactId;
        return _dao.InsertManagerProcedure(trans, manProc);
      }
      catch (Exception exc)
      {
        throw new Exception("Произошла ошибка при создании временной записи о процедуре", exc);
      }
    }

    private Guid GetFirstContactId()
    {
      try
      {
        return _dao.GetFirstContactId();
      }
      catch (Exception exc)
      {
        throw new Exception("Произошла ошибка при получении первой записи в таблице контрагентов", exc);
      }
    }

    private Guid GetFirstManager()
    {
      try
      {
        return _dao.GetFirstManager();
      }
      catch (Exception exc)
      {
        throw new Exception("Произошла ошибка при получении первой записи в таблице управляющих", exc);
      }
    }
  }
}
