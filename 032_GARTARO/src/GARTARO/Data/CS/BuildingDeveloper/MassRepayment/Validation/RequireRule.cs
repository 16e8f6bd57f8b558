/*
 * A WPF validation rule that rejects null, empty or whitespace-only values with a fill-in message
 * and accepts anything else.
 */
using System.Windows.Controls;
using System.Globalization;


namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Validation
{
    public class RequireRule : ValidationRule
	{
		public override ValidationResult Validate(object value, CultureInfo cultureInfo)
		{
			if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
			{
				return new ValidationResult(false, "Поле должно быть заполнено!");
			}
			return new ValidationResult(true, null);
		}
	}
}
