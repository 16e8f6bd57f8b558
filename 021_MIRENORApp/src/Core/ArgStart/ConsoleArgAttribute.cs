using System;

namespace MIRENOR.App.Core.ArgStart
{
    /// <summary>
    /// Аргумент запуска
    /// </summary>
    class ConsoleArgAttribute : Attribute
    {
        /// <summary>
        /// Создаёт атрибут "Аргумент запуска" со значением
        /// </summary>
        /// <param name="key">Ключ</param>
        public ConsoleArgAttribute (string key)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }
            // A key that starts with "-" and not "--" is parsed as taking its value from the next
            // argument, while "--" keys take "key=value" in the same argument.
            if (!key.StartsWith("-"))
            {
                throw new ArgumentException("Значение аргумента key должно начинаться с префикса \"-\" или \"--\".");
            }

            Key = key;
        }

        /// <summary>
        /// Ключ
        /// </summary>
        public string Key { get; private set; }
    }
}
