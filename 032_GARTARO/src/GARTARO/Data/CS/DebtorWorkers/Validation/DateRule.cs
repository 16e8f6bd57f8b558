/*
 * WPF validation rule for date text: blank input passes or fails depending on CanBeEmpty, and any
 * other text must parse as a date and fall within the optional MinDate and MaxDate bounds.
 */
using System;
using System.Globalization;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers.Validation
{
    public class DateRule : ValidationRule
    {
        #region Свойства
        public bool CanBeEmpty { get; set; }
        public DateTime? MinDate { get; set; }
        public DateTime? MaxDate { get; set; }
        #endregion

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Null and whitespace-only text both count as blank.
            if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
            {
                //в данном случаем нужно смотреть результат проверки пустоты
                if (CanBeEmpty)
                {
                    return new ValidationResult(true, null);
                }
                else
                {
                    return new ValidationResult(false, "Невалидная дата");
                }
            }
            else
            {
                // Parsing uses the current thread culture rather than the cultureInfo argument, so
                // the accepted format follows the machine's regional settings.
                if (DateTime.TryParse(value.ToString(), CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime date))
                {
                    // Both bounds are inclusive and compare full date and time, so with MaxDate at
                    // midnight of a day, a value with a later time on that same day is rejected.
                    if ((MinDate != null && date < MinDate) || (MaxDate != null && date > MaxDate))
                    {
                        return new ValidationResult(false, "Дата не входит в выбранный диапазон");
                    }
                    return new ValidationResult(true, null);
                }
                else
                {
                    return new ValidationResult(false, "Невалидная дата");
                }
            }
        }

    }
}
