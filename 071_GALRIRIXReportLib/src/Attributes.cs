/*
 * Holds shared placeholder strings and an address base class whose parts are fields tagged with an
 * Element attribute that carries a key and a default string.
 */
using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Define set of predefined constants
	/// </summary>
	public sealed class Consts
	{
		/// <summary>
		/// Code point 160 is the non-breaking space character.
		/// </summary>
		public const char NBSP = (char) 160;
		public const string EMPTY = "";
		public const string DATE = "«__» _____ 20__ г.";
		public const string YEAR = "20__ г.";
		public const string CITY = "г. ______";
		public const string DASH = "-";
		public const string HRULE2 = "__";
		public const string HRULE4 = "____";
		public const string HRULE8 = "________";
		public const string HRULE12 = "____________";
		public const string HRULE16 = "________________";
		public const string HRULE24 = "________________________";
		public const string HIGHLIGHT = "#0000FF";
		public const string DATETIME = "«__»_______________ г. в __ ч __ мин";
		/// <summary>
		/// Disable instantiating
		/// </summary>
		private Consts() { }
	}
	public abstract class EAddress: Element
	{
		[Element("line", "________________________")]
		protected Attribute line;
		[Element("province", "________")]
		protected Attribute province;
		[Element("zip_code", "________")]
		protected Attribute zipCode;
		/// <summary>
		/// The default equals Consts.CITY. Joining constants still yields a compile-time constant,
		/// which attribute arguments require.
		/// </summary>
		[Element("city", "" + Consts.CITY)]
		protected Attribute city;
	}
}
