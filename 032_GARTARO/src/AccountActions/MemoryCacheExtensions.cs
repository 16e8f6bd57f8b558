namespace AccountActions
{
    using System;
    using System.Runtime.Caching;

    /// <summary>
    /// Методы расширения для чтения и записи в MemoryCache
    /// </summary>
    internal static class MemoryCacheExtensions
    {
        /// <summary>
        /// Продолжительность хранения данных.
        /// </summary>
        private static readonly TimeSpan DefaultExpiration = TimeSpan.FromSeconds(60);

        /// <summary>
        /// Сохраняет значение в кэш по типу <see cref="T"/>.
        /// </summary>
        /// <typeparam name="T">Тип записываемых данных.</typeparam>
        /// <param name="cache">Объект кэширования.</param>
        /// <param name="value">Записываемые данные.</param>
        /// <param name="expiration">Продолжительность хранения данных. По умолчанию 60 секунд.</param>
        public static void Set<T>(this MemoryCache cache, T value, TimeSpan? expiration = null)
        {
            cache.Add(typeof(T).Name, value, new CacheItemPolicy { SlidingExpiration = expiration ?? DefaultExpiration });
        }

        /// <summary>
        /// Получает данные из кэша по типу <see cref="T"/>.
        /// </summary>
        /// <typeparam name="T">Тип данных.</typeparam>
        /// <param name="cache">Объект кэширования.</param>
        /// <returns>Данные, если он имеется, в противном случае null.</returns>
        public static T Get<T>(this MemoryCache cache)
        {
            var key = typeof(T).Name;
            return !cache.Contains(key) ? default(T) : (T)cache[key];
        }

        /// <summary>
        /// Получает данные из кэша по типу <see cref="T"/>.
        /// </summary>
        /// <typeparam name="T">Тип данных.</typeparam>
        /// <param name="cache">Объект кэширования.</param>
        /// <param name="factory">Делегат, который создаёт новые данные, если они не содержаться в кэше</param>
        /// <returns>Запрашиваемые данные.</returns>
        public static T GetOrCreate<T>(this MemoryCache cache, Func<T> factory)
        {
            var value = Get<T>(cache);

            if (value != null)
            {
                return value;
            }

            Set<T>(cache, factory());

            return Get<T>(cache);
        }
    }
}
