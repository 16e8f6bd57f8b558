/*
 * Gathers the repair tool's local helpers. AMAConfig resolves the database and FM paths from an
 * XML config file, falling back to defaults built from environment variables, and MessageDialogs
 * shows message boxes titled with the product name. DatabaseRepairer reads a version byte from the
 * file header, makes temporary copies and timestamped backup names, and checks disk space. It also
 * reads error rows and a single value through OLE DB, hashes small files with MD5, writes the
 * schema to a file and hands a repair run to ProcessRunner. ColumnAliasTable maps alternative
 * names onto shared values.
 */
using App.StringTables;
using DbRepair;
using DbRepair.SchemaCompare.Models;
using log4net;
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace DbRepair
{
  public class AMAConfig
  {
    /// <summary>
    /// The config file is read again on every access. An empty or whitespace-only value falls back
    /// to the default path.
    /// </summary>
    public static string DBPath
    {
      get
      {
        if (System.IO.File.Exists(AMAConfig.GetConfigFilePath()))
        {
          string xmlValue = AMAConfig.GetXmlValue(StringTable.CachedString22());
          if (string.IsNullOrEmpty(xmlValue))
            return AMAConfig.GetDefaultDbPath();
          else
            return xmlValue;
        }
        else
          return AMAConfig.GetDefaultDbPath();
      }
    }

    /// <summary>
    /// The default FM path is derived from DBPath, so it follows whatever DBPath resolves to.
    /// </summary>
    public static string FMPath
    {
      get
      {
        if (System.IO.File.Exists(AMAConfig.GetConfigFilePath()))
        {
          string xmlValue = AMAConfig.GetXmlValue(StringTable.CachedString23());
          if (string.IsNullOrEmpty(xmlValue))
            return AMAConfig.GetDefaultFmPath();
          else
            return xmlValue;
        }
        else
          return AMAConfig.GetDefaultFmPath();
      }
    }

    private static string GetXmlValue(string strKeyName)
    {
      string path = AMAConfig.GetConfigFilePath();
      System.Xml.XmlDocument xmlDocument = new System.Xml.XmlDocument();
      xmlDocument.Load(path);
      // Takes the first element with this tag anywhere in the document, trimmed. The tag must
      // exist, since Item(0) gives null otherwise.
      return xmlDocument.GetElementsByTagName(strKeyName).Item(0).InnerText.Trim();
    }

    private static string GetConfigFilePath()
    {
      // The environment variable must be set, because Path.Combine throws ArgumentNullException on
      // a null part.
      return System.IO.Path.Combine(Environment.GetEnvironmentVariable(StringTable.CachedString24()), StringTable.CachedString25());
    }

    private static string GetDefaultDbPath()
    {
      // Here too, the environment variable must be set for Path.Combine to succeed.
      return System.IO.Path.Combine(Environment.GetEnvironmentVariable(StringTable.CachedString26()), StringTable.CachedString27());
    }

    private static string GetDefaultFmPath()
    {
      // Returns the parent directory of the resolved DBPath. For example, D:\data\main.db gives
      // D:\data.
      return System.IO.Directory.GetParent(AMAConfig.DBPath).FullName;
    }
  }
}

