/*
 * Stores non-empty cell text unchanged as a legal person's OKFS through
 * IRussianTaxInfoLegalPerson; an empty cell keeps the old value, and Id ';' keys it in Predefined.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class OKFSFormat : ICellParser
	{
		static public OKFSFormat Instance = new OKFSFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "ОКФС"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return ';'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfoLegalPerson)em).OKFS = txt;
		}
		#endregion
	}
}
