/*
 * Summarises registry formation with a nested Публикация, two text fields, five long counts and a
 * decimal total. Every value is set independently and no property is computed from another, so
 * callers must keep the counts and the total consistent.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class ФормированиеРеестра
	{
		/// <summary>
		/// Held by reference and null until assigned.
		/// </summary>
		private Публикация _публикацияОВведении;

		private string _уведомлениеКредиторов;

		private string _датаЗакрытияРеестра;

		/// <summary>
		/// Backs Всего_рассмотрено_заявленных_требований. Nothing checks it against the decision
		/// counts, so 10 considered with 7 included and 5 refused is stored as given.
		/// </summary>
		private long _всегоРассмотреноЗаявленыхТребований;

		private long _заявленоИРассмотреноВозражений;

		private long _принятоРешенийОВключении;

		private long _принятоРешенийОбОтказе;

		private long _количествоКредиторовВключенныхВРеестр;

		/// <summary>
		/// Decimal keeps base-10 amounts exact, so 0.1 plus 0.2 gives 0.3, unlike the double
		/// amounts in Требование; an unset total reads 0.
		/// </summary>
		private decimal _общаяСуммаТребований;

		public Публикация Публикация_о_введении
		{
			get
			{
				return _публикацияОВведении;
			}
			set
			{
				_публикацияОВведении = value;
			}
		}

		public string Уведомление_кредиторов
		{
			get
			{
				return _уведомлениеКредиторов;
			}
			set
			{
				_уведомлениеКредиторов = value;
			}
		}

		public string Дата_закрытия_реестра
		{
			get
			{
				return _датаЗакрытияРеестра;
			}
			set
			{
				_датаЗакрытияРеестра = value;
			}
		}

		public long Всего_рассмотрено_заявленных_требований
		{
			get
			{
				return _всегоРассмотреноЗаявленыхТребований;
			}
			set
			{
				_всегоРассмотреноЗаявленыхТребований = value;
			}
		}

		public long Заявлено_и_рассмотрено_возражений
		{
			get
			{
				return _заявленоИРассмотреноВозражений;
			}
			set
			{
				_заявленоИРассмотреноВозражений = value;
			}
		}

		public long Принято_решений_о_включении
		{
			get
			{
				return _принятоРешенийОВключении;
			}
			set
			{
				_принятоРешенийОВключении = value;
			}
		}

		public long Принято_решений_об_отказе
		{
			get
			{
				return _принятоРешенийОбОтказе;
			}
			set
			{
				_принятоРешенийОбОтказе = value;
			}
		}

		public long Количество_кредиторов_включенных_в_реестр
		{
			get
			{
				return _количествоКредиторовВключенныхВРеестр;
			}
			set
			{
				_количествоКредиторовВключенныхВРеестр = value;
			}
		}

		public decimal Общая_сумма_требований
		{
			get
			{
				return _общаяСуммаТребований;
			}
			set
			{
				_общаяСуммаТребований = value;
			}
		}
	}
}
