using System;
using System.IO;

namespace OBVEVO.Common.CS.Sys
{
  public class FileUtils
  {
    private FileUtils()
    {
    }

    /// <summary>Invalid full file name characters.</summary>
    public static char[] INVALIDFULLFILENAMECHARS = new char[]{'*', '?', '"', '<', '>', '|'};
    /// <summary>Invalid file name characters.</summary>
    public static char[] INVALIDFILENAMECHARS = new char[]{'*', '?', '"', '<', '>', '|', ':'};
    /// <summary>Invalid last file name characters.</summary>
    public static char[] INVALIDFILENAMEENDCHARS = new char[]{' ', '.'};
    /// <summary>Invalid last file name characters.</summary>
    public static char[] InvalidLastFileNameChars 
    { 
      get { return new char[]{' ', '.'}; }
    }

    /// <summary>
    /// Both separator styles are accepted; NormalizeDir turns forward slashes into backslashes.
    /// </summary>
    public static char[] SEPARATORS = new char[]{'\\', '/'};

    /// <summary>Определяет корневую директорию для данного пути 
    /// (например для "D:\outputdir\export21" вернёт "D:\outputdir").</summary>
    /// <returns>Путь корневой директории или исходный путь.</returns>
    public static string GetRoot(string path)
    {
      if(!IsDiskRoot(path))
        while(Directory.GetParent(path).FullName != 
          Directory.GetDirectoryRoot(path))
          path = Directory.GetParent(path).FullName;
      return path;
    }

    /// <summary>Проверяет, является ли данная дирректория корневым каталогом диска.</summary>
    /// <returns>Да/Нет.</returns>
    public static bool IsDiskRoot(string path)
    {
      // This is a plain string comparison, so "D:" or "d:\" is not treated as the root "D:\".
      return Directory.GetDirectoryRoot(path) == path;
    }

    /// <summary>Проверяет, что данный путь не указывает на системную директорию.
    /// <br>На вход подаются директории типа val::SpecialFolder.</br></summary>
    /// <returns>Да/Нет.</returns>
    public static bool ValidateOnSystemPath(string path)
    {
      bool retVal = true;
      // An empty path counts as invalid before any folder lookup is done. The same rule applies in
      // the checks below.
      if(path == string.Empty) return false;
      // 1. Директория системы всегда располагается на системном диске.
      retVal &= !FileUtils.CompareDir(path,
        FileUtils.GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.System)));

      return retVal;
    }
    /// <summary>Проверяет, что данный путь не указывает на каталог программ windows.
    /// <br>На вход подаются директории типа val::SpecialFolder.</br></summary>
    /// <returns>Да/Нет.</returns>
    public static bool ValidateOnProgramFilesPath(string path)
    {
      bool retVal = true;
      if(path == string.Empty) return false;
      // 1. Директории с программными файлами обычно располагается на системном диске.
      retVal &= !FileUtils.CompareDir(path,
        FileUtils.GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)));
      retVal &= !FileUtils.CompareDir(path,
        FileUtils.GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)));
      // 2. Общие файлы также находятся на системном диске.
      retVal &= !FileUtils.CompareDir(path,
        FileUtils.GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)));

      return retVal;
    }
    /// <summary>Проверяет, что данный путь не указывает на каталог пользователей windows.
    /// <br>На вход подаются директории типа val::SpecialFolder.</br></summary>
    /// <returns>Да/Нет.</returns>
    public static bool ValidateOnProfilePath(string path)
    {
      bool retVal = true;
      if(path == string.Empty) return false;
      retVal &= !FileUtils.CompareDir(path,
        FileUtils.GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.Personal)));
      retVal &= !CompareDir(path,
        GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)));
      retVal &= !CompareDir(path,
        GetRoot(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)));

      return retVal;
    }

    /// <summary>Сравнивает каталоги.</summary>
    /// <returns>Результат сравнения.</returns>
    public static bool CompareDir(string dir1, string dir2)
    {
      return FileUtils.NormalizeDir(dir1) == FileUtils.NormalizeDir(dir2);
    }

    /// <summary>Унifeсфицирует имя дирректории.</summary>
    /// <returns>Нормализованное имя дирректории.</returns>
    public static string NormalizeDir(string path)
    {
      string normDir = path.Replace("/", "\\");
      // Only one trailing backslash is removed. "C:\" becomes "c:", so a root no longer matches
      // the output of GetRoot.
      if((path != string.Empty) && (normDir.LastIndexOf("\\") == normDir.Length - 1))
        normDir = normDir.Substring(0, normDir.Length - 1);
      return normDir.ToLower();
    }

    /// <summary>
    /// Возвращает директорию заданного файла.
    /// </summary>
    /// <param name="path">Исходный путь.</param>
    /// <returns>Путь родительской директории.</returns>
    public static string GetFileDirectory(string path)
    {
      if(!FileUtils.IsDiskRoot(path))
        return Directory.GetParent(path).FullName;
      else
        return path;
    }

    /// <summary>
    /// Проверяет имя файла на последний корректный символ.
    /// </summary>
    /// <param name="filename">Имя файла.</param>
    /// <returns>Результат проверки.</returns>
    public static bool IsValidFileNameEnd(string filename)
    {
      char[] last_filename_chars = {'\\', '/', ':'};
      // True when the name ends with a separator or a colon. An empty string also gives true,
      // since -1 == 0 - 1.
      return filename.LastIndexOfAny(last_filename_chars) == (filename.Length - 1);
    }
    /// <summary>
    /// Проверяет файл на наличие корректного имени.
    /// </summary>
    /// <param name="path">Путь к файлу.</param>
    /// <returns>Результат проверки.</returns>
    public static bool IsValidFileName(string path)
    {
      // An empty string fails, because LastIndexOfAny returns -1, which equals Length - 1.
      return path.IndexOfAny(INVALIDFILENAMECHARS) < 0 &&
        !(path.LastIndexOfAny(INVALIDFILENAMEENDCHARS) == (path.Length - 1));
    }
    /// <summary>
    /// Заменяет неправильные символы в имени директории.
    /// </summary>
    /// <param name="path">Неправильное имя директории.</param>
    /// <returns>Правильное имя директории.</returns>
    public static string DeleteInvalidCharsFromFullDirectoryName(string path)
    {
      // Keeps ':' and the separators, so drive letters and nested paths survive.
      return StringUtil.DeleteCharsFromString(path, FileUtils.INVALIDFULLFILENAMECHARS);
    }
    /// <summary>
    /// Заменяет неправильные символы в имени директории.
    /// </summary>
    /// <param name="path">Неправильное имя директории.</param>
    /// <returns>Правильное имя директории.</returns>
    public static string DeleteInvalidCharsFromDirectoryName(string path)
    {
      // Also strips ':', so the result is meant for a single name segment.
      return StringUtil.DeleteCharsFromString(path, FileUtils.INVALIDFILENAMECHARS);
    }

    public static string DeleteDoubleSeparatorsFromDirectoryName(string path)
    {
      return
        StringUtil.DeleteDoubleCharFromString(
        path.Replace('/', '\\'), '\\');
    }
  }
}
