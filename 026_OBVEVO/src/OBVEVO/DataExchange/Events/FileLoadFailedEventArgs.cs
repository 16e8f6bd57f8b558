using System;

namespace OBVEVO.DataExchange.Events
{
    /// <summary>
    /// Класс хранит информацию о битом файле
    /// </summary>
    public class FileLoadFailedEventArgs : DataExchangeImportExceptionEventArgs
    {
        /// <summary>
        /// Путь к битому файлу
        /// </summary>
        private string filePath;

        /// <summary>
        /// Путь к битому файлу
        /// </summary>
        public string FilePath { get => this.filePath; set => this.filePath = value; }
        /// <summary>
        /// Ctor (1)
        /// </summary>
        /// <param name="filepath">Путь к битому файлу</param>
        /// <param name="error">Обработанная ошибка</param>
        public FileLoadFailedEventArgs(string filepath, Exception error)
            : base(error)
        {
            // FilePath is set; the error was already stored by the base constructor.
            this.FilePath   = filepath;
            // Repeats the assignment the base constructor already made, with the same value.
            this.Error      = error;
        }
    }
}
