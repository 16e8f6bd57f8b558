/*
 * WPF validation rule checking the control number of an 11-digit identifier: non-digit characters
 * are stripped from the text and the remaining digits go to CheckNumber, while blank input passes.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class SNILSRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (string.IsNullOrEmpty(value as string)) //если строка пустая
            {
                return new ValidationResult(true, null);
            }
            if (!(value is string))
            {
                throw new FormatException("Данные должны быть текстом");
            }
            var originalString = value.ToString().ToCharArray();
            // Separators such as dashes and spaces are dropped, so "112-233-445 95" is checked as
            // "11223344595".
            var digits = originalString.Where(t => char.IsDigit(t)).ToArray();
            if (CheckNumber(new string(digits)))
            {
                return new ValidationResult(true, null);
            }
            return new ValidationResult(false, "Контрольное число не верно!");
        }

        private bool CheckNumber(string numbers)
        {
            // Fewer than 11 digits fails; any digits beyond the eleventh are ignored.
            if (numbers.Length < 11 || numbers.Any(t => !char.IsDigit(t)))
                return false;
            else
            {
                int[] digits =
                {
                    Convert.ToInt32(numbers[0].ToString()),
                    Convert.ToInt32(numbers[1].ToString()),
                    Convert.ToInt32(numbers[2].ToString()),
                    Convert.ToInt32(numbers[3].ToString()),
                    Convert.ToInt32(numbers[4].ToString()),
                    Convert.ToInt32(numbers[5].ToString()),
                    Convert.ToInt32(numbers[6].ToString()),
                    Convert.ToInt32(numbers[7].ToString()),
                    Convert.ToInt32(numbers[8].ToString())
                };
                var i = 9;
                var query = 0;
                // Weights run from 9 down to 1 over the first nine digits; for 112233445 the sum
                // is 9+8+14+12+15+12+12+8+5 = 95.
                foreach (var item in digits)
                {
                    query += item * i--;
                }

                // A sum of 100 or 101 maps to 0; a sum below 100 is used as it is.
                if (query == 100 || query == 101)
                {
                    query = 0;
                }

                // Larger sums are reduced modulo 101, and a remainder of 100 is again mapped to 0;
                // for example, 202 gives 0.
                if (query > 101)
                {
                    query %= 101;
                    if (query == 100)
                    {
                        query = 0;
                    }
                }

                // Digits ten and eleven, read as one two-digit number, must equal the computed
                // value, which is 95 in the example above.
                return Convert.ToInt32(new string(numbers.Skip(9).Take(2).ToArray())) == query;
            }
        }
    }
}
