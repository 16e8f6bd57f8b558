using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Helpers
{
    /// <summary>
    /// Реализует сортировку по любому полю в моделе
    /// </summary>
    public static partial class SortHelper
    {
        /// <summary>
        /// Сортировка
        /// </summary>
        /// <typeparam name="T">Модель данных</typeparam>
        /// <typeparam name="TKey">Тип поля для сортировки</typeparam>
        /// <param name="source">Коллекция элементов</param>
        /// <param name="keySelector">Сортируемое поле</param>
        /// <param name="descending">Обратная сортировка</param>
        /// <param name="nullsLast">Нулевое значение - в начало или в конец</param>
        /// <returns></returns>
        public static IEnumerable<T> SortByField<T, TKey>(IEnumerable<T> source, System.Func<T, TKey> keySelector, bool descending = false, bool nullsLast = true)
        {
            // Passes identity as the last argument to an overload that takes an additional
            // selector.
            return SortByField(source, keySelector, descending, nullsLast, x => x);
        }

        /// <summary>
        /// Проверяет, что значение ключа задано (для строк - не пустое)
        /// </summary>
        /// <typeparam name="TKey">Тип значения</typeparam>
        /// <param name="value">Значение ключа</param>
        /// <returns></returns>
        private static bool HasValue<TKey>(TKey value)
        {
            if (value == null)
            {
                return false;
            }
            // Any non-string key counts as set once it is non-null; only strings can also be
            // blank.
            string text = value as string;
            return text == null || !string.IsNullOrWhiteSpace(text);
        }
    }
}
