/*
 * Stores non-empty cell text unchanged as the passport series of a natural person through
 * IAdditionalDataNaturalPerson; an empty cell keeps the old series.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PassportSeriaFormat : ICellParser
	{
		static public PassportSeriaFormat Instance = new PassportSeriaFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Серия паспорта"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return 'w'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
			((IAdditionalDataNaturalPerson)em).Passport.Series = txt;
		}
		#endregion
	}
}
