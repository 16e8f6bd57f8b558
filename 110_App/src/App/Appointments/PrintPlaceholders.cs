/*
 * Groups constant strings used as blanks on printed documents: runs of underscores, empty date and
 * time lines, a dash, an empty value, a colour code and a no-break space.
 */
namespace App.Appointments
{
	public sealed class PrintPlaceholders
	{
		public const char NonBreakingSpace = '\u00A0';
		public const string EmptyValue = "";
		public const string DateLine = "«__» _____ 20__ г.";
		public const string ShortDateLine = "__.__.____ г.";
		public const string YearLine = "20__ г.";
		public const string CityDateLine = "г. ______";
		public const string Dash = "-";
		/// <summary>
		/// Each UnderlineN constant is N underscores long, so Underline12 holds twelve.
		/// </summary>
		public const string Underline2 = "__";
		public const string Underline4 = "____";
		public const string Underline6 = "______";
		public const string Underline8 = "________";
		public const string Underline12 = "____________";
		public const string Underline16 = "________________";
		public const string Underline24 = "________________________";
		public const string BlueColor = "#0000FF";
		public const string TimeLine = "«__»_______________ г. в __ ч __ мин";
		public const string FromDateLine = "от __.__.____ г.";
		private PrintPlaceholders()
		{}
	}
}
