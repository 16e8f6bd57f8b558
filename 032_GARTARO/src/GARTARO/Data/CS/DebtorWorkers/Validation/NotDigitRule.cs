/*
 * WPF validation rule that rejects any string containing a digit; null and non-string values pass.
 */
using System.Globalization;
using System.Linq;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class NotDigitRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (!(value is string currentString))
            {
                return new ValidationResult(true, null);
            }

            // char.IsDigit matches any Unicode decimal digit, not only the ASCII digits 0 to 9.
            if (currentString.Any(t => char.IsDigit(t)))
            {
                return new ValidationResult(false, "В данном поле не должно быть цифр!");
            }
            return new ValidationResult(true, null);
        }
    }
}
