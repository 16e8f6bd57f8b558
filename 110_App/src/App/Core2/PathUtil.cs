using System;
using System.IO;

using App.Permissions;

namespace App.Core2
{
  /// <summary>
  /// Полезные вспомогательные функции для работы с путями;
  /// </summary>
  public class PathUtil
  {
    /// <summary> 
    /// Символы, недопустимые в задаваемом пути
    /// </summary>
    public static char[] InvalidFileNameChars = new char[] { '*', '?', '"', '<', '>', '|' };

    /// <summary> 
    /// Символы, недопустимые в задаваемом пути с учетом двоеточия 
    /// </summary>
    public static char[] InvalidPathChars = new char[] { '*', '?', '"', '<', '>', '|', ':' };

    /// <summary>
    /// Символы, недопустимые в конце Path
    /// </summary>
    public static char[] TrimChars = new char[] { ' ', '.' };

    /// <summary>
    /// Символы, недопустимые в конце Url
    /// </summary>
    public static char[] Separators = new char[] { '\\', '/' };

    private PathUtil()
    {
    }

    #region [Проверка путей]

    /// <summary>
    /// Папка верхнего уровня (непосредственно в корне диска)
    /// </summary>
    public static string GetTopLevelFolder( string path )
    {
      // Climbs parents until the parent is the drive root; for C:\A\B\C this gives C:\A. A root
      // path is returned as it is.
      if( !IsRoot( path ) )
        while( Directory.GetParent( path ).FullName != Directory.GetDirectoryRoot( path ) )
          path = Directory.GetParent( path ).FullName;

      return path;
    }

    /// <summary>
    /// Является ли путь корнем диска (например, C:\)
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static bool IsRoot( string path )
    {
      // Exact string compare: "C:" or "c:\" is not counted as a root because GetDirectoryRoot
      // returns "C:\".
      return Directory.GetDirectoryRoot( path ) == path;
    }

    /// <summary>
    /// Путь не является системным?
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static bool IsNotSystemFolder( string path )
    {
      // An empty path counts as a system folder and is rejected before GetTopLevelFolder could
      // throw on it.
      return path == String.Empty ? false :
        !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.System ) ) );
    }

    /// <summary>
    /// Путь не является путём к файлам программ?
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static bool IsNotProgramFolder( string path )
    {
      return path == String.Empty ? false :
        !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.ProgramFiles ) ) )
        && !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.CommonProgramFiles ) ) )
        && !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData ) ) );
    }

    /// <summary>
    /// Путь не является рабочим?
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static bool IsNotUserFolder( string path )
    {
      return path == String.Empty ? false :
        !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.Personal ) ) )
        && !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.ApplicationData ) ) )
        && !IsSamePath( path, GetTopLevelFolder( Environment.GetFolderPath( Environment.SpecialFolder.Desktop ) ) );
    }

    /// <summary>
    /// Сравнение без учёта регистра и слэша на конце
    /// </summary>
    /// <param name="path1"></param>
    /// <param name="path2"></param>
    /// <returns></returns>
    public static bool IsSamePath( string path1, string path2 )
    {
      return NormalizePath( path1 ) == NormalizePath( path2 );
    }

    /// <summary>
    /// Путь приведённый к единому виду
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static string NormalizePath( string path )
    {
      // Null input throws here. Only one trailing slash is removed: "C:\A\\" becomes "c:\a\", and
      // "C:\" becomes "c:".
      string s = path.Replace( '/', '\\' );

      if( path != String.Empty && s.LastIndexOf( @"\" ) == s.Length - 1 )
        s = s.Substring( 0, s.Length - 1 );

      return s.ToLower();
    }
    #endregion

    #region [Работа с путями]

    /// <summary>
    /// Получаем родительский путь.
    /// </summary>
    public static string GetParentOrSelf( string path )
    {
      // A root has no parent, so it is returned itself instead of dereferencing a null parent.
      return IsRoot( path ) ? path : Directory.GetParent( path ).FullName;
    }


    #endregion

    /// <summary>
    /// Символы, недопустимые в конце Имени директории
    /// </summary>
    /// <returns></returns>
    public static char[] GetTrimChars()
    {
      return new char[] { ' ', '.' };
    }

    /// <summary>
    /// Проверка - оканчивается ли путь на символ,
    /// который отделяет название дректории от унарного префикса
    /// </summary>
    /// <param name="dir"></param>
    /// <returns></returns>
    public static bool EndsWithSeparator( string dir )
    {
      char[] invalidChars = new char[] { '\\', '/', ':' };
      // An empty string gives -1 == -1 and so counts as ending with a separator.
      return dir.LastIndexOfAny( invalidChars ) == dir.Length - 1;
    }

    /// <summary>
    /// Проверяет, нет ли в имени файла недопустимых символов и не оканчивается ли
    /// имя файла на символ, который недопустим в имени файла
    /// </summary>
    /// <param name="dirName"></param>
    /// <returns></returns>
    public static bool IsValidFileName( string dirName )
    {
      // Uses InvalidPathChars, so a colon is rejected too. Names ending in a space or a dot are
      // invalid, and an empty name also fails through -1 == -1.
      return dirName.IndexOfAny( PathUtil.InvalidPathChars ) < 0 && !( dirName.LastIndexOfAny( PathUtil.TrimChars ) == dirName.Length - 1 );
    }

    /// <summary>
    /// Удаляет из пути недопустимые символы
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static string RemoveInvalidFileNameChars( string path )
    {
      return ConversionHelper.RemoveChars( path, InvalidFileNameChars );
    }

    /// <summary>
    /// Преобразует путь к виду, съедобному для Windows
    /// </summary>
    /// <param name="dirName"></param>
    /// <returns></returns>
    public static string RemoveInvalidPathChars( string dirName )
    {
      return ConversionHelper.RemoveChars( dirName, InvalidPathChars );
    }

    /// <summary>
    /// Путь с двойными символами разделителями заменить на одиночные
    /// </summary>
    /// <param name="dirName"></param>
    /// <returns></returns>
    public static string NormalizeSlashes( string dirName )
    {
      return ConversionHelper.CollapseRepeats( dirName.Replace( '/', '\\' ), '\\' );
    }
  }
}
