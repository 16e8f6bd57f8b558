using System.Text;
namespace GARTARO.Data.CS.FedresursMessages
{
    /// <summary>
    /// Методы расширений для обработки (добавление строки в конец сообщения)
    /// </summary>
    public static class StringExtentios
    {
        /// <summary>
        /// Добавление точки в конец сообщения
        /// </summary>
        internal static string AddTrailingPeriod(this string text)
        {
            // Null and empty input come back unchanged, so the result may still be null and
            // callers must not assume a period was added.
            if (string.IsNullOrEmpty(text))
            {
                return text;
            }
            // Skipping text that already ends with a period keeps "Test." from becoming "Test..".
            if (text.EndsWith("."))
            {
                return text;
            }
            return text + ".";
        }
        /// <summary>
        /// Добавление запятой в конец сообщения
        /// </summary>
        public static void AppendWithComma(this StringBuilder sb, string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return;
            }
            // The separator goes only between items, so appending "A" then "B" to an empty builder
            // yields "A, B" with no leading comma.
            if (sb.Length > 0)
            {
                sb.Append(", ");
            }
            sb.Append(text);
        }
    }
}
