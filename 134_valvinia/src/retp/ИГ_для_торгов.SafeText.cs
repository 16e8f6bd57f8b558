using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace valvinia.retp
{
    /// <summary>
    /// ИГ для торгов
    /// </summary>
    public static partial class ИГ_для_торгов
    {
        /// <summary>
        /// Получить текст безопасно
        /// </summary>
        /// <param name="text">Исходный текст</param>
        /// <returns>Итоговый текст</returns>
        private static string получить_текст_безопасно(string text)
        {
            // Null and whitespace-only input both come back as an empty string, never null.
            text = text?.Trim();
            if (!String.IsNullOrEmpty(text))
            {
                return text;
            }
            return String.Empty;
        }

        private static string получить_текст_из_словаря(string name, IEnumerable<KeyValuePair<string, string>> list, string pairSplitter = " ")
        {
            var strbld = new StringBuilder();
            name = получить_текст_безопасно(name);
            if (!String.IsNullOrEmpty(name))
            {
                strbld.Append(name);
            }
            foreach (var item in list)
            {
                var value = получить_текст_безопасно(item.Value);
                if(!String.IsNullOrEmpty(value))
                {
                    // Values listed in _endPrefixes are skipped with their key, so "not charged"
                    // entries never reach the sentence.
                    if (!_endPrefixes.Contains(value.Trim()))
                    {
                        // The separator goes only between parts, so the text never begins with a
                        // comma, even when the name is empty.
                        if (strbld.Length > 0)
                        {
                            strbld.Append(", ");
                        }
                        strbld.Append(item.Key + pairSplitter + value);
                    }
                }
            }
            // The period is added even when nothing was appended, so an empty name and list give
            // ".".
            strbld.Append(".");
            return strbld.ToString();
        }

        private static string полностью_взыскана_сумма_долга(dynamic json)
        {
            object resultValue;
            json.TryGetValue("isSalePaid", out resultValue);
            // Only a real boolean true adds the note; a missing key or a string "true" gives an
            // empty string.
            return resultValue is bool && (bool)resultValue ? " (полностью взыскана сумма долга)" : String.Empty;
        }

        private static string нулевая_стоимость_дебиторки(dynamic json)
        {
            object value;
            json.TryGetValue("cost", out value);
            if (value is String || value is Int32 ||  value is Double)
            {
                // Any string, int or double whose text is not a number, such as "abc", parses to
                // 0, so it is reported as a zero cost.
                Decimal n, result = Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out n) ? n : 0;
                return (result == 0 ? " (текущая стоимость 0 рублей)" : String.Empty) + полностью_взыскана_сумма_долга(json);
            }
            return String.Empty;
        }
        /// <summary>
        /// Показывает, не включен ли объект в конкурсную массу
        /// </summary>
        /// <param name="json">Словарь</param>
        /// <returns>Текст</returns>
        private static string не_включен_в_КМ(dynamic json)
        {
            object res;
            json.TryGetValue("not_included", out res);
            // The suffixes always come in a fixed order: not included, then zero cost, then debt
            // collected, because each helper appends the next one's text.
            return (res is bool && (bool)res ? " (не включен в конкурсную массу)" : String.Empty) + нулевая_стоимость_дебиторки(json);
        }

        /// <summary>
        /// Списан ли объект
        /// </summary>
        /// <param name="item">Объект</param>
        /// <returns>Текст</returns>
        private static string списан_ли_объект(dynamic item)
        {
            // is_write_off must convert to bool at run time, or the dynamic call throws; unlike
            // the dictionary helpers, a missing member is not tolerated.
            return item.is_write_off ? " (списан)" : String.Empty;
        }

        /// <summary>
        /// Одобрено ли оставление за залоговым кредитором
        /// </summary>
        /// <param name="item">Объект</param>
        private static string оставлен_ли_за_залоговым_кредитором(dynamic item)
        {
            var res = item.owned_by_mortgagee ? " (оставлен за залоговым кредитором)" : String.Empty;
            return res + списан_ли_объект(item);
        }

        /// <summary>
        /// Исключен ли объект
        /// </summary>
        /// <param name="item">Объект</param>
        private static string исключен_ли_объект(dynamic item)
        {
            return item.item_exclude ? " (объект исключен из конкурсной массы)" : String.Empty;
        }
    }
}
