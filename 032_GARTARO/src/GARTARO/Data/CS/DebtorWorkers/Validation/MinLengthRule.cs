/*
 * WPF validation rule enforcing a minimum length and, optionally, digits only; it can be switched
 * off through Enabled, and blank or non-string input always passes.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class MinLengthRule : ValidationRule
    {
        public int MinLength { get; set; }
        public bool MustBeDigits { get; set; }

        private bool _enabled = true;

        /// <summary>
        /// When false, Validate accepts every value without inspecting it.
        /// </summary>
        public bool Enabled { get => _enabled; set { _enabled = value; } }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (!_enabled)
            {
                return new ValidationResult(true, null);
            }
            else if (string.IsNullOrEmpty(value as string)) //если строка пустая
            {
                return new ValidationResult(true, null);
            }
            else if (!(value is string))
            {
                throw new FormatException("Данные должны быть текстом");
            }
            else
            {
                var currentString = value.ToString();
                // The digit check runs before the length check, so "12a" with MinLength 5 reports
                // the digits message rather than the length one.
                if (MustBeDigits)
                {
                   if (!currentString.All(t => char.IsDigit(t)))
                    {
                        return new ValidationResult(false, "Поле должно состоять из цифр!");
                    }
                }
                // Length is counted in characters: with MinLength 10, "12345" fails and
                // "1234567890" passes.
                if (currentString.Length < MinLength)
                {
                    return new ValidationResult(false, $"Поле должно содержать {MinLength} символов!");
                }
            }
            return new ValidationResult(true, null);
        }
    }
}
