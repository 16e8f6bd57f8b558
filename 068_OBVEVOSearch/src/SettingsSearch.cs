namespace OBVEVO.Search
{
    /// <summary>
    /// Настройки поиска по ключевым словам
    /// </summary>
    public class SettingsSearch
    {
        /// <summary>
        /// Папка полнотекстовых файлов
        /// </summary>
        public string DirFM { get; set; }

        /// <summary>
        /// Папка индексных файлов
        /// </summary>
        public string DirIndex { get; set; }

        /// <summary>
        /// Same count as the top hits FileSearcher requests per search.
        /// </summary>
        public const int MAX_COUNT = 100;

        public SettingsSearch()
        {
        }
    }
}
