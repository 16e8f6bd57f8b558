/*
 * Reads template files as UTF-8 text through one shared in-memory cache keyed by path. An entry
 * expires after 30 seconds with no read, so edits to a file show up only once it has sat unread
 * for that long. The string overload throws for a missing file, while the FileInfo overload logs
 * the problem and returns an empty string.
 */
using log4net;
using System;
using System.IO;
using System.Runtime.Caching;
using System.Text;

namespace GARTARO.Documents.Utils
{
  internal static class FileReadHelper
  {
    #region Fields
    private static ILog _log = LogManager.GetLogger(typeof(FileReadHelper));
    /// <summary>
    /// Static, so every provider and thread shares it for the process lifetime.
    /// </summary>
    private static MemoryCache _fileCache = new MemoryCache("FileDocTemplateCache");

    private readonly static TimeSpan _slidingExpiration = TimeSpan.FromSeconds(30);
    #endregion

    #region Methods

    internal static string GetFileContent(string filePath)
    {
      // Checked before the cache, so a cached file that has since been deleted still throws.
      if (!File.Exists(filePath))
        throw new FileNotFoundException(nameof(filePath));

      _log.Debug($"Начали чтение файла '{filePath}'");

      if (!_fileCache.Contains(filePath))
      {
        var fileCache = string.Empty;
        try
        {
          fileCache = File.ReadAllText(filePath, Encoding.UTF8);
        }
        catch (Exception ex)
        {
          _log.Error($"Ошибка при попытке прочитать содержимое файла '{filePath}'");
          throw new Exception($"Произошла ошибка при попытке прочитать содержимое файла {filePath}", ex);
        }

        // Each read within 30 seconds renews the entry.
        _fileCache.Add(filePath, fileCache, new CacheItemPolicy()
        {
          SlidingExpiration = _slidingExpiration
        });
      }

      _log.Debug($"Закончили чтение файла '{filePath}'");

      return (string)_fileCache[filePath];
    }

    internal static string GetFileContent(this FileInfo file)
    {
      if (file == null)
        throw new ArgumentNullException(nameof(file));

      // Unlike the string overload, a missing file here is not an exception.
      if (!file.Exists)
      {
        _log.Error($"Файл {file.FullName} не найден!");
        return string.Empty;
      }

      return GetFileContent(file.FullName);
    }

    internal static bool FileExists(string filePath)
    {
      // The cache is checked first, so a file deleted while still cached counts as existing.
      return _fileCache.Contains(filePath) || File.Exists(filePath);
    }

    #endregion
  }
}
