/*
 * Describes the summary part of an analysis. It has lists of non-current and current assets, one
 * integer total for ФОТ, and four integer values, one for each balance source. Each АктивМодель
 * carries a quantity, a cost, two names, the balance line it matches, and its own list of ОбъектКМ
 * items with their own quantity and cost. Очередь holds one creditor-claim queue entry with a
 * number, a part and an amount, and the summary does not refer to it. All of these types are plain
 * holders filled through their constructors.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    /// <summary>
    /// Анализ имущества
    /// </summary>
    public class СводнаяИнформацияМодель
	{
		public List<АктивМодель> Внеоборотные_активы { get; set; }
		public List<АктивМодель> Оборотные_активы { get; set; }
		public ПростойАктивМодель ФОТ { get; set; }
		public ИсточникиБалансовМодель Источники_балансов { get; set; }

		public СводнаяИнформацияМодель(
			List<АктивМодель> внеоборотные_активы,
			List<АктивМодель> оборотные_активы,
			ПростойАктивМодель фот, ИсточникиБалансовМодель источникиБалансов)
		{
			Внеоборотные_активы = внеоборотные_активы;
			Оборотные_активы = оборотные_активы;
			ФОТ = фот;
			Источники_балансов = источникиБалансов;
		}
	}

    /// <summary>
    /// Очередь требований кред-ра
    /// </summary>
	public class Очередь
	{
		/// <summary>
		/// Номер очереди
		/// </summary>
		public short Номер_очереди { get; set; }
		/// <summary>
		/// Часть кредиторской задолжности
		/// </summary>
		public short Часть { get; set; }
		/// <summary>
		/// Сумма задолжности
		/// </summary>
		public double Сумма_требований { get; set; }

		public Очередь(short номерОчереди, short часть, double суммаТребований)
		{
			Номер_очереди = номерОчереди;
			Часть = часть;
			Сумма_требований = суммаТребований;
		}
	}

	public class АктивМодель
	{
		public double Количество { get; set; }
		public double Стоимость { get; set; }
		public string Наименование { get; set; }
		public string СоответствуетСтроке { get; set; }
		public string ПолноеНаименование { get; set; }
		public List<ОбъектКМ> ОбъектыКМ { get; set; }

		/// <summary>
		/// Starts the item list empty, so callers can add ОбъектКМ entries without a null check.
		/// The name comes first here, then quantity and cost.
		/// </summary>
		public АктивМодель(string наименование, double количетсво, double стоимость, string соответствуетСтроке, string полноеНаименование)
		{
			Количество = количетсво;
			Стоимость = стоимость;
			Наименование = наименование;
			СоответствуетСтроке = соответствуетСтроке;
			ПолноеНаименование = полноеНаименование;
			ОбъектыКМ = new List<ОбъектКМ> ();
		}
		/// <summary>
		/// Keeps a reference to the caller's list, not a copy. Later changes the caller makes to
		/// that list show up here, and a null argument leaves ОбъектыКМ null.
		/// </summary>
		public АктивМодель(string наименование, double количетсво, double стоимость, string соответствуетСтроке, string полноеНаименование, List<ОбъектКМ> объектыКМ)
		{
			Количество = количетсво;
			Стоимость = стоимость;
			Наименование = наименование;
			СоответствуетСтроке = соответствуетСтроке;
			ПолноеНаименование = полноеНаименование;
			ОбъектыКМ = объектыКМ;
		}
	}
	/// <summary>
	/// Объект калькулятора матример
	/// </summary>
	public class ОбъектКМ
	{
		public string Наименование { get; set; }
		public double Стоимость { get; set; }
		public double Количество { get; set; }
		public string ПолноеНаименование { get; set; }

		/// <summary>
		/// Takes arguments in the same order as АктивМодель: name, quantity, cost, full name.
		/// Quantity and cost are both double, so swapping them still compiles.
		/// </summary>
		public ОбъектКМ(string наименование, double количетсво, double стоимость, string полноеНаименование)
		{
			Наименование = наименование;
			Количество = количетсво;
			Стоимость = стоимость;
			ПолноеНаименование = полноеНаименование;
		}
	}

	public class ПростойАктивМодель
	{
		/// <summary>
		/// An int, so any fractional total cannot be stored here.
		/// </summary>
		public int Итого { get; set; }

		public ПростойАктивМодель(int итого)
		{
			Итого = итого;
		}
	}

	public class ИсточникиБалансовМодель
	{
		public int Должник { get; set; }
		public int Росстат { get; set; }
		public int С { get; set; } // sravni.ru
		public int Банк { get; set; }

		public ИсточникиБалансовМодель(int должник, int росстат, int c, int банк)
		{
			Должник = должник;
			Росстат = росстат;
			С = c;
			Банк = банк;
		}
	}
}
