/*
 * Holds one bank account for both Newtonsoft.Json and XmlSerializer, mostly as text, with two
 * nullable period bounds and one flag. Each string property gets the same JSON and XML name
 * through JsonProperty and XmlElement, so renaming a C# property leaves those wire names
 * unchanged. The two DateTime? bounds go through DateConverter in JSON and have no name
 * attributes, so both serializers use their C# property names. The main-account flag is ignored by
 * both serializers and exists only in memory.
 */
using System;
using System.Xml.Serialization;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class Счет
	{
		private string _наименованиеБанка;

		private string _полноеНаименованиеБанка;

		private string _сокрНаименованиеБанка;

		private string _адресБанка;

		private string _типИНомерСчета;

		/// <summary>
		/// The balance is stored as text, like the income sum and the dates. Nothing here parses or
		/// checks it, so whatever formatting the caller supplies is what gets serialized.
		/// </summary>
		private string _остатокНаСчете;

		private string _датаОткрытияСчета;

		private string _датаЗакрытияБлокировкиСчета;

		private string _действияПоСчету;

		private string _результатДействий;

		/// <summary>
		/// The text period and the two DateTime? bounds are separate fields, and setting one never
		/// updates the others, so a caller must keep them consistent itself.
		/// </summary>
		private string _отчётныйПериод;

		private DateTime? _отчётныйПериодДатаНачало;

		private DateTime? _отчётныйПериодДатаКонец;

		private string _суммаДоходов;

		private string _информацияОЗакрытии;

		private bool _признакОсновногоСчёта;

		[JsonProperty("Наименование_банка")]
		[XmlElement("Наименование_банка")]
		public string Наименование_банка
		{
			get
			{
				return _наименованиеБанка;
			}
			set
			{
				_наименованиеБанка = value;
			}
		}

		[JsonProperty("Полное_наименование_банка")]
		[XmlElement("Полное_наименование_банка")]
		public string Полное_наименование_банка
		{
			get
			{
				return _полноеНаименованиеБанка;
			}
			set
			{
				_полноеНаименованиеБанка = value;
			}
		}

		[JsonProperty("Сокр_наименование_банка")]
		[XmlElement("Сокр_наименование_банка")]
		public string Сокр_наименование_банка
		{
			get
			{
				return _сокрНаименованиеБанка;
			}
			set
			{
				_сокрНаименованиеБанка = value;
			}
		}

		[JsonProperty("Адрес_банка")]
		[XmlElement("Адрес_банка")]
		public string Адрес_банка
		{
			get
			{
				return _адресБанка;
			}
			set
			{
				_адресБанка = value;
			}
		}

		[JsonProperty("Тип_и_номер_счета")]
		[XmlElement("Тип_и_номер_счета")]
		public string Тип_и_номер_счета
		{
			get
			{
				return _типИНомерСчета;
			}
			set
			{
				_типИНомерСчета = value;
			}
		}

		[JsonProperty("Остаток_на_счете")]
		[XmlElement("Остаток_на_счете")]
		public string Остаток_на_счете
		{
			get
			{
				return _остатокНаСчете;
			}
			set
			{
				_остатокНаСчете = value;
			}
		}

		[JsonProperty("Дата_открытия_счета")]
		[XmlElement("Дата_открытия_счета")]
		public string Дата_открытия_счета
		{
			get
			{
				return _датаОткрытияСчета;
			}
			set
			{
				_датаОткрытияСчета = value;
			}
		}

		[JsonProperty("Дата_закрытия_блокировки_счета")]
		[XmlElement("Дата_закрытия_блокировки_счета")]
		public string Дата_закрытия_блокировки_счета
		{
			get
			{
				return _датаЗакрытияБлокировкиСчета;
			}
			set
			{
				_датаЗакрытияБлокировкиСчета = value;
			}
		}

		[JsonProperty("Действия_по_счету")]
		[XmlElement("Действия_по_счету")]
		public string Действия_по_счету
		{
			get
			{
				return _действияПоСчету;
			}
			set
			{
				_действияПоСчету = value;
			}
		}

		[JsonProperty("Результат_действий")]
		[XmlElement("Результат_действий")]
		public string Результат_действий
		{
			get
			{
				return _результатДействий;
			}
			set
			{
				_результатДействий = value;
			}
		}

		[JsonProperty("Отчётный_период")]
		[XmlElement("Отчётный_период")]
		public string Отчётный_период
		{
			get
			{
				return _отчётныйПериод;
			}
			set
			{
				_отчётныйПериод = value;
			}
		}

		/// <summary>
		/// This property has neither JsonProperty nor XmlElement, so renaming it also renames its
		/// JSON key and XML element, unlike the string properties above.
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime? Отчётный_период_дата_начало
		{
			get
			{
				return _отчётныйПериодДатаНачало;
			}
			set
			{
				_отчётныйПериодДатаНачало = value;
			}
		}

		[JsonConverter(typeof(DateConverter))]
		public DateTime? Отчётный_период_дата_конец
		{
			get
			{
				return _отчётныйПериодДатаКонец;
			}
			set
			{
				_отчётныйПериодДатаКонец = value;
			}
		}

		[JsonProperty("Сумма_доходов")]
		[XmlElement("Сумма_доходов")]
		public string Сумма_доходов
		{
			get
			{
				return _суммаДоходов;
			}
			set
			{
				_суммаДоходов = value;
			}
		}

		[JsonProperty("Информация_о_закрытии")]
		[XmlElement("Информация_о_закрытии")]
		public string Информация_о_закрытии
		{
			get
			{
				return _информацияОЗакрытии;
			}
			set
			{
				_информацияОЗакрытии = value;
			}
		}

		/// <summary>
		/// Both serializers ignore this flag, so after a JSON or XML round trip it reads false
		/// whatever it held before, and code must set it again.
		/// </summary>
		[JsonIgnore]
		[XmlIgnore]
		public bool Признак_основного_счёта
		{
			get
			{
				return _признакОсновногоСчёта;
			}
			set
			{
				_признакОсновногоСчёта = value;
			}
		}
	}
}
