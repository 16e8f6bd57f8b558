/*
 * WPF validation rule for an INN: null or empty input passes, text of exactly 10 or 12 characters
 * passes if it is all zeros or if FormValidation.ControlValidator.IsCheckDigitsValid accepts it,
 * and any other length fails with the length message.
 */
using System;
using System.Linq;
using System.Globalization;
using System.Windows.Controls;
using GARTARO.Data.CS.DebtorWorkers.Properties;
using AmaCore;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class INNRule : ValidationRule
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
            string input = value.ToString();
            if (input.Length == 10 || input.Length == 12)
            {
                // An all-zero value skips the check-digit test: ten zeros pass, while eleven zeros
                // fail on length.
                if (input.All(x => x == '0'))
                {
                    return new ValidationResult(true, null);
                }
                else if (!FormValidation.ControlValidator.IsCheckDigitsValid(input))
                {
                    return new ValidationResult(false, Resources.errValidINN);
                }
                else
                {
                    return new ValidationResult(true, null);
                }
            }

            return new ValidationResult(false, Resources.errINNLength);
        }
    }
}
