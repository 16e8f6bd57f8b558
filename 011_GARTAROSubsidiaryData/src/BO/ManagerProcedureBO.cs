/*
 * Gives read access to data of the procedure fixed at construction: the debtor's OGRN, the
 * managing person, and a check of the procedure type. Each call is delegated to its own DAO, and
 * all the DAOs share the connection passed in.
 */
using System;
using GARTARO.Subsidiary.Data.DAO;
using GARTARO.Subsidiary.Data.Datasets;
using OBVEVO.Domain;

namespace GARTARO.Subsidiary.Data.BO
{
  /// <summary>
  /// Бизнес-объект для работы с процедурой УД
  /// </summary>
  public class ManagerProcedureBO
  {
    private readonly DeptorDAO _debtorDao;
    private readonly ManagerDAO _managerDao;
    private readonly ManagerProcedureDAO _managerProcedureDao;
    private readonly Guid _manprocId;

    public ManagerProcedureBO(System.Data.IDbConnection conn, Guid manprocId)
    {
      _debtorDao = new DeptorDAO(conn);
      _managerDao = new ManagerDAO(conn);
      _managerProcedureDao = new ManagerProcedureDAO(conn);
      _manprocId = manprocId;
    }

    public string GetDebtorOgrn()
    {
      return _debtorDao.GetDebtorOgrn(_manprocId);
    }

    /// <summary>
    /// Maps the first manager row for the procedure, or returns null when there is none.
    /// </summary>
    public ManagerInfo GetManagerInfo()
    {
      var ds = _managerDao.GetManagerInfoByManagerProcedure(_manprocId);
      if (ds.Manager.Count > 0)
      {
        return GetManagerInfoFromDSRow(ds.Manager[0]);
      }
      return null;
    }

    /// <summary>
    /// Проверка, что производство относится к процедуре ВУ
    /// </summary>
    /// <returns></returns>
    public bool IsProcedureVU()
    {
      return _managerProcedureDao.IsProcedureVU(_manprocId);
    }

    /// <summary>
    /// Copies only last, first and middle names and INN; every other ManagerInfo property keeps its
    /// default.
    /// </summary>
    private ManagerInfo GetManagerInfoFromDSRow(ManagerDS.ManagerRow row)
    {
      return new ManagerInfo
        {
          Lastname = row.lastname,
          Firstname = row.firstname,
          Middlename = row.middlename,
          Inn = row.inn
        };
    }
  }
}
