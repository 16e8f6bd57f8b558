using System;
using System.IO;
using System.IO.Compression;

namespace valvinia.evrono.Classes
{
    /// <summary>
    /// Вспомогательный класс для работы с ZIP архивами
    /// </summary>
    public static class ZipHelper
    {
        /// <summary>
        /// Создает ZIP архив из содержимого папки.
        /// Перезаписывает файл, если он уже существует.
        /// </summary>
        public static void CreateZipFromDirectory(string sourceDirectory, string outputZipPath)
        {
            sourceDirectory = Utils.NormalizePath(sourceDirectory);
            outputZipPath = Utils.NormalizePath(outputZipPath);
            
            if (!Directory.Exists(sourceDirectory))
            {
                throw new DirectoryNotFoundException($"Папка не найдена: {sourceDirectory}");
            }

            // Удаляем существующий ZIP, если есть
            if (File.Exists(outputZipPath))
            {
                File.Delete(outputZipPath);
            }

            ZipFile.CreateFromDirectory(sourceDirectory, outputZipPath, CompressionLevel.Optimal, false);
        }

        /// <summary>
        /// Распаковывает ZIP архив в папку.
        /// Перезаписывает существующие файлы, если overwrite = true
        /// </summary>
        public static void ExtractZipToDirectory(string zipPath, string extractDirectory, bool overwrite = true)
        {
            zipPath = Utils.NormalizePath(zipPath);
            extractDirectory = Utils.NormalizePath(extractDirectory);
            
            if (!File.Exists(zipPath))
            {
                throw new FileNotFoundException($"Архив не найден: {zipPath}");
            }

            // Создаем папку, если её нет
            Directory.CreateDirectory(extractDirectory);

            if (overwrite)
            {
                // Для перезаписи файлов распаковываем записи по одной
                using (ZipArchive archive = ZipFile.OpenRead(zipPath))
                {
                    foreach (ZipArchiveEntry entry in archive.Entries)
                    {
                        // Преобразуем forward slashes в backslashes для Windows
                        string entryFullName = entry.FullName.Replace('/', Path.DirectorySeparatorChar);
                        // Entries with a rooted path, an empty path or a ".." segment stop the
                        // whole extraction. Files already written stay on disk.
                        if (!IsEntryInsideDirectory(entryFullName))
                        {
                            throw new IOException($"Запись архива указывает за пределы папки распаковки: {entry.FullName}");
                        }
                        string destinationPath = Path.Combine(extractDirectory, entryFullName);
                        string destinationDir = Path.GetDirectoryName(destinationPath);
                        
                        if (!string.IsNullOrEmpty(destinationDir))
                        {
                            Directory.CreateDirectory(destinationDir);
                        }

                        // Пропускаем папки (entry.Name пустой для папок)
                        if (!string.IsNullOrEmpty(entry.Name))
                        {
                            entry.ExtractToFile(destinationPath, true); // true = overwrite
                        }
                    }
                }
            }
            else
            {
                ZipFile.ExtractToDirectory(zipPath, extractDirectory);
            }
        }

        /// <summary>
        /// Проверяет, что относительный путь записи архива не выходит за пределы папки распаковки
        /// </summary>
        private static bool IsEntryInsideDirectory(string entryFullName)
        {
            if (string.IsNullOrEmpty(entryFullName) || Path.IsPathRooted(entryFullName))
                return false;

            foreach (string segment in entryFullName.Split(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            {
                if (segment.Trim().Trim('.').Length == 0 && segment.Contains(".."))
                    return false;
            }

            return true;
        }
    }
}
