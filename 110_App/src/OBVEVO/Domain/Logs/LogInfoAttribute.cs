using System;

namespace OBVEVO.Domain.Logs
{
    /// <summary>
    /// Marks enum members with the text stored in the database and the text shown to users.
    /// </summary>
    public class LogInfoAttribute : Attribute
    {
        /// <summary>
        /// Значение в БД
        /// </summary>
        public string DatabaseValue { get; private set; } = string.Empty;
        /// <summary>
        /// Видимое имя
        /// </summary>
        public string VisibleName { get; private set; } = string.Empty;

        /// <param name="databaseValue"> Задать одинаковый для базы и имени</param>
        public LogInfoAttribute(string databaseValue)
        {
            DatabaseValue = databaseValue;
            // Copies DatabaseValue, so with this constructor both properties are always equal.
            VisibleName = DatabaseValue;
        }
        /// <param name="databaseValue"> Определить различный для базы и имени</param>
        public LogInfoAttribute(string databaseValue, string visibleName)
        {
            DatabaseValue = databaseValue;
            VisibleName = visibleName;
        }
    }

}
