/*
 * Stores non-empty cell text unchanged as a legal person's OKVED through
 * IRussianTaxInfoLegalPerson; an empty cell keeps the old value, and Id 'j' keys it in Predefined.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class OKVEDFormat : ICellParser
	{
		static public OKVEDFormat Instance = new OKVEDFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "ОКВЭД"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return 'j'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfoLegalPerson)em).OKVED = txt;
		}
		#endregion
	}
}