namespace App.Http
{
  /// <summary>
  /// Every dialog is titled with Application.ProductName, and the Confirm methods return true only
  /// when the user clicks Yes.
  /// </summary>
  public static class MessageDialogs
  {
    public static void ShowWarning(IWin32Window win, string str)
    {
      MessageBox.Show(win, str, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
    }

    public static void ShowInfo(IWin32Window win, string str)
    {
      MessageBox.Show(win, str, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
    }

    public static void ShowError(IWin32Window win, Exception ex)
    {
      // Only the exception's message is shown, not its type or inner exceptions.
      MessageBox.Show(win, ex.Message, System.Windows.Forms.Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
    }

    public static bool ConfirmYesNo(IWin32Window win, string str)
    {
      return MessageBox.Show(win, str, System.Windows.Forms.Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
    }

    public static bool ConfirmWarning(IWin32Window win, string str)
    {
      return MessageBox.Show(win, str, System.Windows.Forms.Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes;
    }
  }

  public class DatabaseRepairer
  {
    /// <summary>
    /// This limit is 150 × 1024 bytes, and ComputeMd5 refuses larger files.
    /// </summary>
    private const int MaxHashFileSize = 153600;

    /// <summary>
    /// Reads the first 21 bytes and treats byte 20 as the version code, returning Unknown for a
    /// value not defined in JetVersion. In a file shorter than 21 bytes, byte 20 stays zero and is
    /// checked like any other code.
    /// </summary>
    public JetVersion DetectJetVersion(string mbpath)
    {
      byte[] buffer = new byte[21];
      using (System.IO.FileStream fileStream = new System.IO.FileStream(mbpath, System.IO.FileMode.Open, System.IO.FileAccess.Read))
        fileStream.Read(buffer, 0, buffer.Length);
      if (Enum.IsDefined(typeof (JetVersion), (int) buffer[20]))
        return (JetVersion) buffer[20];
      else
        return JetVersion.Unknown;
    }

    public string NewTempFilePath()
    {
      // Both temp paths are fixed names in the user's temp folder, so every call returns the same
      // path.
      return System.IO.Path.Combine(System.IO.Path.GetTempPath(), StringTable.CachedString32());
    }

    public string GetTempFilePath()
    {
      return System.IO.Path.Combine(System.IO.Path.GetTempPath(), StringTable.CachedString33());
    }

    public string CopyToTemp(string filepath)
    {
      string tempFileName = this.NewTempFilePath();
      // Overwrites any earlier copy at the fixed temp path.
      System.IO.File.Copy(filepath, tempFileName, true);
      return tempFileName;
    }

    public string BuildBackupName(string fileName)
    {
      string directoryName = System.IO.Path.GetDirectoryName(fileName);
      string extension = System.IO.Path.GetExtension(fileName);
      string withoutExtension = System.IO.Path.GetFileNameWithoutExtension(fileName);
      // Joins three parts through a format string: the directory plus base name, the current local
      // time in a fixed format, and the extension. For D:\data\main.mdb these are D:\data\main,
      // the timestamp and .mdb.
      return string.Format(StringTable.CachedString34(), System.IO.Path.Combine(directoryName, withoutExtension), DateTime.Now.ToString(StringTable.CachedString35()), extension);
    }

    public IList<CompactError> ReadCompactErrors(string masterdb)
    {
      List<CompactError> compactErrorList = new List<CompactError>();
      try
      {
        using (OleDbConnection connection = this.CreateConnection(masterdb))
        {
          connection.Open();
          using (OleDbCommand command = connection.CreateCommand())
          {
            command.CommandText = StringTable.CachedString36();
            using (OleDbDataReader oleDbDataReader = command.ExecuteReader())
            {
              while (oleDbDataReader.Read())
              {
                CompactError compactError = new CompactError();
                // Column 0 goes to Table and column 1 to Description, and a NULL leaves that field
                // unset.
                if (!oleDbDataReader.IsDBNull(0))
                  compactError.Table = oleDbDataReader.GetString(0);
                if (!oleDbDataReader.IsDBNull(1))
                  compactError.Description = oleDbDataReader.GetString(1);
                compactErrorList.Add(compactError);
              }
            }
          }
        }
        return compactErrorList;
      }
      catch (OleDbException ex)
      {
        // This error code returns the list without logging. Other OLE DB errors are logged but
        // still return the rows read so far, while any other exception is logged and rethrown
        // wrapped.
        if (ex.ErrorCode == -2147217865)
          return compactErrorList;
        DatabaseRepairer.log.Error(StringTable.CachedString37(), ex);
        return compactErrorList;
      }
      catch (Exception ex)
      {
        DatabaseRepairer.log.Error(StringTable.CachedString37(), ex);
        throw new Exception(StringTable.CachedString38(), ex);
      }
      finally
      {
        // Runs on every exit path, so the OLE DB pool can be released once the last connection
        // closes.
        OleDbConnection.ReleaseObjectPool();
      }
    }

    /// <summary>
    /// Edits the given error objects in place, replacing every occurrence of before in each
    /// Description.
    /// </summary>
    public void ReplaceInErrors(string before, string after, IList<CompactError> errors)
    {
      foreach (CompactError compactError in errors)
      {
        if (compactError.Description.Contains(before))
          compactError.Description = compactError.Description.Replace(before, after);
      }
    }

    private OleDbConnection CreateConnection(string mbpath)
    {
      return new OleDbConnection(this.GetCurrentDBConnectionString(mbpath));
    }

    private string GetCurrentDBConnectionString(string mdbpath)
    {
      // The provider and three extra keywords come from the string table, and jet_ver supplies one
      // of the values.
      return new OleDbConnectionStringBuilder()
      {
        DataSource = mdbpath,
        Provider = StringTable.CachedString39(),
        [StringTable.CachedString40()] = jet_ver,
        [StringTable.CachedString41()] = StringTable.CachedString42(),
        [StringTable.CachedString43()] = true
      }.ConnectionString;
    }

    public void RunRepair(string filepath, string jetver, CancellationTokenSource src)
    {
      ProcessRunner.Start(filepath, jetver, src);
    }

    public bool HasEnoughDiskSpace(string dirpath, long reqsize)
    {
      // Uses the first drive whose root name is a case-sensitive prefix of dirpath. For D:\work on
      // drive D:\ with 500 bytes free, a reqsize of 500 returns false, because the size must be
      // strictly less. When no drive matches, the result is true.
      foreach (DriveInfo driveInfo in DriveInfo.GetDrives())
      {
        if (dirpath.StartsWith(driveInfo.Name))
        {
          long limitSize = driveInfo.AvailableFreeSpace;
          return reqsize < limitSize;
        }
      }
      return true;
    }

    public long GetFileSize(string filepath)
    {
      return new System.IO.FileInfo(filepath).Length;
    }

    public string GetDriveRoot(string dirpath)
    {
      // Uses the same prefix match as HasEnoughDiskSpace, and returns an empty string when no
      // drive matches.
      DriveInfo driveInfo = System.Linq.Enumerable.FirstOrDefault<DriveInfo>(DriveInfo.GetDrives(), x => dirpath.StartsWith(x.Name));
      if (driveInfo != null)
        return driveInfo.Name;
      else
        return string.Empty;
    }

    public static string FormatSize(long byteCount)
    {
      // The thresholds are strict. Exactly 1048576 bytes is not above the MB limit, so it appears
      // as 1024 through the KB format, and 1536 bytes appears as 1.5 through that same format.
      // Math.Round keeps one decimal, using its default to-even rounding at midpoints.
      if (byteCount > 1073741824L)
        return string.Format(StringTable.CachedString44(), Math.Round((double) byteCount / 1073741824.0, 1));
      if (byteCount > 1048576L)
        return string.Format(StringTable.CachedString45(), Math.Round((double) byteCount / 1048576.0, 1));
      if (byteCount > 1024L)
        return string.Format(StringTable.CachedString46(), Math.Round((double) byteCount / 1024.0, 1));
      else
        return string.Format(StringTable.CachedString47(), byteCount);
    }

    public bool BackupExists(string filepath)
    {
      // Returns true only when the file exists and so does the name made by replacing every
      // occurrence of one fixed substring with another.
      return System.IO.File.Exists(filepath) && System.IO.File.Exists(filepath.Replace(StringTable.CachedString48(), StringTable.CachedString49()));
    }

    public void ShowErrorReport()
    {
      // The owner is null, so the message box has no parent window.
      MessageDialogs.ShowWarning(null, this.CreateReplaceGudidelineMessage());
    }

    /// <summary>
    /// Builds two message lines separated by a blank line.
    /// </summary>
    private string CreateReplaceGudidelineMessage()
    {
      StringBuilder stringBuilder = new StringBuilder();
      stringBuilder.AppendLine(StringTable.CachedString50());
      stringBuilder.AppendLine();
      stringBuilder.AppendLine(StringTable.CachedString51());
      return stringBuilder.ToString();
    }

    public void CompareSchema(string mdbpath, string outputPath)
    {
      try
      {
        OleDbConnection connection = this.CreateConnection(mdbpath);
        connection.Open();
        DbInfo dbInfo = null;
        // The connection is disposed right after the schema is read, before the file is written.
        using (connection as System.IDisposable)
        {
          OleDbSchemaReader schemaReader = new OleDbSchemaReader(connection);
          dbInfo = schemaReader.ReadSchema();
        }
        SchemaFileWriter schemaFileWriter = new SchemaFileWriter(new SchemaScriptGenerator());
        // Writes the schema already held in memory. Any failure from opening, reading or writing
        // is logged and rethrown, wrapped with the same message.
        schemaFileWriter.WriteFile(outputPath, dbInfo);
      }
      catch (Exception ex)
      {
        DatabaseRepairer.log.Error(StringTable.CachedString52(), ex);
        throw new Exception(StringTable.CachedString52(), ex);
      }
    }

    public string ComputeMd5(string mdbpath)
    {
      // Files over MaxHashFileSize are refused before reading. A file of exactly 153600 bytes is
      // still hashed.
      if (new System.IO.FileInfo(mdbpath).Length > MaxHashFileSize)
        throw new NotSupportedException(StringTable.CachedString53());
      MD5 md5 = MD5.Create();
      byte[] buffer = System.IO.File.ReadAllBytes(mdbpath);
      // The whole file is held in memory, and each hash byte is formatted, lower-cased and
      // concatenated.
      byte[] hash = md5.ComputeHash(buffer);
      StringBuilder stringBuilder = new StringBuilder();
      foreach (byte num in hash)
        stringBuilder.Append(num.ToString(StringTable.CachedString54()).ToLower());
      return stringBuilder.ToString();
    }

    public string ReadFirstValue(string mdbpath)
    {
      OleDbConnection connection = this.CreateConnection(mdbpath);
      try
      {
        using (connection as System.IDisposable)
        {
          connection.Open();
          string s = StringTable.CachedString55();
          using (OleDbCommand command = connection.CreateCommand())
          {
            command.CommandText = s;
            command.Parameters.AddWithValue(StringTable.CachedString56(), StringTable.CachedString57());
            object obj = command.ExecuteScalar();
            // No row gives null and a NULL column gives DBNull, and both throw. The catch below
            // logs that exception and wraps it again, so the same message appears twice in the
            // chain.
            if (obj != null && obj != System.DBNull.Value)
              return obj.ToString();
            throw new Exception(StringTable.CachedString58());
          }
        }
      }
      catch (Exception ex)
      {
        DatabaseRepairer.log.Error(StringTable.CachedString58(), ex);
        throw new Exception(StringTable.CachedString58(), ex);
      }
    }

    /// <summary>
    /// This value is passed under one of the connection-string keywords in
    /// GetCurrentDBConnectionString.
    /// </summary>
    private readonly string jet_ver = StringTable.CachedString59();

    private static ILog log = LogManager.GetLogger(typeof (DatabaseRepairer));
  }

  /// <summary>
  /// Several keys map to the same value. Keys must be distinct, because a duplicate Add in the
  /// static constructor would fail the type's initialization on first use.
  /// </summary>
  internal static class ColumnAliasTable
  {
    public static readonly Dictionary<string, string> Aliases;

    static ColumnAliasTable()
    {
      Aliases = new Dictionary<string, string>();
      Aliases.Add(StringTable.CachedString60(), StringTable.CachedString61());
      Aliases.Add(StringTable.CachedString62(), StringTable.CachedString61());
      Aliases.Add(StringTable.CachedString63(), StringTable.CachedString61());
      Aliases.Add(StringTable.CachedString64(), StringTable.CachedString65());
      Aliases.Add(StringTable.CachedString66(), StringTable.CachedString67());
      Aliases.Add(StringTable.CachedString68(), StringTable.CachedString67());
      Aliases.Add(StringTable.CachedString69(), StringTable.CachedString70());
      Aliases.Add(StringTable.CachedString71(), StringTable.CachedString70());
      Aliases.Add(StringTable.CachedString72(), StringTable.CachedString73());
      Aliases.Add(StringTable.CachedString74(), StringTable.CachedString75());
      Aliases.Add(StringTable.CachedString76(), StringTable.CachedString75());
      Aliases.Add(StringTable.CachedString77(), StringTable.CachedString78());
      Aliases.Add(StringTable.CachedString79(), StringTable.CachedString80());
      Aliases.Add(StringTable.CachedString81(), StringTable.CachedString82());
      Aliases.Add(StringTable.CachedString83(), StringTable.CachedString82());
      Aliases.Add(StringTable.CachedString84(), StringTable.CachedString82());
      Aliases.Add(StringTable.CachedString85(), StringTable.CachedString86());
      Aliases.Add(StringTable.CachedString87(), StringTable.CachedString86());
      Aliases.Add(StringTable.CachedString88(), StringTable.CachedString89());
      Aliases.Add(StringTable.CachedString90(), StringTable.CachedString89());
      Aliases.Add(StringTable.CachedString91(), StringTable.CachedString92());
      Aliases.Add(StringTable.CachedString93(), StringTable.CachedString92());
      Aliases.Add(StringTable.CachedString94(), StringTable.CachedString95());
      Aliases.Add(StringTable.CachedString96(), StringTable.CachedString95());
      Aliases.Add(StringTable.CachedString97(), StringTable.CachedString95());
      Aliases.Add(StringTable.CachedString98(), StringTable.CachedString95());
      Aliases.Add(StringTable.CachedString99(), StringTable.CachedString95());
      Aliases.Add(StringTable.CachedString100(), StringTable.CachedString101());
      Aliases.Add(StringTable.CachedString102(), StringTable.CachedString101());
      Aliases.Add(StringTable.CachedString103(), StringTable.CachedString101());
      Aliases.Add(StringTable.CachedString104(), StringTable.CachedString105());
      Aliases.Add(StringTable.CachedString106(), StringTable.CachedString105());
      Aliases.Add(StringTable.CachedString107(), StringTable.CachedString108());
      Aliases.Add(StringTable.CachedString109(), StringTable.CachedString108());
      Aliases.Add(StringTable.CachedString110(), StringTable.CachedString108());
      Aliases.Add(StringTable.CachedString111(), StringTable.CachedString112());
      Aliases.Add(StringTable.CachedString113(), StringTable.CachedString112());
      Aliases.Add(StringTable.CachedString114(), StringTable.CachedString112());
      Aliases.Add(StringTable.CachedString115(), StringTable.CachedString116());
      Aliases.Add(StringTable.CachedString117(), StringTable.CachedString116());
      Aliases.Add(StringTable.CachedString118(), StringTable.CachedString119());
      Aliases.Add(StringTable.CachedString120(), StringTable.CachedString121());
      Aliases.Add(StringTable.CachedString122(), StringTable.CachedString123());
      Aliases.Add(StringTable.CachedString124(), StringTable.CachedString123());
      Aliases.Add(StringTable.CachedString125(), StringTable.CachedString126());
      Aliases.Add(StringTable.CachedString127(), StringTable.CachedString128());
      Aliases.Add(StringTable.CachedString129(), StringTable.CachedString130());
      Aliases.Add(StringTable.CachedString131(), StringTable.CachedString132());
      Aliases.Add(StringTable.CachedString133(), StringTable.CachedString132());
      Aliases.Add(StringTable.CachedString134(), StringTable.CachedString132());
      Aliases.Add(StringTable.CachedString135(), StringTable.CachedString132());
      Aliases.Add(StringTable.CachedString136(), StringTable.CachedString137());
      Aliases.Add(StringTable.CachedString138(), StringTable.CachedString137());
      Aliases.Add(StringTable.CachedString139(), StringTable.CachedString137());
      Aliases.Add(StringTable.CachedString140(), StringTable.CachedString137());
    }
  }
}
