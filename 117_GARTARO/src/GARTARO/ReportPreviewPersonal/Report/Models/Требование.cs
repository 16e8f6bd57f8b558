/*
 * Holds one claim placed by queue number and part, with amounts as double and planned and actual
 * repayment dates as text.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class Требование
	{
		private int _номерОчереди;

		/// <summary>
		/// An unset queue number or part reads 0, which cannot be told apart from an explicit 0.
		/// </summary>
		private int _частьОчереди;

		private string _наименованиеКредитора;

		/// <summary>
		/// The amounts are binary double, so sums of cents are inexact: 0.1 + 0.2 gives
		/// 0.30000000000000004, not 0.3.
		/// </summary>
		private double _суммаТребования;

		private double _суммаПогашения;

		/// <summary>
		/// Both dates are strings, so comparing planned with actual repayment first needs parsing.
		/// </summary>
		private string _плановаяДатаПогашения;

		private string _фактическаяДатаПогашения;

		public int Номер_очереди
		{
			get
			{
				return _номерОчереди;
			}
			set
			{
				_номерОчереди = value;
			}
		}

		public int Часть_очереди
		{
			get
			{
				return _частьОчереди;
			}
			set
			{
				_частьОчереди = value;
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

		public double Сумма_требования
		{
			get
			{
				return _суммаТребования;
			}
			set
			{
				_суммаТребования = value;
			}
		}

		public double Сумма_погашения
		{
			get
			{
				return _суммаПогашения;
			}
			set
			{
				_суммаПогашения = value;
			}
		}

		public string Плановая_дата_погашения
		{
			get
			{
				return _плановаяДатаПогашения;
			}
			set
			{
				_плановаяДатаПогашения = value;
			}
		}

		public string Фактическая_дата_погашения
		{
			get
			{
				return _фактическаяДатаПогашения;
			}
			set
			{
				_фактическаяДатаПогашения = value;
			}
		}
	}
}
