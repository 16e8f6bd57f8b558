using System.Collections.Generic;
using System.Linq;

namespace MIRENOR.App.Domain
{
    /// <summary>
    /// Generic класс, содержащий множество данных различного типа.
    /// Используется для страниц данных.
    /// </summary>
    /// <typeparam name="T">Тип данных.</typeparam>
    class PagingData<T>
    {
        public int Offset { get; private set; }
        public int Count { get; private set; }
        public int TotalCount { get; private set; }
        public IEnumerable<T> Data { get; private set; }

        /// <summary>
        /// Конструктор для заполнения страницы данных.
        /// </summary>
        /// <param name="offset">Смещение относительно начала данных.</param>
        /// <param name="totalCount">Общее количество записей.</param>
        /// <param name="data">Данные.</param>
        public PagingData(int offset, int totalCount, IEnumerable<T> data)
        {
            Offset = offset;
            TotalCount = totalCount;

            // A null sequence is treated as an empty page so Data is never null.
            if (data != null)
            {
                // Count enumerates the sequence once here and Data keeps the same sequence, so a
                // lazy query is enumerated again by each later reader.
                Count = data.Count();
                Data = data;
            }
            else
            {
                Count = 0;
                Data = Enumerable.Empty<T>();
            }
        }
    }
}
