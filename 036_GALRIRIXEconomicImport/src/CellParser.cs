/*
 * Base for cell parsers that carry a one-character Id, a Name and an output Type fixed in the
 * constructor, leaving ParseToItem, which writes one cell's text into an economic item, to
 * subclasses.
 */
using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for CellParser.
	/// </summary>
	public abstract class CellParser : ICellParser
	{
		private char           _id;
		public char Id
		{
			get{ return _id; }
		}

		private string         _name;
		public string Name
		{
			get{ return _name; }
			set{}
		}

		private string         _type;
        public string Type
		{
			get{ return _type; }
		}

		public CellParser(         
			char   id,
			string name,
			string type)
		{
			_id   = id;
			_name = name;
			_type = type;
		}

		public abstract void ParseToItem(
			string txt, 
			IEconomicItem em);

	}
}
