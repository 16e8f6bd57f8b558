using qualavik.obledor.seed;
using System;
using System.IO.Compression;

namespace valvinia.mod.obledor.bind_ama
{
    /// <summary>
    /// Вспомогательный класс для создания и преобразования имен файлов и архивов.
    /// </summary>
    internal static class FileNameHelper
    {
        #region Константы имён файлов

        private const string APP_DOC_SKB_NAME = "заявление_об_использовании_эл_адреса";

        #endregion Константы имён файлов

        #region Имена файлов

        /// <summary>
        /// The extension is appended as given, so it must include the leading dot, e.g. ".pdf".
        /// </summary>
        internal static string GetAppDocSKBName(string extension)
        {
            return APP_DOC_SKB_NAME + extension;
        }

        #endregion Имена файлов

        #region Имя архива заявки

        /// <summary>
        /// Генерирует имя файла архива заявки в формате YYYY_MM_DD_заявка_спецсчета.zip
        /// </summary>
        /// <param name="date">Дата, которая будет включена в имя файла архива</param>
        /// <returns>Имя файла архива в формате YYYY_MM_DD_заявка_спецсчета.zip</returns>
        internal static string GetApplicationZipName(DateTime date)
        {
            // Month and day are zero-padded: 7 Jan 2024 gives "2024_01_07_заявка_спецсчета.zip".
            // The year is not padded.
            return $"{date.Year}_{date.Month:D2}_{date.Day:D2}_заявка_спецсчета.zip";
        }

        #endregion Имя архива заявки
    }
}
