/*
 * Fails with the StringTable.can() message when the value is null or its text is empty or
 * whitespace; any other value passes.
 */
using System.Globalization;
using System.Windows.Controls;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Validation
{
	public class RequireRule : ValidationRule
	{
		public override ValidationResult Validate(object value, CultureInfo cultureInfo)
		{
			if (value == null || string.IsNullOrWhiteSpace(value.ToString()))
			{
				return new ValidationResult(false, App.Resources.StringTable.can());
			}

            return new ValidationResult(true, null);
        }
	}
}
