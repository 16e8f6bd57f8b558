/*
 * Stores non-empty cell text unchanged as the passport number of a natural person through
 * IAdditionalDataNaturalPerson; an empty cell keeps the old number.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PassportNumberFormat : ICellParser
	{
		static public PassportNumberFormat Instance = new PassportNumberFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "№ паспорта"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return 'q'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
			((IAdditionalDataNaturalPerson)em).Passport.Number = txt;
		}
		#endregion
	}
}
