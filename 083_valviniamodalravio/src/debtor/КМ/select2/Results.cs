using System;
using System.Xml.Serialization;


namespace valvinia.mod.alravio.debtor.КМ.select2
{
	/// <summary>
	/// One choice in a select2 dropdown. id is the value sent back on selection, text is what the
	/// user sees, data carries the full accounting unit so no second lookup is needed.
	/// </summary>
	[System.Serializable]
	public class Item
	{
		/// <summary>
		/// идентификатор (порядковый)
		/// </summary>
		public string id { get; set; }

		/// <summary>
		/// строка для показа в предложенном variants
		/// </summary>
		public string text { get; set; }

		/// <summary>
		/// данные учётной еденицы
		/// </summary>
		public Учётная_единица data { get; set; }
	}

	/// <summary>
	/// Wrapper whose property name results matches the shape select2 expects from an ajax source.
	/// </summary>
	public class Results
	{
		/// <summary>
		/// список вариантов
		/// </summary>
		public Item[] results { get; set; }
	}
}
