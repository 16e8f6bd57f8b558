/*
 * Holds one creditor's claim and its repaid share, all as strings except the Признак_кредитора
 * flag, which reads false until set.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class ТребованиеКредитора
	{
		/// <summary>
		/// Not derived from Погашено and Сумма: with Сумма "200" and Погашено "50" this stays null
		/// until a caller writes "25" or its own format.
		/// </summary>
		private string _процентПогашения;

		private string _погашено;

		private string _наименование;

		private string _сумма;

		private bool _признакКредитора;

		private string _датаПогашения;

		private string _номер;

		/// <summary>
		/// Backs ИНН_Кредитора, not a property named ИНН.
		/// </summary>
		private string _инн;

		public string Процент_погашения
		{
			get
			{
				return _процентПогашения;
			}
			set
			{
				_процентПогашения = value;
			}
		}

		public string Погашено
		{
			get
			{
				return _погашено;
			}
			set
			{
				_погашено = value;
			}
		}

		public string Наименование
		{
			get
			{
				return _наименование;
			}
			set
			{
				_наименование = value;
			}
		}

		public string Сумма
		{
			get
			{
				return _сумма;
			}
			set
			{
				_сумма = value;
			}
		}

		public bool Признак_кредитора
		{
			get
			{
				return _признакКредитора;
			}
			set
			{
				_признакКредитора = value;
			}
		}

		public string Дата_погашения
		{
			get
			{
				return _датаПогашения;
			}
			set
			{
				_датаПогашения = value;
			}
		}

		public string Номер
		{
			get
			{
				return _номер;
			}
			set
			{
				_номер = value;
			}
		}

		public string ИНН_Кредитора
		{
			get
			{
				return _инн;
			}
			set
			{
				_инн = value;
			}
		}
	}
}
