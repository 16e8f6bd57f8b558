/*
 * Builds file-storage folder names for a manager, a debtor and a procedure and combines them under
 * the configured root, reading names and the closed flag through FileStorageDAO on the shared
 * connection. Manager and debtor names pass through NormalizeFilePath, and the debtor name is
 * truncated to fit a fixed path length budget. A procedure folder is root/manager/debtor, with an
 * archive level between manager and debtor when the procedure is closed. Further helpers check
 * free disk space, measure and copy directory trees, and detect network paths.
 */
using OBVEVO.Common;
using GARTARO.MoveProcedure.FileStorage.DAO;
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;

namespace GARTARO.MoveProcedure.FileStorage.BO
{
  class FileStorageBO
  {
    /// <summary>
    /// Budget for a folder path; the debtor name gets what remains after MAX_FM_FOLDER_PATH and the
    /// root length, and must keep at least MIN_FM_DEBTOR characters.
    /// </summary>
    private const int MAX_FOLDER_PATH = 247;
    private const int MAX_FM_FOLDER_PATH = 100;
    private const int MIN_FM_DEBTOR = 3;
    private const string FM_ARCH_PATH = "Архив";

    private IDbConnection _conn;
    private FileStorageDAO _dao;

    public FileStorageBO(IDbConnection conn)
    {
      _conn = conn;
      _dao = new FileStorageDAO(_conn);
    }

    public string GetManagerFolderByManprocId(Guid manprocId, IDbTransaction tr = null)
    {
      // A saved folder is normalized here, as in the by-manager-id variant.
      string result = _dao.GetSavedManagerFolderByManprocId(manprocId, tr);
      if (!string.IsNullOrEmpty(result))
      {
        return NormalizeFilePath(result);
      }
      result = _dao.GetManagerFolderFromFullnameByManprocId(manprocId, tr);
      return NormalizeFilePath(result);
    }

    public string GetManagerFolderByManagerId(Guid managerId, IDbTransaction tr = null)
    {
      string result = _dao.GetSavedManagerFolderByManagerId(managerId, tr);
      if (!string.IsNullOrEmpty(result))
      {
        return NormalizeFilePath(result);
      }
      result = _dao.GetManagerFolderFromFullnameByManagerId(managerId, tr);
      return NormalizeFilePath(result);
    }

    /// <summary>
    /// Builds "Документы", the last name and, if present, the first letters of first and middle
    /// names; e.g. "Lastname", "Ann", "" gives "Документы Lastname A", and two empty given names
    /// give "Документы Lastname".
    /// </summary>
    public string GetManagerFolder(string mLastname, string mFirstname, string mMiddlename)
    {
      StringBuilder buffer = new StringBuilder();
      buffer.Append("Документы");
      buffer.AppendFormat(" {0}", mLastname);
      if (mFirstname.Length >= 1 || mMiddlename.Length >= 1)
      {
        buffer.Append(" ");
        if (mFirstname.Length >= 1)
        {
          buffer.Append(mFirstname[0]);
        }
        if (mMiddlename.Length >= 1)
        {
          buffer.Append(mMiddlename[0]);
        }
      }
      return NormalizeFilePath(buffer.ToString());
    }

    #region GetDebtorFolder

    public string GetDebtorFolderByManprocId(Guid manprocId, IDbTransaction tr = null)
    {
      // With a 40-character root the debtor name may keep 247 - 100 - 40 = 107 characters; a root
      // longer than 144 leaves fewer than 3 and the method throws before its own lookups.
      if (MAX_FOLDER_PATH - MAX_FM_FOLDER_PATH - Settings.Instance.AConnectedFMRoot.Length < MIN_FM_DEBTOR)
      {
        throw new Exception("Невозможно создать раздел в файловом хранилище");
      }
      string debtorName = _dao.GetDebtorNameByManprocId(manprocId, tr);
      string procTypeName = _dao.GetProcedureTypeShortnameByManprocId(manprocId, tr);
      return GetDebtorFolder(debtorName, procTypeName);
    }

    public string GetDebtorFolder(Guid debtorId, Guid procedureId, IDbTransaction tr = null)
    {
      if (MAX_FOLDER_PATH - MAX_FM_FOLDER_PATH - Settings.Instance.AConnectedFMRoot.Length < MIN_FM_DEBTOR)
      {
        throw new Exception("Невозможно создать раздел в файловом хранилище");
      }
      string debtorName = _dao.GetDebtorNameByDebtorId(debtorId, tr);
      string procTypeName = _dao.GetProcedureTypeShortnameByProcedureId(procedureId, tr);
      return GetDebtorFolder(debtorName, procTypeName);
    }

    public string GetDebtorFolder(string debtorName, string procType)
    {
      int maxDebtorLength = MAX_FOLDER_PATH - MAX_FM_FOLDER_PATH - Settings.Instance.AConnectedFMRoot.Length;
      if (maxDebtorLength < MIN_FM_DEBTOR)
      {
        throw new Exception("Невозможно создать раздел в файловом хранилище");
      }
      // Only the debtor name is cut, before the procedure short name is appended, so the ", "
      // suffix is never lost to truncation.
      return NormalizeFilePath(string.Format("{0}, {1}", Left(debtorName, maxDebtorLength), procType));
    }

    #endregion

    #region GetProcedureFolder

