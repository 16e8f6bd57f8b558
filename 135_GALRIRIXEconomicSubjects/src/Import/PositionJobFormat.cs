/*
 * Routes a job position cell by the item's Type: a natural person gets it as its own position, a
 * legal person as its chief's position. Any other type, or empty text, changes nothing.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PositionJobFormat : ICellParser
	{
		static public PositionJobFormat Instance = new PositionJobFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Должность"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.Subject; }
		}

		public char Id
		{
			get { return 'x'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
			{
				if( em.Type == typeof ( NaturalPerson ) ) ((IPositioned)(NaturalPerson)em).Position = txt;
				else if( em.Type == typeof ( LegalPerson ) ) ((LegalPerson)em).Chief.Position = txt;
			}
		}
		#endregion
	}
}
