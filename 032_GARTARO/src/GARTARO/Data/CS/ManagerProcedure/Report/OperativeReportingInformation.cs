/*
 * Serves as the root object of the arbitration manager's operational report and maps to the XML
 * root element and namespace named in the attribute. It holds nothing but state: the report
 * header, the manager, debtor and court case, several arrays of sections, and formatting flags. It
 * has no logic of its own. With no element attributes on the properties, XmlSerializer uses each
 * public read/write property's name as the element name. Renaming a property therefore changes the
 * XML it reads and writes.
 */
using System;
using System.Xml.Serialization;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

namespace GARTARO.Data.CS.ManagerProcedure.Report
{
	/// <summary>
	/// XmlSerializer relies on the implicit public parameterless constructor, so adding a
	/// constructor with parameters would need a parameterless one kept beside it.
	/// </summary>
	[Serializable()]
	[XmlRootAttribute("Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре", Namespace = "http://tempuri.org/report-scheme.xsd")]
	public class Информация_для_отчета_АУ
	{
		/// <summary>
		/// Kept as a plain string; this class does not compare it with the namespace in the root
		/// attribute.
		/// </summary>
		private string _Схема;
		/// <summary>
		/// The date is a string, so its format is whatever the filling code writes.
		/// </summary>
		private string _Дата_отчета;
		private string _Тип_процедуры;
		/// <summary>
		/// A bool, so it is always serialized and defaults to false when it is not set.
		/// </summary>
		private bool _Исполняющий_обязанности;
		private Управляющий _Арбитражный_управляющий;
		private Должник _Должник;
		private СудебноеДело _Судебное_дело;
		/// <summary>
		/// Arrays are written as a wrapper element with one child per item; a null array writes no
		/// element at all.
		/// </summary>
		private Специалист[] _Привлеченные_специалисты;
		private Жалоба[] _Жалобы_На_Действия_АУ;
		private Мера[] _Информация_о_мерах;
		private Реестродержатель _Реестродержатель;
		private Собрания _Собрания;
		private string иная_информация;

		/// <summary>
		/// The report sections from here on start as null, and XmlSerializer leaves out null
		/// reference-type members when it writes the report.
		/// </summary>
		private ФормированиеРеестра формирование_реестра;
		private СведенияОРеестреТребованийКредиторов сведения_о_требованиях_кредиторов;
		private СведенияОТекущихТребованияхКредиторов сведения_о_текущих_требованиях;
		private ОтчетПоМероприятию[] отчет_по_мероприятиям;
		private РасходыНаПроцедуру расходы_на_процедуру;


		private Сведения_о_процедуре _Сведения_о_процедуре;
		/// <summary>
		/// This flag has the same name as the option in Параметры_генерации_отчета_АУ, but nothing
		/// in this class copies it across.
		/// </summary>
		private bool _Расширенная_форма;
		/// <summary>
		/// A label for the units of the amounts; no amount in this class is scaled by it.
		/// </summary>
		private string _Суммы_указаны_в;


		private Корреспонденция корреспонденция;
		/// <summary>
		/// Attached documents are a separate array, so an empty list of attachments and a missing
		/// one (null) are written differently.
		/// </summary>
		private ПриложенныйДокумент[] приложения_к_отчету;

		public string Схема
		{
			get
			{
				return this._Схема;
			}
			set
			{
				this._Схема = value;
			}
		}

		public string Дата_отчета
		{
			get
			{
				return this._Дата_отчета;
			}
			set
			{
				this._Дата_отчета = value;
			}
		}

		public string Тип_процедуры
		{
			get
			{
				return this._Тип_процедуры;
			}
			set
			{
				this._Тип_процедуры = value;
			}
		}

		public bool Исполняющий_обязанности
		{
			get
			{
				return this._Исполняющий_обязанности;
			}
			set
			{
				this._Исполняющий_обязанности = value;
			}
		}


		public Управляющий Арбитражный_управляющий
		{
			get
			{
				return this._Арбитражный_управляющий;
			}
			set
			{
				this._Арбитражный_управляющий = value;
			}
		}


		public Должник Должник
		{
			get
			{
				return this._Должник;
			}
			set
			{
				this._Должник = value;
			}
		}

		public СудебноеДело Судебное_дело
		{
			get
			{
				return this._Судебное_дело;
			}
			set
			{
				this._Судебное_дело = value;
			}
		}

		public Специалист[] Привлеченные_специалисты
		{
			get
			{
				return this._Привлеченные_специалисты;
			}
			set
			{
				this._Привлеченные_специалисты = value;
			}
		}

		public Жалоба[] Жалобы_На_Действия_АУ
		{
			get
			{
				return this._Жалобы_На_Действия_АУ;
			}
			set
			{
				this._Жалобы_На_Действия_АУ = value;
			}
		}


		public Мера[] Информация_о_мерах
		{
			get
			{
				return this._Информация_о_мерах;
			}
			set
			{
				this._Информация_о_мерах = value;
			}
		}


		public Реестродержатель Реестродержатель
		{
			get
			{
				return this._Реестродержатель;
			}
			set
			{
				this._Реестродержатель = value;
			}
		}

		public Собрания Собрания
        {
			get
            {
				return this._Собрания;
            }
			set
            {
				this._Собрания = value;
            }
        }

		public string Иная_информация
		{
			get
			{
				return иная_информация;
			}
			set
			{
				this.иная_информация = value;
			}
		}

		public ФормированиеРеестра Формирование_реестра
		{
			get
			{
				return this.формирование_реестра;
			}
			set
			{
				this.формирование_реестра = value;
			}
		}

		/// <summary>
		/// The full namespace names the same type the using directive already imports, so it has no
		/// effect on serialization.
		/// </summary>
		public GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОРеестреТребованийКредиторов Сведения_о_требованиях_кредиторов
		{
			get
			{
				return this.сведения_о_требованиях_кредиторов;
			}
			set
			{
				this.сведения_о_требованиях_кредиторов = value;
			}
		}

		public СведенияОТекущихТребованияхКредиторов Сведения_о_текущих_требованиях
		{
			get
			{
				return this.сведения_о_текущих_требованиях;
			}
			set
			{
				this.сведения_о_текущих_требованиях = value;
			}
		}

		public ОтчетПоМероприятию[] Отчет_по_мероприятиям
		{
			get
			{
				return this.отчет_по_мероприятиям;
			}
			set
			{
				this.отчет_по_мероприятиям = value;
			}
		}

		public РасходыНаПроцедуру Расходы_на_процедуру
		{
			get
			{
				return this.расходы_на_процедуру;
			}
			set
			{
				this.расходы_на_процедуру = value;
			}
		}

		public Сведения_о_процедуре Сведения_о_процедуре
		{
			get
			{
				return this._Сведения_о_процедуре;
			}
			set
			{
				this._Сведения_о_процедуре = value;
			}
		}

		public bool Расширенная_форма
		{
			get
			{
				return this._Расширенная_форма;
			}
			set
			{
				this._Расширенная_форма = value;
			}
		}

		public string Суммы_указаны_в
		{
			get
			{
				return this._Суммы_указаны_в;
			}
			set
			{
				this._Суммы_указаны_в = value;
			}
		}

		public Корреспонденция Корреспонденция
		{
			get
			{
				return this.корреспонденция;
			}
			set
			{
				this.корреспонденция = value;
			}
		}

		public ПриложенныйДокумент[] Приложения_к_отчету
		{
			get
			{
				return this.приложения_к_отчету;
			}
			set
			{
				this.приложения_к_отчету = value;
			}
		}
	}
}
