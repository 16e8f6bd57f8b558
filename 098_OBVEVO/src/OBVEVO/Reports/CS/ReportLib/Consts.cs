/*
 * Collects fixed text used in generated documents: a non-breaking space, placeholder blanks for
 * dates, years and cities, underscore rules of increasing length, a dash, and a hex color string.
 * The class has only a private constructor, so it is never instantiated and its constants are
 * reached through the type name.
 */
namespace OBVEVO.Reports.CS.ReportLib
{
	public sealed class Consts
	{

		public const char NBSP = '\u00A0';         // non-breaking space
		public const string EMPTY	 = "";
		public const string DATE	     = "«__» _____ 20__ г."; 
		public const string DATE2    = "__.__.____ г.";
		public const string YEAR	 = "20__ г.";
		public const string CITY	 = "г. ______"; 
		public const string DASH	 = "-"; 
		public const string HRULE2	 = "__"; 
		public const string HRULE4	 = "____";
		public const string HRULE6	 = "______";
		public const string HRULE8	 = "________";
		public const string HRULE12	 = "____________";
		public const string HRULE16	 = "________________";
		public const string HRULE24	 = "________________________";
		public const string HIGHLIGHT= "#0000FF"; 
		public const string DATETIME = "«__»_______________ г. в __ ч __ мин"; 
		public const string DATEFROM = "от __.__.____ г."; 

		// Private constructor prevents instatiation
		private Consts(){}

	}
}
