namespace MIRENOR.App.Core.ArgStart
{
    /// <summary>
    /// Аргументы запуска приложения.
    /// </summary>
    class MIRENORStartArgs
    {
        /// <summary>
        /// Демо-архив
        /// </summary>
        [ConsoleArg("--archive_path")]
        public string StartArchivePath { get; set; }

        /// <summary>
        /// Разрешено изменение архива
        /// </summary>
        [ConsoleArg("--change_archive")]
        public bool CanChangeArchive { get; set; } = true;
    }
}
