/*
 * Sets the passport issue date of a natural person from a non-empty cell, read by
 * DateTime.TryParse under the current culture.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PassportDateOutFormat : ICellParser
	{
		static public PassportDateOutFormat Instance = new PassportDateOutFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Дата выдачи паспорта"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return 'y'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if (txt != "")
			{
				DateTime d;
				// Text that is not a date is ignored, so the previous issue date stays.
				if (DateTime.TryParse (txt, out d))
				{
				((IAdditionalDataNaturalPerson)em).Passport.DateOfIssuance = d;
				}
			}
		}

		#endregion
	}
}
