/*
 * Rebuilds Deptor.inn as a nullable 50-character column, and does so only when the database
 * version is exactly 3.99.0. The rebuild goes through a temporary column: add new_inn, copy inn
 * into it, drop inn, re-add inn as nullable, copy the values back, then drop new_inn. For any
 * other version nothing changes, and the method still returns true.
 */
using System;
using System.Data;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorUpdate
{
  /// <summary>
  /// Обновление должника
  /// </summary>
  public sealed class DebtorUpdate
  {
    #region Private fields
    private readonly ILog log = LogManager.GetLogger(typeof (DebtorUpdate));
    #endregion

    /// <summary>
    /// Снятие признака require для колонки debtor.inn
    /// </summary>
    /// <param name="versionDB">Версия БД</param>
    /// <param name="connection">Соединение с БД</param>
    public bool MakeDebtorINNOptionalColumn(Version versionDB, IDbConnection connection)
    {
      this.log.InfoFormat("Снять признак require для колонки debtor.inn");
      // Only 3.99.0 takes this branch; for any other version the success message is still logged
      // and true returned.
      if (versionDB.Major == 3 && versionDB.Minor == 99 && versionDB.Build == 0)
      {
        try
        {
          // MS Access receives Text(50), other providers varchar(50).
          var typeName = DB.GetConnectionType(connection) == DB.DBConnectionType.MSAccess ? "Text" : "varchar";

          // These steps must run in this order: copy into new_inn before inn is dropped, and copy
          // back before new_inn is dropped, or the stored values are lost.
          var command = connection.CreateCommand();
          command.CommandText = String.Format("ALTER TABLE Deptor ADD COLUMN new_inn {0}(50) NULL", typeName);
          command.ExecuteNonQuery();

          command = connection.CreateCommand();
          command.CommandText = "UPDATE Deptor SET new_inn = inn";
          command.ExecuteNonQuery();

          command = connection.CreateCommand();
          command.CommandText = "ALTER TABLE Deptor DROP COLUMN inn";
          command.ExecuteNonQuery();

          command = connection.CreateCommand();
          // The re-added inn column is declared NULL, which is what drops the required flag; the
          // type name chosen above keeps MS Access and other providers in step.
          command.CommandText = String.Format("ALTER TABLE Deptor ADD COLUMN inn {0}(50) NULL", typeName);
          command.ExecuteNonQuery();

          command = connection.CreateCommand();
          command.CommandText = "UPDATE Deptor SET inn = new_inn";
          command.ExecuteNonQuery();

          command = connection.CreateCommand();
          command.CommandText = "ALTER TABLE Deptor DROP COLUMN new_inn";
          command.ExecuteNonQuery();
        }
        catch (Exception ex)
        {
          // A failure partway through can leave new_inn present or inn missing; the error is
          // logged and rethrown as BOException.
          this.log.InfoFormat("При снятии признака require для колонки debtor.inn произошла ошибка");
          throw new BOException("При снятии признака require для колонки debtor.inn произошла ошибка", ex);
        }
      }
      this.log.InfoFormat("Признак require для колонки debtor.inn снят");
      return true;
    }
  }
}
