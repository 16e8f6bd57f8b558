/*
 * Stores non-empty cell text unchanged as a legal person's KPP through IRussianTaxInfoLegalPerson;
 * an empty cell keeps the existing value, and Id ']' is its key in Predefined.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class KPPFormat : ICellParser
	{
		static public KPPFormat Instance = new KPPFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "КПП"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return ']'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfoLegalPerson)em).KPP = txt;
		}
		#endregion

	}
}
