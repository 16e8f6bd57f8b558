/*
 * Holds one manager's data: name parts, ИНН, correspondence address, email and place of drafting
 * as strings, plus one СРО object and two Страхование objects. The nested objects are plain
 * references, null until assigned and not copied when set. Страховки is a separate string and is
 * not built from Страхование or Доп_страхование.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class Управляющий
	{
		private string _фамилия;

		private string _имя;

		private string _отчество;

		private string _инн;

		/// <summary>
		/// Backs Адрес_корреспонденции.
		/// </summary>
		private string _адересКорреспонденции;

		private СРО _сро;

		private Страхование _страхование;

		private Страхование _доп_страхование;

		private string _страховки;

		private string _место_составления;

		private string _электроннаяПочта;

		public string Фамилия
		{
			get
			{
				return _фамилия;
			}
			set
			{
				_фамилия = value;
			}
		}

		public string Имя
		{
			get
			{
				return _имя;
			}
			set
			{
				_имя = value;
			}
		}

		public string Отчество
		{
			get
			{
				return _отчество;
			}
			set
			{
				_отчество = value;
			}
		}

		public string ИНН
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

		public string Адрес_корреспонденции
		{
			get
			{
				return _адересКорреспонденции;
			}
			set
			{
				_адересКорреспонденции = value;
			}
		}

		/// <summary>
		/// This property has the same name as its type. C# reads СРО.X as the type when X is static
		/// and as this property when X is an instance member.
		/// </summary>
		public СРО СРО
		{
			get
			{
				return _сро;
			}
			set
			{
				_сро = value;
			}
		}

		public Страхование Страхование
		{
			get
			{
				return _страхование;
			}
			set
			{
				_страхование = value;
			}
		}

		public Страхование Доп_страхование
		{
			get
			{
				return _доп_страхование;
			}
			set
			{
				_доп_страхование = value;
			}
		}

		public string Страховки
		{
			get
			{
				return _страховки;
			}
			set
			{
				_страховки = value;
			}
		}

		public string Место_составления
		{
			get
			{
				return _место_составления;
			}
			set
			{
				_место_составления = value;
			}
		}

		public string Электронная_почта
		{
			get
			{
				return _электроннаяПочта;
			}
			set
			{
				_электроннаяПочта = value;
			}
		}
	}
}
