using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.Declension;
using System;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Информация о процедуре, созданной в ЭА, и составленная по открытой ранее процедуре
    /// </summary>
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// Marked JsonIgnore, so this id never appears in the JSON sent with the request and is not
        /// restored when a request is read back; it exists only for in-process use.
        /// </summary>
        [JsonIgnore]
        public Guid ManProcId { get; set; } 

        /// <summary>
        /// Типы процедуры (просят просклонять: и.п. - "конкурсного производства", р.п. - "конкурсного производства", д.п. - "конкурсному производству", т.п. - "конкурсным производством", п.п. - "конкурсном производстве")
        /// </summary>
        [JsonProperty("procedureTypeDeclension")]
        public Declension<string> ProcedureTypeDeclension { get; set; } = new Declension<string>();

        /// <summary>
        /// Название суда полных наименований
        /// </summary>
        [JsonProperty("courtNameDeclension")]
        public Declension<string> CourtNameDeclension { get; set; } = new Declension<string>();

        /// <summary>
        /// Полные формулировки отчеств в родительном падеже
        /// </summary>
        [JsonProperty("managerTitles")]
        public Declension<string> ManagerTitles { get; set; } = new Declension<string>();

        /// <summary>
        /// Сокращенные формулировки ФИО в родительном падеже
        /// </summary>
        [JsonProperty("shortManagerTitles")]
        public Declension<string> ShortManagerTitles { get; set; } = new Declension<string>();

        /// <summary>
        /// Сокращенные формулировки ФИО в родительном падеже без инициалов
        /// </summary>
        [JsonProperty("managerTitlesWithOutIO")]
        public Declension<string> ManagerTitlesWithOutIO { get; set; } = new Declension<string>();

        /// <summary>
        /// Номер акта суда
        /// </summary>
        [JsonProperty("courtActNumber")]
        public string CourtActNumber { get; set; }

        /// <summary>
        /// Адрес суда для исходящего письма
        /// </summary>
        [JsonProperty("courtAddress")]
        public string CourtAddress { get; set; }

        /// <summary>
        /// Дата судебного заседания
        /// </summary>
        [JsonProperty("sessionDate")]
        public string SessionDate { get; set; }

        /// <summary>
        /// Время судебного заседания
        /// </summary>
        [JsonProperty("sessionTime")]
        public string SessionTime { get; set; }

        /// <summary>
        /// Дата размещения (когда указываем, что сообщение размещено)
        /// </summary>
        [JsonProperty("declarationDate")]
        public string DeclarationDate { get; set; }

        /// <summary>
        /// Дата открытия процедуры
        /// </summary>
        [JsonProperty("startDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? StartDate { get; set; }

        /// <summary>
        /// Предельная дата закрытия реестра
        /// </summary>
        [JsonProperty("endDate")]
        public string EndDate { get; set; }

        /// <summary>
        /// Дата закрытия реестра
        /// </summary>
        [JsonProperty("registryCloseDate")]
        public string RegistryCloseDate { get; set; }

        /// <summary>
        /// Informaion about foundation of procedure starting
        /// </summary>
        [JsonProperty("startProcedureInfo")]
        public FoundationInfo StartProcedureInfo { get; set; } = new FoundationInfo();

        /// <summary>
        /// Информация об основаниях, на которые опирается назначенный управляющий
        /// </summary>
        [JsonProperty("assigneeManagerInfo")]
        public FoundationInfo AssigneeManagerInfo { get; set; } = new FoundationInfo();

        /// <summary>
        /// Same shape as the start and assignment foundations, created empty by default so
        /// templates can read its declensions and dates without a null check even when no deceased
        /// data was entered.
        /// </summary>
        [JsonProperty("deceasedInfo")]
        public FoundationInfo DeceasedInfo { get; set; } = new FoundationInfo();

        /// <summary>
        /// Маска исходящего документа
        /// </summary>
        [JsonProperty("mailOutMask")]
        public string MailOutMask { get; set; }

        /// <summary>
        /// Email управляющего
        /// </summary>
        [JsonProperty("managerEmail")]
        public string ManagerEmail { get; set; }

        /// <summary>
        /// Carries no JsonProperty, so Newtonsoft writes it under its own name
        /// "OpenProcedureDocCopyId" rather than in camelCase like every other field; renaming the
        /// property changes the JSON key.
        /// </summary>
        public Guid? OpenProcedureDocCopyId { get; set; }
    }

    /// <summary>
    /// Describes the court document behind one step of the procedure; the same type serves start,
    /// manager assignment and deceased data, so a change here reaches all three JSON blocks.
    /// </summary>
    public class FoundationInfo
    {
        /// <summary>
        /// Название документа, на основании которой была открыта процедура полных наинемнований
        /// </summary>
        [JsonProperty("foundationTypeDeclension")]
        public Declension<string> FoundationTypeDeclension { get; set; } = new Declension<string>();
        
        /// <summary>
        /// Название суда полных наименований
        /// </summary>
        [JsonProperty("courtNameDeclension")]
        public Declension<string> CourtNameDeclension { get; set; } = new Declension<string>();
        
        /// <summary>
        /// Название документа, на основании которой была открыта процедура
        /// </summary>
        [JsonProperty("foundationType")]
        public ManagerProcedure.DocumentOnInproductionProcedure FoundationType { get; set; }
        
        /// <summary>
        /// Дата документа, на основании которой была открыта процедура
        /// </summary>
        [JsonProperty("foundationDate")]
        public string FoundationDate { get; set; }
        
        /// <summary>
        /// Дата вынесения определения
        /// </summary>
        [JsonProperty("resoluteDate")]
        public string ResoluteDate { get; set; }
        
    }
}
