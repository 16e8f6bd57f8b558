/*
 * Stores non-empty cell text unchanged as a legal person's OKPO through
 * IRussianTaxInfoLegalPerson; an empty cell keeps the old value, and Id 'g' keys it in Predefined.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class OKPOFormat : ICellParser
	{
		static public OKPOFormat Instance = new OKPOFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "ОКПО"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return 'g'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfoLegalPerson)em).OKPO = txt;
		}
		#endregion
	}
}
