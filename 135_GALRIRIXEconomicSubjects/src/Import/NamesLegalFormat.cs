/*
 * Declares the column for the full name of a legal person's head, tagged Names with Id 'Y';
 * ParseToItem writes nothing, so the item stays as it is.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class NamesLegalFormat : ICellParser
	{
		public const string _name = "ФИО руководителя";
		static public NamesLegalFormat Instance = new NamesLegalFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return _name; }
			set {  }
		}

		public string Type
		{
			get { return OutType.Names; }
		}

		public char Id
		{
			get { return 'Y'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
		}
		#endregion

	}
}
