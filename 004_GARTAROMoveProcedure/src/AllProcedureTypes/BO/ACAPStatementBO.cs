/*
 * Copies each acap_statement row of one manager procedure to another: ids are read first, then one
 * DAO instance inserts a copy per id.
 */
using System;
using System.Data;

namespace GARTARO.MoveProcedure.AllProcedureTypes.BO
{
  public class ACAPStatementBO
  {
    public static void CopyToAnotherProcedure(Guid oldManProcId, Guid newManProcId, IDbConnection conn, IDbTransaction tr = null)
    {
      var dao = new DAO.ACAPStatementDAO();
      var ids = dao.GetIdStatementByManProcId(oldManProcId, conn, tr);
      foreach (var id in ids)
      {
        dao.CopyToAnotherProcedure(id, newManProcId, conn, tr);
      }
    }
  }
}
