namespace DataAccess
{
    using System.Collections.Generic;

    /// <summary>
    /// Источник данных из xlsx.
    /// </summary>
    internal class PagedResult<T>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PagedResult{T}"/> class.
        /// </summary>
        public PagedResult()
        {
            // Data starts as an empty list so callers can add rows without a null check;
            // TotalCount counts all file rows, not just this page.
            this.Data = new List<T>();
        }

        /// <summary>
        /// Получает или задает данные, извлеченные из excel-файла
        /// </summary>
        public List<T> Data { get; set; }

        /// <summary>
        /// Получает или задает всего строк в excel-файле (для пагинации)
        /// </summary>
        public int TotalCount { get; set; }

        /// <summary>
        /// Получает или задает индекс строки заголовка для excel-файла
        /// </summary>
        public int HeaderRowIndex { get; set; }
    }
}
