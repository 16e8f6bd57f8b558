/*
 * Copies non-empty cell text unchanged into the birth place of the item, cast to IBorn; an empty
 * cell keeps the previous value.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class BirthPlaceFormat : ICellParser
	{
		static public BirthPlaceFormat Instance = new BirthPlaceFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Место рождения"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return '['; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" ) ((IBorn)em).BirthPlace = txt;
		}
		#endregion
	}
}
