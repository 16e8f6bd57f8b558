using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for ICellParser.
	/// </summary>
	public interface ICellParser
	{
		/// <summary>
		/// Уникальный идентификатор парсера для ItemColumnParser
		/// </summary>
		string Name { get; set; }
		/// <summary>
		/// Тип колонки
		/// </summary>
		string Type { get; }
		/// <summary>
		/// Character id
		/// </summary>
		char Id { get; }

		/// <summary>
		/// Parses one cell's text and writes the result into the item.
		/// </summary>
		void ParseToItem(string txt, IEconomicItem em);
	}
}
