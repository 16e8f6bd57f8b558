/*
 * Sets a natural person's birth date from a non-empty cell, read by DateTime.TryParse under the
 * current culture.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class BirthDateFormat : ICellParser
	{
		
		static public BirthDateFormat Instance = new BirthDateFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Дата рождения"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return 'o'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if (txt != "")
			{
				DateTime d;
				// Text that does not parse as a date is dropped silently, and the earlier birth
				// date stays.
				if (DateTime.TryParse (txt, out d))
				{
					((IBorn)em).BirthDate = d;
				}
			}
		}
		#endregion
	}
}
