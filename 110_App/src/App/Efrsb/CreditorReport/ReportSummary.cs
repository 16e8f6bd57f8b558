/*
 * Carries a date, a contractor category, an amount and a label. ValidFrom and Amount are read and
 * written through the custom converters, so they use the fixed date format and the local decimal
 * text form. Label starts as an empty string rather than null.
 */
namespace App.Efrsb.CreditorReport
{
	public class ReportSummary
	{
		private System.Nullable<System.DateTime> validFrom;

		private Contractor category;

		private decimal amount;

		[Newtonsoft.Json.JsonConverterAttribute(typeof(JsonConverters.DateConverter2))]
		public System.Nullable<System.DateTime> ValidFrom
		{
			get
			{
				return validFrom;
			}
			set
			{
				validFrom = value;
			}
		}

		public Contractor GetCategory() {
			return category;
		}

		public void SetCategory(Contractor value) {
			category = value;
		}

		[Newtonsoft.Json.JsonConverterAttribute(typeof(JsonConverters.DecimalConverter))]
		public decimal Amount
		{
			get
			{
				return amount;
			}
			set
			{
				amount = value;
			}
		}

		public string GetLabel()
		{
			return label;
		}

		public void SetLabel(string value) {
			label = value;
		}

		private string label = string.Empty;
	}
}
