/*
 * Turns cell text into a DateTime with DateTime.TryParse under the current culture and hands it to
 * ApplyValue; empty, null or unparseable text leaves the item untouched.
 */
using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Базовый парсер для даты.
	/// </summary>
	public abstract class DateParser : CellParser
	{
		public DateParser(         
			char    id,
			string  name,
			string  type
			) : base (id, name, type)
		{
		}

		protected abstract void ApplyValue(DateTime value, IEconomicItem em);

		public override void ParseToItem(string txt, IEconomicItem em)
		{
			if (txt == "") return;

			DateTime value;
			bool is_value = System.DateTime.TryParse(txt, out value);

			if (!is_value) return;

			ApplyValue(value, em);    
		}
	}
}
