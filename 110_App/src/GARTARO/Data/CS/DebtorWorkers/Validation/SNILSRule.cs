/*
 * WPF validation rule for a SNILS number: null or empty input passes, otherwise every non-digit is
 * removed and the remaining digits go to CheckSNILS, which compares a weighted sum of the first
 * nine digits with the two digits after them.
 */
using System;
using System.Linq;
using System.Globalization;
using System.Windows.Controls;
using GARTARO.Data.CS.DebtorWorkers.Properties;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class SNILSRule : ValidationRule
    {
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (string.IsNullOrEmpty(value as string))
            {
                return new ValidationResult(true, null);
            }

            if (!(value is string))
            {
                throw new FormatException(Resources.errDataFormatText);
            }
            var input = value.ToString();
            // Separators are dropped first, so "123-456-789 64" is checked as "12345678964".
            if (CheckSNILS(new string(input.Where(c => char.IsDigit(c)).ToArray())))
            {
                return new ValidationResult(true, null);
            }
            return new ValidationResult(false, Resources.errValidSNILS);
        }

        /// <summary>
        /// Функция проверяет контрольное число СНИЛСа
        /// </summary>
        /// <param name="snils">Код СНИЛСа</param>
        /// <returns>Возвращает true если контрольное числа подходит или false если нет </returns>
        private bool CheckSNILS(String snils)
        {
            // Fewer than 11 digits fails; digits after the eleventh are ignored.
            if (snils.Length < 11 || snils.Any(c => !char.IsDigit(c)))
                return false;
            int[] digits = new int[9];
            digits[0] = Convert.ToInt32(snils[0].ToString());
            digits[1] = Convert.ToInt32(snils[1].ToString());
            digits[2] = Convert.ToInt32(snils[2].ToString());
            digits[3] = Convert.ToInt32(snils[3].ToString());
            digits[4] = Convert.ToInt32(snils[4].ToString());
            digits[5] = Convert.ToInt32(snils[5].ToString());
            digits[6] = Convert.ToInt32(snils[6].ToString());
            digits[7] = Convert.ToInt32(snils[7].ToString());
            digits[8] = Convert.ToInt32(snils[8].ToString());
            // The first nine digits are weighted 9 down to 1; for 123456789 the sum is
            // 9+16+21+24+25+24+21+16+9 = 165.
            int[] weight = new int[] { 9, 8, 7, 6, 5, 4, 3, 2, 1 };
            int sum = 0;
            for (int i = 0; i < weight.Length; i++)
                sum += digits[i] * weight[i];
            //Вычисляем контрольное число
            if (sum == 100 || sum == 101)
                sum = 0;
            // Sums of 100 or 101 have already become 0; sums above 101 are reduced modulo 101, a
            // remainder of 100 again becoming 0, and sums below 100 are kept. For 165 the result
            // is 165 % 101 = 64.
            if (sum > 101)
            {
                sum %= 101;
                if (sum == 100)
                    sum = 0;
            }

            //Сравниваем контрольные числа
            if (Convert.ToInt32(new string(snils.Skip(9).Take(2).ToArray())) == sum)  //проверяем на соответствие контрольного числа
                return true;
            // Digits ten and eleven, read as one number, must equal the result; in the example 64
            // matches, and any mismatch returns false here.
            return false;
        }
    }
}
