/*
 * Stores non-empty cell text unchanged as a legal person's OKOPF through
 * IRussianTaxInfoLegalPerson; an empty cell keeps the old value, and the single-quote Id keys it
 * in Predefined.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class OKOPFormat : ICellParser
	{
		static public OKOPFormat Instance = new OKOPFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "ОКОПФ"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return '\''; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfoLegalPerson)em).OKOPF = txt;
		}
		#endregion
	}
}
