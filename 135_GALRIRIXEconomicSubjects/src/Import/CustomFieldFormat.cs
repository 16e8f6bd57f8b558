/*
 * Adds a custom field named after this parser and holding the trimmed cell text to any item that
 * supports custom fields; other items are skipped.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class CustomFieldFormat : CustomFieldFormatBase
	{
		static public CustomFieldFormat Instance = new CustomFieldFormat ();
		public CustomFieldFormat(){}
		public CustomFieldFormat(string name):base(name)
		{
			_name = name;
		}

		#region ICellParser Members
		public override void ParseToItem (string txt, IEconomicItem em)
		{
			ICustomFields item = em as ICustomFields;
			if( item != null )
			{
				foreach(ICustomField cf in item.CustomFields)
				{
					// A field already bearing this name is kept and the new text dropped, so the
					// first value for a name wins.
					if( cf.Name == _name ){ return; }
				}
				
				item.CustomFields.Add (new CustomField (_name,txt.Trim ()));
			}
		}
		#endregion
	}
}
