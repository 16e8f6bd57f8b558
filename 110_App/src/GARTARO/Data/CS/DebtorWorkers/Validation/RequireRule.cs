/*
 * WPF validation rule that fails when the value is null or its text is empty or only whitespace,
 * and passes otherwise.
 */
using System.Globalization;
using System.Windows.Controls;
using GARTARO.Data.CS.DebtorWorkers.Properties;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class RequireRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
            {
                return new ValidationResult(false, Resources.errRequireText);
            }
            return new ValidationResult(true, null);
        }
    }
}
