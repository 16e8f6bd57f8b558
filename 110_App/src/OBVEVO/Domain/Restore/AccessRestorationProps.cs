namespace OBVEVO.Domain.Restore
{
    /// <summary>
    /// Параметры восстановления данных из резервной копии
    /// </summary>
    public class AccessRestorationProps
    {
        /// <summary>
        /// Удалить текущие файлы из файловой системы
        /// </summary>
        public bool IsDeleteCurrentFilesInFS { get; set; } = true;

        /// <summary>
        /// Сохранить резервные копии файлов заново в файловую систему
        /// </summary>
        public bool IsSaveToFSFromReserv { get; set; } = true;

        /// <summary>
        /// Создавать резервную копию текущих данных
        /// </summary>
        public bool IsCreateCurrentDataBackup { get; set; } = true;
    }
}
