/*
 * WPF validation rule that fails when the value is null or its ToString text is empty or
 * whitespace; any other value passes.
 */
using System.Globalization;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class RequireRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
                return new ValidationResult(false, "Поле должно быть заполнено!");
            return new ValidationResult(true, null);
        }
    }
}
