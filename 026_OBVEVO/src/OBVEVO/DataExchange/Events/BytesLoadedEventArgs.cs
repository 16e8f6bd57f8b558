using System;

namespace OBVEVO.DataExchange.Events
{
    /// <summary>
    /// Класс хранит информацию о скачанных файлах
    /// </summary>
    public class BytesLoadedEventArgs : EventArgs
    {
        /// <summary>
        /// Путь
        /// </summary>
        private string path;
        /// <summary>
        /// Кол-во загруженных байт
        /// </summary>
        private long loadedCount;

        /// <summary>
        /// Путь
        /// </summary>
        public string Path { get => this.path; set => this.path = value; }

        /// <summary>
        /// Кол-во загруженных байт
        /// </summary>
        public long LoadedCount { get => this.loadedCount; set => this.loadedCount = value; }

        /// <summary>
        /// Ctor (1)
        /// </summary>
        /// <param name="path">Путь</param>
        /// <param name="bytesCount">Кол-во скачанных байт</param>
        public BytesLoadedEventArgs(string path, long bytesCount)
        {
            // No validation: path may be null and the count is not checked for being negative.
            this.Path           = path;
            this.LoadedCount    = bytesCount;
        }
    }
}
