/*
 * Stores non-empty cell text unchanged as a legal person's OGRN through
 * IRussianTaxInfoLegalPerson; an empty cell keeps the old value, and Id 'd' keys it in Predefined.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class OGRNFormat : ICellParser
	{
		static public OGRNFormat Instance = new OGRNFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "ОГРН"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.LegalPerson; }
		}

		public char Id
		{
			get { return 'd'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfoLegalPerson)em).OGRN = txt;
		}
		#endregion

	}
}
