/*
 * Stores non-empty cell text unchanged as the passport issuing authority of a natural person
 * through IAdditionalDataNaturalPerson; an empty cell keeps the old value.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PassportWhoIssuedFormat : ICellParser
	{
		static public PassportWhoIssuedFormat Instance = new PassportWhoIssuedFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Кем выдан паспорт"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return 'u'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
			((IAdditionalDataNaturalPerson)em).Passport.WhoIssued = txt;
		}
		#endregion
	}
}
