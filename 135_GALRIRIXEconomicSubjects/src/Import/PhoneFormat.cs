/*
 * Writes the cell text as the item's phone through IPhoned; unlike most parsers here it does not
 * skip empty text, so an empty cell overwrites the phone with an empty string.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PhoneFormat : ICellParser
	{
		public const string _name = "Телефон";
		static public PhoneFormat Instance = new PhoneFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return _name; }
			set {  }
		}

		public string Type
		{
			get { return OutType.Subject; }
		}

		public char Id
		{
			get { return 'S'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			(em as IPhoned).Phone = txt; 
		}
		#endregion

	}
}
