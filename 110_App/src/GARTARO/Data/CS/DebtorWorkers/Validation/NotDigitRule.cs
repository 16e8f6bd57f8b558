/*
 * WPF validation rule that rejects text containing any digit; null, non-string values and an empty
 * string pass.
 */
using System;
using System.Linq;
using System.Globalization;
using System.Windows.Controls;
using GARTARO.Data.CS.DebtorWorkers.Properties;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class NotDigitRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            var userName = value as string;

            if (userName == null) return new ValidationResult(true, null);
            // Char.IsDigit also accepts Unicode decimal digits outside 0–9.
            if (userName.Any(c => Char.IsDigit(c)))
            {
                return new ValidationResult(false, Resources.errNotDigit);
            }
            return new ValidationResult(true, null);
        }
    }
}
