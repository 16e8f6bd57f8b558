using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.CustomManager;
using OBVEVO.Domain.Declension;
using System;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Процедура управляющего
	/// </summary>
	public class ManagerProcedureInfo
	{
		/// <summary>
		/// ID процедуры в БД
		/// </summary>
		[JsonIgnore]
		public Guid ManProcId { get; set; }

        /// <summary>
        /// № акта о возбуждении производства по делу о банкротстве
        /// </summary>
        [JsonProperty ("courtActNumber")]
        public string CourtActNumber { get; set; }

        /// <summary>
        /// Адрес суда (ул.,д.,город)
        /// </summary>
        [JsonProperty ("courtAddress")]
        public string CourtAddress { get; set; }


        /// <summary>
        /// Дата заседания суда, об утверждении управляющего
        /// </summary>
        [JsonProperty ("sessionDate")]
        public string SessionDate { get; set; }

        /// <summary>
        /// Время заседания суда
        /// </summary>
        [JsonProperty ("sessionTime")]
        public string SessionTime { get; set; }

        /// <summary>
        /// Копия решения суда в коллегиальном виде
        /// </summary>
        public Guid? OpenProcedureDocCopyId { get; set; }


        /// <summary>
        /// Дата предъявления документа о праве
        /// </summary>
        [JsonProperty ("declarationDate")]
		public string DeclarationDate { get; set; }

		/// <summary>
		/// Дата введения процедуры банкротства
		/// </summary>
		[JsonProperty ("startDate")]
		[JsonConverter (typeof (DateConverter))]
		public DateTime? StartDate { get; set; }

		/// <summary>
		/// Дата окончания процедуры банкротства
		/// </summary>
		[JsonProperty ("endDate")]
		public string EndDate { get; set; }

		/// <summary>
		/// Дата закрытия реестра
		/// </summary>
		[JsonProperty ("registryCloseDate")]
		public string RegistryCloseDate { get; set; }

		/// <summary>
		/// Маска исходящего письма
		/// </summary>
		[JsonProperty ("mailOutMask")]
		public string MailOutMask { get; set; }

		/// <summary>
		/// Email управляющего записанный в процедуре
		/// </summary>
		[JsonProperty ("managerEmail")]
		public string ManagerEmail { get; set; }

		/// <summary>
		/// Форматированная процедура. Пример "процедуры N для физического лица"
		/// </summary>
		[JsonProperty ("procedureTypeDeclension")]
		public Declension<string> ProcedureTypeDeclension { get; set; } = new Declension<string> ();

        /// <summary>
        /// Формы собственности судов/регионов в дат. и именит. падежах
        /// ("...по Арбитражному суду", "По Арбитражному суду ...")
        /// </summary>
        [JsonProperty ("courtNameDeclension")]
		public Declension<string> CourtNameDeclension { get; set; } = new Declension<string> ();

		/// <summary>
		/// Профиль внешнего управляющего (обвязка должность+ФИО)
		/// </summary>
		[JsonProperty ("managerTitles")]
		public Declension<string> ManagerTitles { get; set; } = new Declension<string> ();

		/// <summary>
		/// Профиль внешнего управляющего (обвязка должность+__________________)
		/// </summary>
		[JsonProperty ("shortManagerTitles")]
		public Declension<string> ShortManagerTitles { get; set; } = new Declension<string> ();

		/// <summary>
		/// Профиль внешнего управляющего (__________________)
		/// </summary>
		[JsonProperty ("managerTitlesWithOutIO")]
		public Declension<string> ManagerTitlesWithOutIO { get; set; } = new Declension<string> ();

		/// <summary>
		/// Параметры из запроса К-51 Заявления о возбуждении процедуры
		/// </summary>
		[JsonProperty ("startProcedureInfo")]
		public FoundationInfo StartProcedureInfo { get; set; } = new FoundationInfo();


		/// <summary>
		/// Параметры из запроса К-51 Заявления о назначении управляющим
		/// </summary>
		[JsonProperty ("assigneeManagerInfo")]
		public FoundationInfo AssigneeManagerInfo { get; set; } = new FoundationInfo();

		/// <summary>
		/// Параметры из запроса К-64 запросе о смерти
		/// </summary>
		[JsonProperty ("deceasedInfo")]
		public FoundationInfo DeceasedInfo { get; set; } = new FoundationInfo ();
	}
}
