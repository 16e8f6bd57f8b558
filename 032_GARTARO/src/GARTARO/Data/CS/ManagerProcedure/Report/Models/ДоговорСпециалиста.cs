/*
 * Models a contract with a hired specialist, including its term and any supplementary agreements.
 * The contract owns a term object, the term owns an ending record, and the agreements sit in an
 * array. Every value is a string, so dates, sums and events are never parsed or validated.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	public class ДоговорСпециалиста
	{
		string _наименование;
		string _номер;
		string _дата;
		string _сведения_о_договоре;
		/// <summary>
		/// Null until assigned, so code that reads Срок.Конец.Дата has to check both levels for
		/// null.
		/// </summary>
		СрокиПоДоговру _срок;
		ДопСоглашение[] _доп_соглашения;
		string _расторжениеДоговора;

		public string Наименование { get => _наименование; set => _наименование = value; }
		public string Номер { get => _номер; set => _номер = value; }
		public string Дата { get => _дата; set => _дата = value; }
		public string Сведения_о_договоре { get => _сведения_о_договоре; set => _сведения_о_договоре = value; }
		public СрокиПоДоговру Срок { get => _срок; set => _срок = value; }
		public ДопСоглашение[] Доп_соглашения { get => _доп_соглашения; set => _доп_соглашения = value; }
		public string Расторжение_договора { get => _расторжениеДоговора; set => _расторжениеДоговора = value; }
	}

	/// <summary>
	/// The contract term: a start date string and an ending record rather than a plain end date.
	/// </summary>
	public class СрокиПоДоговру
	{
		string _начало;
		ЗавершениеДоговора _окончание;

		public string Начало { get => _начало; set => _начало = value; }
		public ЗавершениеДоговора Конец { get => _окончание; set => _окончание = value; }
	}

	/// <summary>
	/// Pairs the end date with the event that ended the contract, since a contract may end by an
	/// event rather than on a fixed date.
	/// </summary>
	public class ЗавершениеДоговора
	{
		string _дата;
		string _событие;

		public string Дата { get => _дата; set => _дата = value; }
		public string Событие { get => _событие; set => _событие = value; }
	}

	/// <summary>
	/// One supplementary agreement: its title and its payment terms as a string.
	/// </summary>
	public class ДопСоглашение
	{
		string _наименование;
		string _оплата;

		public string Наименование { get => _наименование; set => _наименование = value; }
		public string Оплата { get => _оплата; set => _оплата = value; }
	}
}
