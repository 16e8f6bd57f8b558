namespace OBVEVO.Domain.Restore
{
    /// <summary>
    /// There are no JsonProperty attributes, so the C# names are the JSON keys. All steps default
    /// to true, and each must be switched off explicitly.
    /// </summary>
    public class AccessRestorationProps
    {
        /// <summary>
        /// Создавать резервную копию данных из БД
        /// </summary>
        public bool IsCreateCurrentDataBackup { get; set; } = true;

        /// <summary>
        /// Удалять текущие файлы из ФС
        /// </summary>
        public bool IsDeleteCurrentFilesInFS { get; set; } = true;

        /// <summary>
        /// Сохранять в ФС из резервной БД
        /// </summary>
        public bool IsSaveToFSFromReserv { get; set; } = true;
    }
}
