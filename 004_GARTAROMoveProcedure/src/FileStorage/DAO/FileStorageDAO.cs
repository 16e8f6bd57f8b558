/*
 * Reads from the database what FileStorageBO needs for folder names: a manager's saved folder, the
 * manager's full name, the debtor name, the procedure short name and the closed flag. Most lookups
 * come in pairs, one keyed by manproc_id through a join on ManagerProcedure and one keyed by the
 * entity's own id through DBCommandsHelper.GetByIdCommand. Each builds a fresh command on the
 * shared connection and attaches the caller's transaction, so reads see uncommitted changes made
 * within it.
 */
using System;
using GARTARO.DBHelpers;
using System.Data;
using System.Linq;
using System.Text;

namespace GARTARO.MoveProcedure.FileStorage.DAO
{
  class FileStorageDAO
  {
    /// <summary>
    /// The connection comes from FileStorageBO; every command here is created on it.
    /// </summary>
    private IDbConnection _conn;

    public FileStorageDAO(IDbConnection conn)
    {
      _conn = conn;
    }

    public string GetSavedManagerFolderByManagerId(Guid managerId, IDbTransaction tr = null)
    {
      // The command from GetByIdCommand is handed on and disposed in GetSavedManagerFolder.
      var selectFilestorageCommand =
        DBCommandsHelper.GetByIdCommand(_conn, "Manager", new string[] { "filestorage" }, "manager_id", managerId);
      return GetSavedManagerFolder(selectFilestorageCommand, tr);
    }

    public string GetSavedManagerFolderByManprocId(Guid manprocId, IDbTransaction tr = null)
    {
      var sql = new StringBuilder();
      sql.Append("SELECT M.filestorage FROM ManagerProcedure MP ");
      sql.Append("INNER JOIN Manager M ");
      sql.Append("ON M.manager_id = MP.manager_id ");
      sql.Append("WHERE MP.manproc_id = @manproc_id");
      var selectFilestorageCommand = _conn.CreateCommand();
      selectFilestorageCommand.CommandText = sql.ToString();
      DBCommandsHelper.AddParameterWithValue(selectFilestorageCommand, "@manproc_id", DbType.Guid, manprocId);
      return GetSavedManagerFolder(selectFilestorageCommand, tr);
    }

    /// <summary>
    /// Shared by both saved-folder lookups: it takes ownership of the command and disposes it, so
    /// each command runs once. A DB null result gives null, which makes FileStorageBO fall back to
    /// the name-based folder; any failure is rethrown wrapped with the original as inner exception.
    /// </summary>
    private string GetSavedManagerFolder(IDbCommand selectFilestorageCommand, IDbTransaction tr = null)
    {
      var savedFolderCmd = selectFilestorageCommand;
      // The transaction is set only when one is given, leaving the command's own setting
      // otherwise.
      if (tr != null) {
        savedFolderCmd.Transaction = tr;
      }
      try
      {
        using (savedFolderCmd)
        {
          object result = savedFolderCmd.ExecuteScalar();
          if (!DBCommandsHelper.IsDbNull(result))
          {
            return result.ToString();
          }
          return null;
        }
      }
      catch (Exception ex)
      {
        throw new Exception("Произошла ошибка при получении папки управляющего из базы данных", ex);
      }
    }

    public string GetManagerFolderFromFullnameByManagerId(Guid managerId, IDbTransaction tr = null)
    {
      var columns = new string[] { "lastname", "firstname", "middlename" };
      var selectManagerFullnameCmd =
        DBCommandsHelper.GetByIdCommand(_conn, "Manager", columns, "manager_id", managerId);
      return GetManagerFolderFromFullname(selectManagerFullnameCmd, tr);
    }

    public string GetManagerFolderFromFullnameByManprocId(Guid manprocId, IDbTransaction tr = null)
    {
      var sql = new StringBuilder();
      sql.Append("SELECT lastname, firstname, middlename FROM ManagerProcedure MP ");
      sql.Append("INNER JOIN Manager M ");
      sql.Append("ON M.manager_id = MP.manager_id ");
      sql.Append("WHERE MP.manproc_id = @manproc_id");
      var selectManagerFullnameCmd = _conn.CreateCommand();
      selectManagerFullnameCmd.CommandText = sql.ToString();
      DBCommandsHelper.AddParameterWithValue(selectManagerFullnameCmd, "@manproc_id", DbType.Guid, manprocId);
      return GetManagerFolderFromFullname(selectManagerFullnameCmd, tr);
    }

    /// <summary>
    /// Produces the same "Документы Lastname AB" form as FileStorageBO.GetManagerFolder, but
    /// unnormalized; the BO normalizes it afterwards.
    /// </summary>
    private string GetManagerFolderFromFullname(IDbCommand selectManagerFullnameCmd, IDbTransaction tr = null)
    {
      var managerFullNameCmd = selectManagerFullnameCmd;
      if (tr != null)
      {
        managerFullNameCmd.Transaction = tr;
      }
      try
      {
        // Names start empty rather than null so the Length checks below work when no row or a null
        // column is read.
        string lastname = string.Empty;
        string firstname = string.Empty;
        string middlename = string.Empty;
        using (managerFullNameCmd)
        {
          using (IDataReader reader = managerFullNameCmd.ExecuteReader())
          {
            // Only the first row is read; with no row all three names stay empty and the result is
            // "Документы " with a trailing space, which NormalizeFilePath trims in the BO.
            if (reader.Read())
            {
              // Each column is checked for DB null on its own, so a missing first or middle name
              // just drops that initial.
              if (!reader.IsDBNull(0))
                lastname = reader.GetString(0);
              if (!reader.IsDBNull(1))
                firstname = reader.GetString(1);
              if (!reader.IsDBNull(2))
                middlename = reader.GetString(2);
            }
          }
        }
        StringBuilder buffer = new StringBuilder();
        buffer.Append("Документы");
        buffer.AppendFormat(" {0}", lastname);
        if (firstname.Length >= 1 || middlename.Length >= 1)
        {
          buffer.Append(" ");
          if (firstname.Length >= 1)
          {
            buffer.Append(firstname[0]);
          }
          if (middlename.Length >= 1)
          {
            buffer.Append(middlename[0]);
          }
        }
        return buffer.ToString();
      }
      catch (Exception ex)
      {
        throw new Exception("Произошла ошибка при получении папки управляющего на основе ФИО управляющего", ex);
      }
    }

