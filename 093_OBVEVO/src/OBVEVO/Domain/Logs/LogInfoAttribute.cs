/*
 * Attribute giving an enum member a stored database value and a display name.
 */
using System;

namespace OBVEVO.Domain.Logs
{
    public class LogInfoAttribute : Attribute
    {
        public string DatabaseValue { get; private set; } = string.Empty;

        public string VisibleName { get; private set; } = string.Empty;

        /// <summary>
        /// With one argument the visible name copies the database value, so both getters return the
        /// same text.
        /// </summary>
        public LogInfoAttribute(string databaseValue)
        {
            DatabaseValue = databaseValue;
            VisibleName = DatabaseValue;
        }

        public LogInfoAttribute(string databaseValue, string visibleName)
        {
            DatabaseValue = databaseValue;
            VisibleName = visibleName;
        }
    }
}
