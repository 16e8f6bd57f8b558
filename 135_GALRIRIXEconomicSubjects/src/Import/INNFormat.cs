/*
 * Stores non-empty cell text unchanged as the item's INN through IRussianTaxInfo; unlike the other
 * requisite parsers here it is tagged Subject rather than LegalPerson.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class INNFormat : ICellParser
	{
		static public INNFormat Instance = new INNFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "ИНН"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.Subject; }
		}

		public char Id
		{
			get { return 'i'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if(txt != "")
			((IRussianTaxInfo)em).INN = txt;
		}
		#endregion

	}
}