    public string GetDebtorNameByDebtorId(Guid debtorId, IDbTransaction tr = null)
    {
      var selectDebtorCmd =
        DBCommandsHelper.GetByIdCommand(_conn, "Deptor", new string[] { "name" }, "deptor_id", debtorId);
      // Unlike the saved-folder lookups, the transaction is assigned even when null.
      selectDebtorCmd.Transaction = tr;
      using (selectDebtorCmd)
      {
        // The command is disposed after the scalar read; the name feeds the debtor folder, where
        // it is truncated and normalized.
        return DBCommandsHelper.ExecuteScalar<string>(selectDebtorCmd);
      }
    }

    public string GetDebtorNameByManprocId(Guid manprocId, IDbTransaction tr = null)
    {
      var sql = new StringBuilder();
      // The join to Deptor finds the debtor from the procedure row alone.
      sql.Append("SELECT D.name FROM ManagerProcedure MP ");
      sql.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
      sql.Append("WHERE MP.manproc_id = @manproc_id");
      var selectDebtorCmd = _conn.CreateCommand();
      selectDebtorCmd.CommandText = sql.ToString();
      DBCommandsHelper.AddParameterWithValue(selectDebtorCmd, "@manproc_id", DbType.Guid, manprocId);
      selectDebtorCmd.Transaction = tr;
      using (selectDebtorCmd)
      {
        return DBCommandsHelper.ExecuteScalar<string>(selectDebtorCmd);
      }
    }

    public string GetProcedureTypeShortnameByProcedureId(Guid procedureId, IDbTransaction tr = null)
    {
      // Serves the GetDebtorFolder(debtorId, procedureId) path in FileStorageBO.
      var selectProcTypeCmd = DBCommandsHelper.GetByIdCommand(_conn, "ProcedureList", new string[] { "shortname" }, "procedure_id", procedureId);
      selectProcTypeCmd.Transaction = tr;
      using (selectProcTypeCmd)
      {
        return DBCommandsHelper.ExecuteScalar<string>(selectProcTypeCmd);
      }
    }

    public string GetProcedureTypeShortnameByManprocId(Guid manprocId, IDbTransaction tr = null)
    {
      var sql = new StringBuilder();
      // The short name read here is appended after the debtor name in the folder.
      sql.Append("SELECT P.shortname FROM ManagerProcedure MP ");
      sql.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
      sql.Append("WHERE MP.manproc_id = @manproc_id");
      var selectProcTypeCmd = _conn.CreateCommand();
      selectProcTypeCmd.CommandText = sql.ToString();
      DBCommandsHelper.AddParameterWithValue(selectProcTypeCmd, "@manproc_id", DbType.Guid, manprocId);
      selectProcTypeCmd.Transaction = tr;
      using (selectProcTypeCmd)
      {
        return DBCommandsHelper.ExecuteScalar<string>(selectProcTypeCmd);
      }
    }

    public bool IsProcedureClosed(Guid manprocId, IDbTransaction tr = null)
    {
      var sql = new StringBuilder();
      sql.Append("SELECT closed FROM ManagerProcedure ");
      sql.Append("WHERE manproc_id = @manproc_id");
      var isClosedCmd = _conn.CreateCommand();
      isClosedCmd.CommandText = sql.ToString();
      // The closed flag selects the archive branch in FileStorageBO.GetProcedureFolder.
      if (tr != null) { isClosedCmd.Transaction = tr; }
      DBCommandsHelper.AddParameterWithValue(isClosedCmd, "@manproc_id", DbType.Guid, manprocId);
      return DBCommandsHelper.ExecuteScalar<bool>(isClosedCmd);
    }

    public bool IsProcedureClosed(Guid managerId, Guid debtorId, Guid procedureId, IDbTransaction tr = null)
    {
      // Selects the procedure by manager, debtor and ProcedureList ids together rather than by
      // manproc_id.
      var sql = new StringBuilder();
      sql.Append("SELECT closed FROM ManagerProcedure ");
      sql.Append("WHERE manager_id = @manager_id ");
      sql.Append("AND deptor_id = @deptor_id ");
      sql.Append("AND procedure_id = @procedure_id ");
      var isClosedCmd = _conn.CreateCommand();
      isClosedCmd.CommandText = sql.ToString();
      if (tr != null) { isClosedCmd.Transaction = tr; }
      DBCommandsHelper.AddParameterWithValue(isClosedCmd, "@manager_id", DbType.Guid, managerId);
      DBCommandsHelper.AddParameterWithValue(isClosedCmd, "@deptor_id", DbType.Guid, debtorId);
      DBCommandsHelper.AddParameterWithValue(isClosedCmd, "@procedure_id", DbType.Guid, procedureId);
      return DBCommandsHelper.ExecuteScalar<bool>(isClosedCmd);
    }
  }
}
