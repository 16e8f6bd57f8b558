using System;
using System.Xml.Serialization;

namespace valvinia.mod.alravio.debtor.КМ
{
	/// <summary>
	/// информация о учёных единица из разделов «Основные средства», «Материально-производственные запасы»,
	/// «Незавершенное производство (издержки обращения)», «Долгосрочные финансовые вложения» бухгалтерского баланса.
	/// </summary>
	[System.Serializable()]
	public class Учётная_единица
	{

		/// <summary>
		/// порядковый идентификатор учётной единицы
		/// </summary>
		public string ama_id { get; set; }

		/// <summary>
		/// Наименование учётной единицы из балансов
		/// Типовой состав полей : код по КМ/Классификатору ЕФРСБ, наименование, описание, регион, реквизиты
		/// </summary>
		public string наименование { get; set; }


		/// <summary>
		/// Краткое описание учётной единицы
		/// </summary>
		public string краткоеОписание { get; set; }


		/// <summary>
		/// Полное описание учётной единицы
		/// </summary>
		public string полноеОписание { get; set; }


		/// <summary>
		/// Регион учётной единицы
		/// </summary>
		public string регион { get; set; }


		/// <summary>
		/// Адрес учётной единицы
		/// </summary>
		public string адрес { get; set; }


		/// <summary>
		/// Залогодержатели учётной единицы
		/// </summary>
		public ОЗалогодержателе[] залогодержатели { get; set; }


		/// <summary>
		/// Реквизиты учётной единицы
		/// </summary>
		public Object реквизиты { get; set; }


		/// <summary>
		///  классификация учётной единицы
		/// </summary>
		public eclass[] классификация { get; set; }

		/// <summary>
		/// Привязка учетной единицы к группе КМ
		/// </summary>
		public string группа_имущества { get; set; }
	}

	/// <summary>
	/// Classification entry for an accounting unit. This class has no Serializable attribute,
	/// unlike Учётная_единица which holds an array of it, so binary or runtime serialization of an
	/// accounting unit with a non-empty classification fails on this type; XML serialization does
	/// not need the attribute.
	/// </summary>
	public class eclass
	{
		/// <summary>
		/// Идентификатор типа
		/// </summary>
		public string id { get; set; }


		/// <summary>
		///  наименование типа
		/// </summary>
		public string Наименование { get; set; }
	}

	/// <summary>
	/// Pledge holder of an accounting unit. ama_id is ordinal and is only meaningful together with
	/// its owning unit. An empty залогодержатели array means the unit has no pledge holders; a null
	/// one means the field was not set.
	/// </summary>
	[System.Serializable()]
	public class ОЗалогодержателе
	{
		/// <summary>
		/// порядковый идентификатор залогодержателя
		/// </summary>
		public string ama_id { get; set; }

		/// <summary>
		/// Наименование залогодержателя
		/// </summary>
		public string наименование { get; set; }


		/// <summary>
		/// ИНН залогодержателя
		/// </summary>
		public string ИНН { get; set; }
	}
}
