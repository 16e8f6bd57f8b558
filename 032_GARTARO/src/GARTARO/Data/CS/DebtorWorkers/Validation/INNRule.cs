/*
 * WPF validation rule for an INN field: blank input passes, and otherwise the text must be 10 or
 * 12 characters long and pass ValidationContext.ValidateINN.
 */
using OBVEVO.Common.Validation;
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class INNRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Null and non-string values also pass here, since the as-cast yields null for
            // anything that is not a string.
            if (string.IsNullOrEmpty(value as string)) //если строка пустая
            {
                return new ValidationResult(true, null);
            }
            if (!(value is string))
            {
                throw new FormatException("Данные должны быть текстом");
            }
            var originalInn = value.ToString();
            if (originalInn.Length == 10
                || originalInn.Length == 12)
            {
                // A 10- or 12-character string made only of zeros is accepted without calling the
                // checksum validator.
                if (originalInn.All(t => t == '0'))
                {
                    return new ValidationResult(true, null);
                }
                if (!ValidationContext.ValidateINN(originalInn))
                {
                    return new ValidationResult(false, "Не валидный ИНН!");
                }
                return new ValidationResult(true, null);
            }
            return new ValidationResult(false, "Поле должно содержать 10 или 12 символов!");
        }
    }
}
