/*
 * Stores non-empty cell text as the document a chief acts on, going to Chief.DocumentBase for both
 * natural and legal persons, chosen by comparing the item's Type; other types are ignored.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class UnderFormat : ICellParser
	{
		static public UnderFormat Instance = new UnderFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Действует на основании"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.Subject; }
		}

		public char Id
		{
			get { return 'v'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
			{
				if( em.Type == typeof ( NaturalPerson ) ) ((NaturalPerson)em).Chief.DocumentBase = txt;
				else if( em.Type == typeof ( LegalPerson ) ) ((LegalPerson)em).Chief.DocumentBase = txt;
			}
		}
		#endregion
	}
}
