namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Базовый для не существующих на данный момент текстовых парсеров.
	/// </summary>
	public abstract class TextParser : CellParser
	{
		public TextParser(         
			char             id,
			string           name,
			string           type
			) : base (id, name, type)
		{
		}

		protected abstract void ApplyValue(string txt, IEconomicItem em);

		/// <summary>
		/// Only a null value is skipped; an empty string is still passed to ApplyValue.
		/// </summary>
		public override void ParseToItem(string txt, IEconomicItem em)
		{
			if (txt != null)
			{
				ApplyValue(txt, em);
			}
    
		}
	}
}
