using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Helpers
{
    /// <summary>
    /// Работа с датами для моделей на сервере
    /// </summary>
    public class XMLModelDateHelper
    {
        /// <summary>
        /// Возвращает дату в нужном формате для сериализации json на сервере
        /// </summary>
        /// <param name="date">Дата</param>
        /// <returns>Строка с датой</returns>
        public static string GetDateString(DateTime? date)
        {
            // A null date gives an empty string, and SetDate turns that back into null.
            if (!date.HasValue)
            {
                return string.Empty;
            }

            // The output is day.month.year with zero padding, for example 5 March 2024 gives
            // "05.03.2024". It always uses this order, whatever the culture.
            return string.Format("{0:00}.{1:00}.{2}", date.Value.Day, date.Value.Month, date.Value.Year);
        }

        /// <summary>
        /// Возвращает дату, полученную в результате десериализации json на сервере
        /// </summary>
        /// <param name="dateValue">Строковый вариант даты</param>
        /// <returns>Дата</returns>
        public static DateTime? SetDate(string dateValue)
        {
            if (!string.IsNullOrEmpty(dateValue))
            {
                // The dd.MM.yyyy strings from GetDateString are read in that fixed order, whatever
                // the culture. An unparsable string throws.
                return DateTime.ParseExact(dateValue, "d.M.yyyy", System.Globalization.CultureInfo.InvariantCulture);
            }

            return null;
        }
    }
}
