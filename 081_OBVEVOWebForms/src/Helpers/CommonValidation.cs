/*
 * String extension checks for identifier formats: two recompute trailing check digits from
 * weighted digit sums, and one matches a fixed pattern. Each method returns only true or false,
 * and parse failures inside the checksum methods become false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace OBVEVO.WebForms.Helpers
{
    /// <summary>
    /// Расширение для строкового типа, реализующее логическую проверку строки на валидность идентификатора ИНН
    /// </summary>
    public static class CommonValidation
    {
        /// <summary>
        /// Проверяет является ли строка валидным идентификатором ИНН для организаций и/или ИНН для физических лиц
        /// </summary>
        public static bool IsValidInn(this string innString)
        {
            // Length picks the rule: 10 or 12 characters continue, and any other length is false.
            if ((innString.Length != 10) && (innString.Length != 12))
                return false;
            var innArray = new List<Int32>();
            try
            {
                // Each character is parsed on its own, so any non-digit throws and the catch
                // returns false.
                innArray.AddRange(innString.Select(t => Int32.Parse(t.ToString())));
                if (innString.Length == 10)
                {
                    // Weights 2,4,10,3,5,9,4,6,8 are applied, then mod 11 and mod 10. For
                    // 1234567894 the sum is 279 and 279 % 11 = 4, so the last digit 4 passes.
                    var controlSumm = (2 * innArray[0] + 4 * innArray[1] + 10 * innArray[2] +
                        3 * innArray[3] + 5 * innArray[4] + 9 * innArray[5] +
                        4 * innArray[6] + 6 * innArray[7] + 8 * innArray[8]) % 11 % 10;
                    return (innArray[9] == controlSumm);
                }

                var controlSummInn11 = (7 * innArray[0] + 2 * innArray[1] + 4 * innArray[2] + 10 * innArray[3] +
                        3 * innArray[4] + 5 * innArray[5] + 9 * innArray[6] +
                        4 * innArray[7] + 6 * innArray[8] + 8 * innArray[9]) % 11 % 10;
                // The sum for the 12th digit includes the 11th digit, so both check digits must be
                // right for a true result.
                var controlSummInn12 = (3 * innArray[0] + 7 * innArray[1] + 2 * innArray[2] + 4 * innArray[3] + 10 * innArray[4] +
                        3 * innArray[5] + 5 * innArray[6] + 9 * innArray[7] +
                        4 * innArray[8] + 6 * innArray[9] + 8 * innArray[10]) % 11 % 10;
                return ((innArray[10] == controlSummInn11) && (innArray[11] == controlSummInn12));
            }
            catch (Exception)
            { return false; }
        }

        /// <summary>
        /// Проверяет является ли строка валидным идентификатором КПП
        /// </summary>
        public static bool IsValidKpp(this string kppString)
        {
            // Nine characters: four digits, two digits or uppercase Latin letters, then three
            // digits. \z also rejects a trailing newline, and lowercase letters fail.
            var regex = new Regex(@"^\d{4}[\dA-Z][\dA-Z]\d{3}\z");
            return (regex.IsMatch(kppString));
        }

        /// <summary>
        /// Проверяет является ли строка валидным идентификатором ОГРН
        /// </summary>
        public static bool IsValidOgrn(this string ogrnString)
        {
            if ((ogrnString.Length != 13) && (ogrnString.Length != 15))
                return false;
            try
            {
                var ogrnLong = Int64.Parse(ogrnString);
                if (ogrnString.Length == 13)
                {
                    // Dividing by 10d keeps the first twelve digits as the whole part, and Floor
                    // drops the fraction after % 11. For 1234567890127, 123456789012 % 11 = 7,
                    // which matches the last digit. A remainder of 10 counts as 0.
                    var ostatOgrn = (int)Math.Floor((ogrnLong / 10d) % 11);
                    var checkedControl = (ostatOgrn == 10) ? 0 : ostatOgrn;
                    return (Int32.Parse(ogrnString.Substring(12, 1)) == checkedControl);
                }
                // For 15 digits the first fourteen are taken mod 13, then mod 10, and compared
                // with the last digit.
                var currentControl = (int)Math.Floor((ogrnLong / 10d) % 13) % 10;
                return (Int32.Parse(ogrnString.Substring(14, 1)) == currentControl);
            }
            catch (Exception)
            { return false; }
        }
    }
}
