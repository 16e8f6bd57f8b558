namespace OBVEVO.Search
{
    /// <summary>
    /// Аргументы для запроса на поиск
    /// </summary>
    public class SearchArgs
    {
        /// <summary>
        /// Запрос
        /// </summary>
        public string Query { get; protected set; }
        /// <summary>
        /// Группы
        /// </summary>
        public SearchResultGroup[] Groups { get; protected set; }
        /// <summary>
        /// Search
        /// </summary>
        /// <param name="query">Пользовательский запрос</param>
        /// <param name="group">Group</param>
        public SearchArgs(string query, SearchResultGroup group)
            : this(query, new[] { group })
        {
        }
        /// <summary>
        /// Groups are searched in array order, and their results are concatenated.
        /// </summary>
        public SearchArgs(string query, SearchResultGroup[] group)
        {
            Query = query;
            Groups = group;
        }
    }
}
