/*
 * Holds one current claim with every value as a string, amounts and date included, and no
 * serialization attributes, so serializers see the property names as written. The class does no
 * arithmetic: Сумма, Погашено and Непогашенный_остаток are stored independently, so a caller
 * filling them must keep them consistent.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class ТекущееТребование
	{
		private string _номерТребования;

		private string _наименованиеКредитора;

		private string _назначение;

		private string _основаниеВозникновения;

		private string _сумма;

		private string _погашено;

		private string _непогашеныйОстаток;

		private string _процедура;

		private string _датаПогашения;

		private string _инникредитора;

		public string Номер_требования
		{
			get
			{
				return _номерТребования;
			}
			set
			{
				_номерТребования = value;
			}
		}

		public string Наименование_кредитора
		{
			get
			{
				return _наименованиеКредитора;
			}
			set
			{
				_наименованиеКредитора = value;
			}
		}

		public string Назначение
		{
			get
			{
				return _назначение;
			}
			set
			{
				_назначение = value;
			}
		}

		public string Основание_возникновения
		{
			get
			{
				return _основаниеВозникновения;
			}
			set
			{
				_основаниеВозникновения = value;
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

		/// <summary>
		/// Backed by _непогашеныйОстаток, and the setter stores any text. Setting Сумма "100" and
		/// Погашено "40" leaves this null until a caller writes "60" itself.
		/// </summary>
		public string Непогашенный_остаток
		{
			get
			{
				return _непогашеныйОстаток;
			}
			set
			{
				_непогашеныйОстаток = value;
			}
		}

		public string Процедура
		{
			get
			{
				return _процедура;
			}
			set
			{
				_процедура = value;
			}
		}

		public string Дата_Погашения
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

		/// <summary>
		/// Backed by _инникредитора.
		/// </summary>
		public string ИНН_Кредитора
		{
			get
			{
				return _инникредитора;
			}
			set
			{
				_инникредитора = value;
			}
		}
	}
}
