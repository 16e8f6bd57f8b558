using System.Collections.Generic;

namespace GARTARO.Data.CS.Maintenance.Models
{
    /// <summary>
    /// Страница данных списка.
    /// </summary>
    /// <typeparam name="T">Тип элемента списка.</typeparam>
    public class PagingData<T> where T : class
    {
        /// <summary>
        /// Элементы страницы.
        /// </summary>
        public IEnumerable<T> Data { get; set; }

        /// <summary>
        /// Смещение страницы.
        /// </summary>
        public int Offset { get; set; }

        /// <summary>
        /// Количество элементов на странице.
        /// </summary>
        public int Count { get; set; }

        /// <summary>
        /// Общее количество элементов.
        /// </summary>
        public int TotalCount { get; set; }
    }
}
