/*
 * Lists the statement ids of a manager procedure and clones one acap_statement row under a new id
 * and a new manproc_id. The clone INSERT ... SELECT is generated once per DAO instance from the
 * table's current column list, so columns added to the table are copied with no code change. A
 * failure in either step is rethrown as ApplicationException with the original as inner exception.
 */
using GARTARO.DBHelpers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.MoveProcedure.AllProcedureTypes.DAO
{
  class ACAPStatementDAO
  {
    /// <summary>
    /// Cached INSERT ... SELECT text, built on the first copy and reused by later calls on the same
    /// instance.
    /// </summary>
    private string _copyAcapStatementsToNewProcedureSQL;

    public IEnumerable<Guid> GetIdStatementByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
    {
      string sql = @"
SELECT id_statement FROM acap_statement
WHERE manproc_id = @manproc_id";
      try
      {
        // The ids are fully collected and the reader disposed before returning, so the caller can
        // run insert commands on the same connection while looping, and copies made meanwhile are
        // not picked up.
        List<Guid> ids = new List<Guid>();
        using (IDbCommand cmd = conn.CreateCommand())
        {
          cmd.CommandText = sql;
          cmd.Transaction = tr;
          DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manProcId);
          using (IDataReader reader = cmd.ExecuteReader())
          {
            while (reader.Read())
            {
              ids.Add(reader.GetGuid(0));
            }
          }
        }
        return ids;
      }
      catch (Exception ex)
      {
        throw new ApplicationException(
          "Произошла ошибка при получении идентификаторов заявлений кредиторов по процедуре" +
          " для перевода процедуры.", ex);
      }
    }

    public void CopyToAnotherProcedure(Guid oldIdStatement, Guid newManProcId, IDbConnection conn, IDbTransaction tr = null)
    {
      try
      {
        if (string.IsNullOrEmpty(_copyAcapStatementsToNewProcedureSQL))
        {
          CreateCopyAcapStatementsToNewProcedureSQL(conn);
        }
        using (IDbCommand cmd = conn.CreateCommand())
        {
          cmd.CommandText = _copyAcapStatementsToNewProcedureSQL;
          cmd.Transaction = tr;
          // Each call draws a fresh Guid, so copying the same statement twice yields two distinct
          // rows.
          DBCommandsHelper.AddParameterWithValue(cmd, "@new_id_statement", DbType.Guid, Guid.NewGuid());
          DBCommandsHelper.AddParameterWithValue(cmd, "@new_manproc_id", DbType.Guid, newManProcId);
          DBCommandsHelper.AddParameterWithValue(cmd, "@old_id_statement", DbType.Guid, oldIdStatement);
          cmd.ExecuteNonQuery();
        }
      }
      catch (Exception ex)
      {
        throw new ApplicationException(
          "Произошла ошибка при копировании заявлений кредитора.", ex);
      }
    }

    private void CreateCopyAcapStatementsToNewProcedureSQL(IDbConnection conn)
    {
      var acapStatementColumns = DBCommandsHelper
        .GetTableColumns(conn, "acap_statement")
        .Select(c => c.ColumnName)
        .Where(c => c != "manproc_id" && c != "id_statement")
        .Select(c => c)
        .OrderBy(c => c);
      // One joined string fills both the INSERT and SELECT column lists, so their order always
      // matches; the two key columns are left out because they get new values.
      string columnsClaim = string.Join(",\r\n  ", acapStatementColumns);
      string sql = @"
INSERT INTO acap_statement (
  id_statement,
  manproc_id,
" + columnsClaim + @"
)
SELECT
  @new_id_statement AS id_statement,
  @new_manproc_id AS manproc_id,
" + columnsClaim + @"
FROM acap_statement
WHERE id_statement = @old_id_statement
";
      _copyAcapStatementsToNewProcedureSQL = sql;
    }
  }
}
