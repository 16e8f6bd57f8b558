/*
 * Marks debts that have pinned files by scanning the file store on disk. The code reads all
 * managers and builds each manager's folder under Settings.Instance.AConnectedFMRoot. Inside each
 * existing manager folder it looks at every debtor folder's fixed photo subfolder. Each folder in
 * there that holds at least one file not ending in .bnd has its name parsed as a Guid, and
 * has_pinned_file is set on the DeptorsDebt row with that ID. All database work uses the caller's
 * transaction. A bad folder name is logged and skipped, while any other error is rewrapped and
 * rethrown to the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using log4net;
using OBVEVO.Data;
using OBVEVO.Common;

namespace OBVEVO.DBUpdate.DebtorDebt
{
  /// <summary>
  /// Обновление дебиторской задолженности
  /// </summary>
  public class DebtorDebtUpdate3190to3200
  {
    #region Private fields
    private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdate3190to3200));
    #endregion

    /// <summary>
    /// Обновление дебиторской задолженности
    /// </summary>
    public void Update(IDbConnection connection, IDbTransaction updateTrans)
    {
      this.log.InfoFormat("Start update debtor debt verson {0}", "3.190.0 -- 3.200.0");
      this.UpdatePinnedFiles(connection, updateTrans);
    }

    /// <summary>
    /// Обновление информации о прикрепленных файлах
    /// </summary>
    private void UpdatePinnedFiles(IDbConnection conn, IDbTransaction updateTrans)
    {
      try
      {
        // Получение списка управляющих
        var managerDS = this.GetManagers(conn, updateTrans);

        // Список каталогов с прикрепленными файлами для должников
        var paths = new List<string>();
        // One path is added per manager row, even when that directory does not exist; existence is
        // checked only in the next loop.
        foreach (var managerRow in managerDS.Manager)
        {
          paths.Add(this.GetManagerDirectory(conn, updateTrans, managerRow));
        }

        // Получаем список папок управляющих
        var debtorsDirectories = new List<string>();
        foreach (string path in paths)
        {
          // Manager folders missing on disk are skipped without error, so managers with no stored
          // documents do not stop the update.
          if (Directory.Exists(path))
          {
            // GetDirectories returns full paths and only the immediate children, so each entry is
            // one debtor folder directly under a manager folder.
            debtorsDirectories.AddRange(Directory.GetDirectories(path));
          }
        }

        foreach (string debtorsDirectory in debtorsDirectories)
        {
          // Only debtor folders containing the fixed photo subfolder are examined; each folder
          // inside it is expected to be named by a DeptorsDebt ID.
          string filesPath = Path.Combine(debtorsDirectory, "Фотографии");
          if (Directory.Exists(filesPath))
          {
            var debtorDirs = Directory.GetDirectories(filesPath);
            foreach (string debtorDir in debtorDirs)
            {
              var debtorDebtDirFileInfos = Directory.GetFiles(debtorDir, "*.*", SearchOption.TopDirectoryOnly);
              // A folder counts as having pinned files if at least one top-level file does not end
              // in .bnd, e.g. {a.bnd} is skipped but {a.bnd, b.jpg} is marked; EndsWith is
              // case-sensitive here, so a.BND counts as a pinned file.
              if ((from file in debtorDebtDirFileInfos where !file.EndsWith(".bnd") select file).Count() > 0)
              {
                try
                {
                  // A folder name that is not a valid Guid throws FormatException, which is logged
                  // below, and the scan continues with the next folder instead of aborting the
                  // update.
                  var id = new Guid(Path.GetFileName(debtorDir));
                  this.SetHasPinnedFile(conn, updateTrans, id);
                }
                catch (ArgumentNullException argEx)
                {
                  this.log.Error("Входная строка равна null", argEx);
                }
                catch (FormatException formex)
                {
                  this.log.Error("Входная строка имеет неверный формат", formex);
                }
                catch (Exception ex)
                {
                  this.log.Error(ex);
                }
              }
            }
          }
        }
      }
      catch (ArgumentNullException argEx)
      {
        throw new ArgumentNullException("Ошибка при обновлении данных деботорской задолженности до версии 3.20, входная строка равна null", argEx);
      }
      catch (FormatException formex)
      {
        throw new FormatException("Ошибка при обновлении данных деботорской задолженности до версии 3.20, входная строка имеет неверный формат", formex);
      }
      catch (Exception exception)
      {
        throw new Exception("Ошибка при обновлении данных деботорской задолженности до версии 3.20", exception);
      }
    }

    /// <summary>
    /// Получение списка управляющих
    /// </summary>
    private ManagerDS GetManagers(IDbConnection connection, IDbTransaction updateTrans)
    {
      var query = "SELECT * FROM Manager";
      try
      {
        using (var command = connection.CreateCommand())
        {
          command.CommandText = query;
          command.Transaction = updateTrans;
          var adapter = connection.GetAdapter();
          // Without this mapping Fill would create a separate table called Table, and the typed
          // Manager table that the caller iterates would stay empty.
          adapter.TableMappings.Add("Table", "Manager");
          adapter.SelectCommand = command;

          var ds = new ManagerDS();
          adapter.Fill(ds);
          return ds;
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Произошла ошибка при получении списка управляющих", ex);
      }
    }

    /// <summary>
    /// Обновление информации о прикрепленных файлах
    /// </summary>
    /// <param name="connection">Соединение с БД</param>
    /// <param name="updateTrans">Транзакция</param>
    /// <param name="debtDebtID">Идентификатор задолженности</param>
    private void SetHasPinnedFile(IDbConnection connection, IDbTransaction updateTrans, Guid debtDebtID)
    {
      // The statement only sets the flag to true and never clears it; an ID with no matching row
      // updates nothing and raises no error.
      var query = "UPDATE DeptorsDebt SET has_pinned_file = @has_pinned_file WHERE ID = @id";
      try
      {
        using (var command = connection.CreateCommand())
        {
          command.CommandText = query;
          command.Transaction = updateTrans;
          command.AddWithValue("@has_pinned_file", true);
          command.AddWithValue("@id", debtDebtID);
          command.ExecuteNonQuery();
        }
      }
      catch (Exception ex)
      {
        throw new BOException("Ошибка при обновлении признака о наличии прикрепленных файлов", ex);
      }
    }

    /// <summary>
    /// Формирует имя папки управляющего
    /// </summary>
    private string GetManagerDirectory(IDbConnection connection, IDbTransaction updateTrans, ManagerDS.ManagerRow managerRow)
    {
      // A null row gives an empty string, which Directory.Exists rejects, so the caller skips it.
      if (managerRow == null)
        return string.Empty;
      string manFileStorage;
      // An explicit filestorage value takes precedence; if it is an absolute path, Path.Combine
      // returns it unchanged and the root is ignored.
      if (!managerRow.IsfilestorageNull() && !String.IsNullOrEmpty(managerRow.filestorage))
      {
        manFileStorage = managerRow.filestorage;
        return Path.Combine(Settings.Instance.AConnectedFMRoot, manFileStorage);
      }
      // Otherwise the folder name is the fixed prefix, then the last name, a space and the
      // initials: lastname Ab, firstname Cd, middlename Ef give the prefix plus "Ab CE". An empty
      // firstname throws IndexOutOfRangeException, which UpdatePinnedFiles wraps and rethrows.
      var sb = new StringBuilder();
      sb.Append("Документы ");
      sb.AppendFormat("{0} ", managerRow.lastname);
      sb.Append(managerRow.firstname[0]);
      if (!managerRow.IsmiddlenameNull() && !String.IsNullOrEmpty(managerRow.middlename))
      {
        sb.Append(managerRow.middlename[0]);
      }
      // Removes guillemets and double quotes and replaces the characters Windows forbids in file
      // names, e.g. "A/B:C" becomes "A-B C", so the result is usable as a single folder name.
      sb.Replace('«'.ToString(), "");
      sb.Replace('»'.ToString(), "");
      sb.Replace("\\", "-");
      sb.Replace("/", "-");
      sb.Replace("<", " ");
      sb.Replace(">", " ");
      sb.Replace("?", "_");
      sb.Replace("\"", "");
      sb.Replace("|", " ");
      sb.Replace(":", " ");
      sb.Replace("*", "-");
      return Path.Combine(Settings.Instance.AConnectedFMRoot, sb.ToString());
    }
  }
}
