/*
 * WPF validation rule that rejects text containing any character that is neither a letter nor in a
 * configured set. The set is given as a comma-separated string through AllowedCharacters. Marker
 * strings in that string add a comma or a space, which could not otherwise be written as list
 * items. Validate accepts any value that is not a string.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Controls;
    using App.Resources;

    public class SymbolsRule : ValidationRule
    {
        private char[] allowedSymbols;

        public string AllowedCharacters
        {
            set
            {
                // Markers are detected before the escapes are stripped, so their presence still
                // adds ',' or ' ' below.
                var hasCommaSeparators = value.Contains(StringTable.CommaSeparatorMarker());
                var hasSpaceSeparators = value.Contains(StringTable.SpaceSeparatorMarker());
                var symbols = value.Replace(StringTable.BlankSeparator(), string.Empty).Replace(StringTable.CommaSeparatorEscape(), string.Empty)
                    .Replace(StringTable.SpaceSeparatorEscape(), string.Empty).Split(',');
                // Each piece must be exactly one character, unless a marker was present; in that
                // case this check is skipped.
                if (symbols.Any(x => x.Length == 0 || x.Length > 1) && !hasSpaceSeparators && !hasCommaSeparators)
                {
                    throw new ArgumentOutOfRangeException();
                }

                allowedSymbols = symbols.Select(x => x[0]).ToArray();

                if (hasCommaSeparators)
                {
                    allowedSymbols = allowedSymbols.Concat(new[] { ',' }).ToArray();
                }

                if (hasSpaceSeparators)
                {
                    allowedSymbols = allowedSymbols.Concat(new[] { ' ' }).ToArray();
                }
            }
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (!(value is string strValue))
            {
                return new ValidationResult(true, null);
            }

            // Fails on the first offending character; for example, "ab-1" fails unless both '-'
            // and '1' are allowed.
            if (strValue.Any(IsContain))
            {
                return new ValidationResult(false, StringTable.ForbiddenSymbolsMessage());
            }

            return new ValidationResult(true, null);
        }

        private bool IsContain(char ch)
        {
            // Digits are not letters, so they must be listed to be allowed.
            return !char.IsLetter(ch) && !allowedSymbols.Contains(ch);
        }
    }
}
