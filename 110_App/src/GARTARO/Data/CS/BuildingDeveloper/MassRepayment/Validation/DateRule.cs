/*
 * Validates a bound date string: empty input passes only when allowEmpty is set, and other input
 * must parse as a date and fall within the optional inclusive bounds, so a value equal to minDate
 * or maxDate passes. Missing and unparsable input share the StringTable.caj() message, while
 * out-of-range dates get StringTable.caK().
 */
using System;
using System.Globalization;
using System.Windows.Controls;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Validation
{
    public class DateRule : ValidationRule
    {
        /// <summary>
        /// Defaults to false, so an empty value fails unless SetAllowEmpty(true) is called.
        /// </summary>
        private bool allowEmpty;
        /// <summary>
        /// A null bound leaves that side unchecked.
        /// </summary>
        private DateTime? minDate;
        private DateTime? maxDate;

        public bool GetAllowEmpty()
        {
            return allowEmpty;
        }

        public void SetAllowEmpty(bool value) 
        {
            allowEmpty = value;
        }

        public DateTime? GetMinDate()
        {
            return minDate;
        }

        public void SetMinDate(DateTime? value)
        {
            minDate = value;
        }

        public DateTime? GetMaxDate()
        {
            return maxDate;
        }

        public void SetMaxDate(DateTime? value)
        {
            maxDate = value;
        }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
            {
                if (GetAllowEmpty())
                {
                    return new ValidationResult(true, null);
                }

                return new ValidationResult(false, App.Resources.StringTable.caj());
            }

            // Parses with CultureInfo.CurrentCulture and ignores the cultureInfo argument, so
            // results follow the thread's culture, as the control's Language does.
            if (DateTime.TryParse(value.ToString(), CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime date))
            {
                // проверка минимальной даты
                if (GetMinDate() != null && date < GetMinDate()) { return new ValidationResult(false, App.Resources.StringTable.caK()); }

                // проверка максимальной даты
                if (GetMaxDate() != null && date > GetMaxDate()) { return new ValidationResult(false, App.Resources.StringTable.caK()); }

                return new ValidationResult(true, null);
            }

            return new ValidationResult(false, App.Resources.StringTable.caj());
        }
    }
}
