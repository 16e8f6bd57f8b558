/*
 * WPF validation rule for date input: blank input passes only when AllowEmpty is set, other text
 * must parse as a date, and a parsed date must fall within the optional MinDate and MaxDate
 * bounds.
 */
using System;
using System.Globalization;
using System.Windows.Controls;
using GARTARO.Data.CS.DebtorWorkers.Properties;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class DateRule : ValidationRule
    {
        private bool allowEmpty;
        private DateTime? minDate;
        private DateTime? maxDate;

        public bool AllowEmpty { get => allowEmpty; set => allowEmpty = value; }

        public DateTime? MinDate { get => minDate; set => minDate = value; }

        public DateTime? MaxDate { get => maxDate; set => maxDate = value; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
            {
                if (AllowEmpty)
                {
                    return new ValidationResult(true, null);
                }
                return new ValidationResult(false, Resources.errDateText);
            }
            DateTime date;
            // The cultureInfo argument is not used; parsing follows CultureInfo.CurrentCulture, so
            // accepted formats change with the thread's culture.
            if (!DateTime.TryParse(value.ToString(), System.Globalization.CultureInfo.CurrentCulture, DateTimeStyles.None, out date))
            {
                return new ValidationResult(false, Resources.errDateText);
            }
            // Both bounds are inclusive and a null bound leaves that side open; a date equal to
            // MinDate passes.
            if ((MinDate != null && date < MinDate) || (MaxDate != null && date > MaxDate))
            {
                return new ValidationResult(false, Resources.errWrongDate);
            }
            return new ValidationResult(true, null);
        }
    }
}
