/*
 * A WPF validation rule for date text. Blank input passes only when CanBeEmpty is set. Otherwise
 * the text must parse with the current culture and lie within the optional MinDate and MaxDate
 * bounds.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Validation
{
    public class DateRule : ValidationRule
    {
        public bool CanBeEmpty { get; set; }

        public DateTime? MinDate { get; set; }

        public DateTime? MaxDate { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
			if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
			{
                if(CanBeEmpty)
                {
                    return new ValidationResult(true, null);
                }
				return new ValidationResult(false, "Невалидная дата");
			}
			DateTime date;
			if (DateTime.TryParse(value.ToString(), CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, out date))
			{
                // && binds tighter than ||, so each bound is checked only when set, and a date
                // equal to a bound still passes.
                if (MinDate != null && date < MinDate || MaxDate != null && date > MaxDate)
                {
                    return new ValidationResult(false, "Дата не входит в выбранный диапазон");
                }
                return new ValidationResult(true, null);
			}
			return new ValidationResult(false, "Невалидная дата");
        }
    }
}
