/*
 * WPF validation rule enforcing a minimum length, optionally on digits-only text; when IsEnabled
 * is false, or the value is null or empty, it passes without any check.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;
using GARTARO.Data.CS.DebtorWorkers.Properties;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class MinLengthRule : ValidationRule
    {
        private int minLength;

        private bool requireDigits;

        private bool isEnabled = true;

        public int MinLength { get => minLength; set => minLength = value; }

        public bool RequireDigits { get => requireDigits; set => requireDigits = value; }

        public bool IsEnabled { get => isEnabled; set => isEnabled = value; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (!isEnabled)
            {
                return new ValidationResult(true, null);
            }

            // Empty input passes whatever MinLength is, so this rule alone does not make a field
            // mandatory.
            if (string.IsNullOrEmpty(value as string))
            {
                return new ValidationResult(true, null);
            }

            if (!(value is string))
            {
                throw new FormatException(Resources.errDataFormatText);
            }
            string input = value.ToString();

            // The digit check runs before the length check, so with RequireDigits on, "12a"
            // reports the digit error even when it is also too short.
            if (RequireDigits)
            {
                if (!input.All(c => Char.IsDigit(c))) // Проверяем, что строка состоит только из цифр
                {
                    return new ValidationResult(false, Resources.errDigitRequired);
                }
            }

            // MinLength defaults to 0, so any non-empty text passes unless it is set. With
            // MinLength 5, "1234" fails and the message is formatted with 5.
            if (input.Length < MinLength)
            {
                return new ValidationResult(false, string.Format(Resources.errValueTooShort, MinLength));
            }

            return new ValidationResult(true, null);
        }
    }
}