    public string GetProcedureFolder(Guid manprocId, IDbTransaction tr = null)
    {
      bool isProcClosed = _dao.IsProcedureClosed(manprocId, tr);
      string debtorFolder = GetDebtorFolderByManprocId(manprocId, tr);
      string managerFolder = GetManagerFolderByManprocId(manprocId, tr);
      return GetProcedureFolder(managerFolder, debtorFolder, isProcClosed);
    }

    public string GetProcedureFolder(Guid managerId, Guid debtorId, Guid procedureId, IDbTransaction tr = null)
    {
      // This overload finds the procedure row by manager, debtor and ProcedureList ids instead of
      // by manproc_id.
      bool isProcClosed = _dao.IsProcedureClosed(managerId, debtorId, procedureId, tr);
      string managerFolder = GetManagerFolderByManagerId(managerId, tr);
      string debtorFolder = GetDebtorFolder(debtorId, procedureId, tr);
      return GetProcedureFolder(managerFolder, debtorFolder, isProcClosed);
    }

    public string GetProcedureFolder(string managerFolder, string debtorFolder, bool isClosed)
    {
      if (isClosed)
      {
        // Closed procedures go under managerFolder/Архив/debtorFolder; open ones sit directly
        // under managerFolder.
        return System.IO.Path.Combine(Settings.Instance.AConnectedFMRoot, managerFolder, FM_ARCH_PATH, debtorFolder);
      }
      else
      {
        return System.IO.Path.Combine(Settings.Instance.AConnectedFMRoot, managerFolder, debtorFolder);
      }
    }
    #endregion

    /// <summary>
    /// Null or empty input and input shorter than length come back unchanged; otherwise the first
    /// length characters.
    /// </summary>
    private string Left(string str, int length)
    {
      if (string.IsNullOrEmpty(str))
      {
        return str;
      }
      if (str.Length < length)
      {
        return str;
      }
      return str.Substring(0, length);
    }

    public static string NormalizeFilePath(string pathName)
    {
      StringBuilder path = new StringBuilder();
      // Trimming happens before the substitutions, so spaces they produce, such as from a trailing
      // ':', stay in the result.
      path.Append(pathName.Trim());
      // Characters with codes 171 and 187 are removed outright; the loop below also strips
      // whatever the platform reports as invalid path characters.
      path.Replace(((char) 171).ToString(), "");
      path.Replace(((char)187).ToString(), "");
      path.Replace('\\', '-');
      path.Replace('/', '-');
      path.Replace('<', ' ');
      path.Replace('>', ' ');
      path.Replace('?', '_');
      path.Replace("\"", "");
      path.Replace('|', ' ');
      path.Replace(':', ' ');
      path.Replace('*', '-');
      foreach (var invalidChar in System.IO.Path.GetInvalidPathChars())
      {
        path.Replace(invalidChar.ToString(), string.Empty);
      }
      return path.ToString();
    }

    public bool HasAvailableSpace(string path, long diskBytes)
    {
      var drives = System.IO.DriveInfo.GetDrives();
      foreach (var drive in drives)
      {
        // A drive matches when its name is a prefix of the path; the first match decides, and
        // strictly more free bytes than diskBytes are required.
        if (path.StartsWith(drive.Name))
        {
          long availableMemory = drive.AvailableFreeSpace;
          return diskBytes < availableMemory;
        }
      }
      // A path under no listed drive name is reported as having space.
      return true;
    }

    public long CalcDirectoryBytesSize(string dir)
    {
      System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(dir);
      long totalBytesSize = 0;
      foreach (System.IO.FileInfo file in di.GetFiles("*", System.IO.SearchOption.AllDirectories))
      {
        totalBytesSize += file.Length;
      }
      return totalBytesSize;
    }

    public bool IsNetworkPath(string path)
    {
      if (path.StartsWith("/") || path.StartsWith(@"\"))
      {
        // сетевой путь начинается со слэша
        return true;
      }
      var drive = new System.IO.DriveInfo(System.IO.Path.GetPathRoot(path));
      return drive.DriveType == System.IO.DriveType.Network;
    }

    public void CopyFolderFiles(string srcDir, string destDir)
    {
      // A missing source is not an error: nothing is copied.
      if (!System.IO.Directory.Exists(srcDir))
      {
        return;
      }
      if (!System.IO.Directory.Exists(destDir))
      {
        System.IO.Directory.CreateDirectory(destDir);
      }
      System.IO.DirectoryInfo srcDirInfo = new DirectoryInfo(srcDir);
      // The whole subdirectory tree is recreated first, so empty folders are copied too and each
      // file's target folder exists before File.Copy.
      foreach (System.IO.DirectoryInfo subDir in srcDirInfo.GetDirectories("*", SearchOption.AllDirectories))
      {
        // Target paths come from replacing srcDir in the full name, which relies on srcDir having
        // the same form DirectoryInfo reports.
        var destSubDir = subDir.FullName.Replace(srcDir, destDir);
        if (!System.IO.Directory.Exists(destSubDir))
        {
          System.IO.Directory.CreateDirectory(destSubDir);
        }
      }
      foreach (System.IO.FileInfo file in srcDirInfo.GetFiles("*", SearchOption.AllDirectories))
      {
        var destFile = file.FullName.Replace(srcDir, destDir);
        // File.Copy without overwrite throws if the target file already exists.
        System.IO.File.Copy(file.FullName, destFile);
      }
    }
  }
}
