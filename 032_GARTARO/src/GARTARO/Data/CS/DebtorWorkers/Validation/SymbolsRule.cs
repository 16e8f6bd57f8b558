/*
 * WPF validation rule allowing letters of any script plus a configured set of extra characters;
 * AllowedChars parses a comma-separated list into that set, and Validate rejects any other
 * character. Non-string values pass.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class SymbolsRule : ValidationRule
    {
        private char[] _allowedChars;

        #region Свойства
        public string AllowedChars
        {
            set
            {
                // A space or a comma cannot be a plain list item, because spaces are stripped and
                // commas split the list, so they are written quoted as ' ' and ',' and appended
                // separately.
                var hasComma          = value.Contains("','");
                var hasSpace          = value.Contains("' '");
                // For example, "' ',-,." becomes "-,." after the removals and splits into "-" and
                // ".", and the space is appended below.
                var allowedCharsArray = value.Replace(" ", string.Empty)
                                             .Replace("'',", string.Empty)
                                             .Replace("',',", string.Empty)
                                             .Split(new[] {','});
                // Each item must be a single character, otherwise ArgumentOutOfRangeException is
                // thrown; the check is skipped when a quoted space or comma was found.
                if (allowedCharsArray.Any(t => t.Length == 0 || t.Length > 1) &&
                    !hasSpace                                 && !hasComma)
                {
                    throw new ArgumentOutOfRangeException();
                }

                _allowedChars =
                    allowedCharsArray.Select(t => t[0])
                        .ToArray();
                if (hasComma)
                {
                    _allowedChars = _allowedChars.Concat(new[] {','})
                        .ToArray();
                }

                if (hasSpace)
                {
                    _allowedChars = _allowedChars.Concat(new[] {' '})
                        .ToArray();
                }
            }
        }
        #endregion

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (!(value is string currentString))
            {
                return new ValidationResult(true, null);
            }

            // char.IsLetter accepts Cyrillic, Latin and other alphabets alike; digits count as
            // non-letters and must be listed to be allowed.
            if (currentString.Any(t => !char.IsLetter(t) && !_allowedChars.Contains(t)))
            {
                return new ValidationResult(false, "В строке существуют запрещенные символы");
            }

            return new ValidationResult(true, null);
        }
    }
}
