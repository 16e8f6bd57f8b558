using Newtonsoft.Json;

using System;
using System.Linq;
using System.Globalization;
using System.Collections.Generic;

using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.Data.CS.EFRSB
{
	/// <summary>
	/// информация для финального отчета (основная информация + информация для разбора показателей)
	/// </summary>
	public class ReportModelEFRSB
	{
		/// <summary>
		/// информация о юридическом должнике
		/// </summary>
		public EntityDebtorInfo EntityDebtor;

		/// <summary>
		/// информация о физическом должнике
		/// </summary>
		public PhysicalDebtorInfo PhysicalDebtor;

		/// <summary>
		/// информация об АУ
		/// </summary>
		public ManagerInfo Manager;

		/// <summary>
		/// общая информация о процедуре
		/// </summary>
		public ProcedureInfo Procedure;

		/// <summary>
		/// жалобы
		/// </summary>
		public List<ComplaintInfo> Complaints;

		/// <summary>
		/// заявленные аффилированные кредиторы
		/// </summary>
		public List<SubsidiaryInfo> Subsidiaries;

		/// <summary>
		/// предъявленные требования кредиторов
		/// </summary>
		public List<CreditorClaimInfo> CreditorClaims;

		/// <summary>
		/// предъявленные текущие требования
		/// </summary>
		public List<CurrentClaimInfo> CurrentClaims;

		/// <summary>
		/// опись имущества юридического лица
		/// </summary>
		public List<ItemListInfo> ItemList;

		/// <summary>
		/// опись имущества физического лица
		/// </summary>
		public List<PhysicalItemListInfo> PhysicalItemList;

		/// <summary>
		/// данные о завершении процедуры
		/// </summary>
		public ManagerProcedureFinishModel ProcedureFinish;
	}

	/// <summary>
	/// Общие сведения юридического должника
	/// </summary>
	public class EntityDebtorInfo
	{
		/// <summary>
		/// краткое наименование юридического лица
		/// </summary>
		public string ShortName;

		/// <summary>
		/// юридический адрес юридического лица
		/// </summary>
		public string Address;

		/// <summary>
		/// ОГРН юридического лица
		/// </summary>
		public string OGRN;

		/// <summary>
		/// ИНН юридического лица
		/// </summary>
		public string INN;

		/// <summary>
		/// категория юридического лица
		/// </summary>
		public string DebtorCategory;

		/// <summary>
		/// является ли юридическое лица застройщиком
		/// </summary>
		public bool IsBuilder;
	}

	/// <summary>
	/// Общие сведения физического должника
	/// </summary>
	public class PhysicalDebtorInfo
	{
		/// <summary>
		/// фио физического лица
		/// </summary>
		public string FIO;

		/// <summary>
		/// адрес регистрации физического лица
		/// </summary>
		public string Address;

		/// <summary>
		/// снят ли с учета
		/// </summary>
		public bool Deregistred;

		/// <summary>
		/// ИНН физического лица
		/// </summary>
		public string INN;

		/// <summary>
		/// СНИЛС физического лица
		/// </summary>
		public string SNILS;

		/// <summary>
		/// ОГРН ИП
		/// </summary>
		public string OGRNIP;

		/// <summary>
		/// Дата рождения
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime DateOfBirth;

		/// <summary>
		/// Место рождения
		/// </summary>
		public string PlaceOfBirth;
	}

	/// <summary>
	/// Общие сведения об арбитражном управляющем
	/// </summary>
	public class ManagerInfo
	{
		/// <summary>
		/// ФИО
		/// </summary>
		public string FullName;

		/// <summary>
		/// почтовый адрес
		/// </summary>
		public string PostAddress;

		/// <summary>
		/// СРО
		/// </summary>
		public string SRO;

		/// <summary>
		/// адрес СРО
		/// </summary>
		public string AddressSRO;

		/// <summary>
		/// электронная почта
		/// </summary>
		public string Email;
	}

	/// <summary>
	/// Общие сведения о процедуре
	/// </summary>
	public class ProcedureInfo
	{
		/// <summary>
		/// Тип процедуры
		/// </summary>
		public DBCommon.ManagerProcedureType ProcedureType;

		/// <summary>
		/// наименование процедуры
		/// </summary>
		public string ProcedureName;

		/// <summary>
		/// дата начала процедуры
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime StartDate;

		/// <summary>
		/// дата назначения АУ
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime ManagerAssignDate;

		/// <summary>
		/// дата завершения процедуры
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime FinishDate;

		/// <summary>
		/// номер публикации
		/// </summary>
		public string PublicationNumber;

		/// <summary>
		/// дата публикации
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime PublicationDate;

		/// <summary>
		/// арбитражный суд
		/// </summary>
		public string Court;

		/// <summary>
		/// номер дела в суде
		/// </summary>
		public string CaseNumber;

		/// <summary>
		/// дата окончания финанализа
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime FinanalizEndDate;

		/// <summary>
		/// выявленная сумма в ходе финанализа
		/// </summary>
		public double FinanalizTotalSum;

		/// <summary>
		/// инвентаризационная опись
		/// </summary>
		public string InventoryData;

		/// <summary>
		/// дата оценки
		/// </summary>
		public string EstimateDate;

		/// <summary>
		/// история продления процедуры
		/// </summary>
		private IEnumerable<ProcedureContinueInfo> _procedureContinueHistory;
		/// <summary>
		/// Never returns null. A null or empty history is replaced with a new empty List.
		/// </summary>
		public IEnumerable<ProcedureContinueInfo> ProcedureContinueHistory
		{
			get
			{
				// Any() enumerates the stored sequence, so a lazy sequence runs again on every
				// get.
				if (this._procedureContinueHistory == null || !this._procedureContinueHistory.Any())
				{
					this._procedureContinueHistory = new List<ProcedureContinueInfo>();
				}
				return this._procedureContinueHistory;
			}
			set
			{
				// A non-empty value is kept by reference and is not copied. A null or empty value
				// becomes a new empty List.
				if (value != null && value.Any())
				{
					this._procedureContinueHistory = value;
				}
				else
				{
					this._procedureContinueHistory = new List<ProcedureContinueInfo>();
				}
			}
		}
	}

	/// <summary>
	/// история продления процедуры
	/// </summary>
	public class ProcedureContinueInfo
	{
		/// <summary>
		/// дата определения суда о продлении
		/// </summary>
		[JsonConverter(typeof(ProcedureContinueDateConverter))]
		public DateTime? CourtDocDate { get; set; }

		/// <summary>
		/// до какой даты продлился срок проведения процедуры
		/// </summary>
		[JsonConverter(typeof(ProcedureContinueDateConverter))]
		public DateTime ProcedureContinueDate { get; set; }

		/// <summary>
		/// дата вынесения резолютивной части
		/// </summary>
		[JsonConverter(typeof(ProcedureContinueDateConverter))]
		public DateTime? ResoluteDate { get; set; }

		/// <summary>
		/// CanConvert accepts any type, so this converter must only be attached through attributes
		/// on date properties.
		/// </summary>
		private class ProcedureContinueDateConverter : JsonConverter
		{
			public override bool CanConvert(Type objectType)
			{
				return true;
			}

			public override object ReadJson(JsonReader reader, Type objectType, object existingValue,
				JsonSerializer serializer)
			{
				// A JSON null or a missing token gives a null string here. TryParseExact then
				// fails, and null is returned, or DateTime.MinValue for a non-nullable target.
				string str = reader.Value?.ToString();
				DateTime date = DateTime.MinValue;

				// Only the exact day.month.year form with two-digit day and month is accepted. For
				// example, "05.03.2021" reads as 5 March 2021, while "5.3.2021" or "2021-03-05"
				// are not read as dates.
				if (DateTime.TryParseExact(str, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
				{
					// Any time part is dropped, so only the calendar date is kept.
					return date.Date;
				}

				if (objectType == typeof(DateTime))
				{
					return DateTime.MinValue;
				}
				return null;
			}

			public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
			{
				// A DateTime? that holds a value arrives boxed as DateTime and takes this branch.
				// A value of any other type is written as JSON null.
				if (value.GetType().Equals(typeof(DateTime)))
				{
					var date = (DateTime)value;
					// Uses the same pattern the reader expects, so values round-trip. For example,
					// 5 March 2021 is written as "05.03.2021".
					serializer.Serialize(writer, date.ToString("dd.MM.yyyy"));
					return;
				}
				serializer.Serialize(writer, null);
			}

		}
	}

	/// <summary>
	/// Общие сведения о жалобах и заявлениях
	/// </summary>
	public class ComplaintInfo
	{
		/// <summary>
		/// Содержание жалобы
		/// </summary>
		public string Content;

		/// <summary>
		/// Результат рассмотрения жалобы
		/// </summary>
		public string Qualification;

		/// <summary>
		/// Суд
		/// </summary>
		public string Court;

		/// <summary>
		/// Принятые жалобы
		/// </summary>
		public string DecisionTaken;

		/// <summary>
		/// Информация об отзыве жалобы
		/// </summary>
		public string InformationRevision;

		/// <summary>
		/// Дата подачи жалобы
		/// </summary>
		public string FilingDate;
	}

	/// <summary>
	/// Сведения об аффилированных лицах
	/// </summary>
	public class SubsidiaryInfo
	{
		/// <summary>
		/// название аффилированного лица
		/// </summary>
		public string Name;

		/// <summary>
		/// дата заявления
		/// </summary>
		[JsonConverter(typeof(DateConverter))]
		public DateTime Date;

		/// <summary>
		/// решение суда
		/// </summary>
		public string Result;

		/// <summary>
		/// размеры заявленных требований
		/// </summary>
		public decimal ClaimSum;
	}

	/// <summary>
	/// Сведения о заявленных требованиях
	/// </summary>
	public class CreditorClaimInfo
	{
		/// <summary>
		/// очередь
		/// </summary>
		public int Queue;

		/// <summary>
		/// часть очереди
		/// </summary>
		public int Part;

		/// <summary>
		/// размер требования
		/// </summary>
		public decimal ClaimSum;

		/// <summary>
		/// погашено требований
		/// </summary>
		public decimal PaidSum;

		/// <summary>
		/// кредитор является физ. лицом
		/// </summary>
		public bool IsPhysicalCreditor;
	}

	/// <summary>
	/// Сведения о заявленных текущих требованиях
	/// </summary>
	public class CurrentClaimInfo
	{
		/// <summary>
		/// очередь удовлетворения требований
		/// </summary>
		public int Queue;

		/// <summary>
		/// размер требований
		/// </summary>
		public decimal ClaimSum;

		/// <summary>
		/// погашено требований
		/// </summary>
		public decimal PaidSum;

		/// <summary>
		/// по вознаграждению АУ
		/// </summary>
		public bool IsRewardAU;

		/// <summary>
		/// по обязательствам
		/// </summary>
		public string Commitment;
	}

	/// <summary>
	/// Важен порядок полей
	/// </summary>
	public class ItemListInfo
	{
		/// <summary>
		/// наименование
		/// </summary>
		public string Name;

		/// <summary>
		/// балансовая стоимость
		/// </summary>
		public double BalanceSum;

		/// <summary>
		/// стоимость по оценке
		/// </summary>
		public double AssessedSum;

		/// <summary>
		/// группа имущества
		/// </summary>
		public Guid ItemTypeId;

		/// <summary>
		/// продано имущества
		/// </summary>
		public double SoldSum;

		/// <summary>
		/// имущество, переданное залоговиками
		/// </summary>
		public double MortgageeSum;

		/// <summary>
		/// помечен ли пункт на исключение/не включается в конкурсную массу
		/// </summary>
		public bool IsNotIncluded;

		/// <summary>
		/// помечен ли пункт как исключенный из описи
		/// </summary>
		public bool IsExcluded;

		/// <summary>
		/// Примечание
		/// </summary>
		public string Note;
	}

	/// <summary>
	/// Сведения об имуществе физического должника
	/// </summary>
	public class PhysicalItemListInfo
	{
		/// <summary>
		/// наименование
		/// </summary>
		public string Name;

		/// <summary>
		/// стоимость приобретения
		/// </summary>
		public double AcquisitionSum;

		/// <summary>
		/// стоимость АУ
		/// </summary>
		public double DeterminedByAUSum;

		/// <summary>
		/// остаточная стоимость
		/// </summary>
		public double ResidualSum;

		/// <summary>
		/// цена со скидкой
		/// </summary>
		public double AssessedSum;

		/// <summary>
		/// продано
		/// </summary>
		public double SoldSum;

		/// <summary>
		/// передано залоговиком
		/// </summary>
		public double MortgageeSum;

		/// <summary>
		/// тип имущества
		/// </summary>
		public Guid ItemTypeId;

		/// <summary>
		/// является ли погибшим/утраченным/не включается
		/// </summary>
		public bool IsNotIncluded;

		/// <summary>
		/// помечен ли пункт как исключенный из описи
		/// </summary>
		public bool IsExcluded;

		/// <summary>
		/// является ли личным имуществом
		/// </summary>
		public bool IsPersonal;

		/// <summary>
		/// Примечание к пункту описи имущества
		/// </summary>
		public string Note;
	}

}
