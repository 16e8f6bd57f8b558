/*
 * Declares the column for a natural person's full name, tagged Names with Id 'U'; ParseToItem
 * writes nothing, so the item stays as it is.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class NamesNaturalFormat : ICellParser
	{
		public const string _name = "ФИО физического лица";
		static public NamesNaturalFormat Instance = new NamesNaturalFormat ();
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
			get { return 'U'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
		}
		#endregion
	}
}
