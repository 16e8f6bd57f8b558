/*
 * Parses whole-number cells with int.TryParse under the current culture, so text such as "12.0",
 * "1 000" or a value beyond the int range is skipped.
 */
namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Парсер int.
	/// </summary>
	public abstract class IntParser : CellParser
	{
		public IntParser(         
			char             id,
			string           name,
			string           type
			) : base (id, name, type)
		{
		}

		protected abstract void ApplyValue(int value, IEconomicItem em);

		public override void ParseToItem(string txt, IEconomicItem em)
		{
			if (string.IsNullOrEmpty(txt)) return;

			int value;
			bool is_value = int.TryParse(txt, out value);

			if (!is_value) return;

			ApplyValue(value, em);
    
		}
	}
}
