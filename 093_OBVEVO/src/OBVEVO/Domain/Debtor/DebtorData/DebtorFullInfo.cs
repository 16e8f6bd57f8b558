using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
	/// <summary>
	/// Класс хранения подробной информации о должнике
	/// </summary>
	public class DebtorFullInfo
	{
		/// <summary>
		/// Инициализированный базовый конструктор
		/// </summary>
		public DebtorFullInfo()
		{

		}

		/// <summary>
		/// Идентификационный номер должника
		/// </summary>
		[JsonProperty("id")]
		public Guid? Id { get; set; }

		#region Общие данные о должнике

		/// <summary>
		/// Полное имя должника
		/// </summary>
		[JsonProperty("полноеИмя")]
		public string FullName { get; set; }

		/// <summary>
		/// Сокращенное имя должника
		/// </summary>
		[JsonProperty("сокрИмя")]
		public string ShortName { get; set; }

		/// <summary>
		/// Имя должника
		/// </summary>
		[JsonProperty("имя")]
		public string FirstName { get; set; }

		/// <summary>
		/// Фамилия должника
		/// </summary>
		[JsonProperty("фамилия")]
		public string LastName { get; set; }

		/// <summary>
		/// Отчество должника
		/// </summary>
		[JsonProperty("отчество")]
		public string MiddleName { get; set; }

		/// <summary>
		/// Полное имя должника в родительном падеже
		/// </summary>
		[JsonProperty("полноеИмяРодПадеж")]
		public string FullNameGenetive { get; set; }

		/// <summary>
		/// The genitive full name under the name the report-string update (001) and the court-appeal report (085) read
		/// it by reflection.
		/// </summary>
		[JsonIgnore]
		public string полноеИмяРодПадеж => FullNameGenetive;

		/// <summary>
		/// Сокращенное имя должника в родительном падеже
		/// </summary>
		[JsonProperty("сокрИмяРодПадеж")]
		public string ShortNameGenetive { get; set; }

		/// <summary>
		/// Полное имя должника в дательном падеже
		/// </summary>
		[JsonProperty("полноеИмяДатПадеж")]
		public string FullNameDative { get; set; }

		/// <summary>
		/// Полное имя должника в творительном падеже
		/// </summary>
		[JsonProperty("полноеИмяТворПадеж")]
		public string FullNameAblative { get; set; }

		/// <summary>
		/// Полное имя руководителя должника в дательном падеже
		/// </summary>
		[JsonProperty("рукПолноеИмяДатПадеж")]
		public string DirectorFullNameDative { get; set; }

		/// <summary>
		/// Дата рождения должника
		/// </summary>
		[JsonProperty("датаРожд")]
		public string BirthDate { get; set; }

		/// <summary>
		/// Место рождения должника
		/// </summary>
		[JsonProperty("местоРожд")]
		public string BirthPlace { get; set; }

		/// <summary>
		/// СНИЛС должника
		/// </summary>
		[JsonProperty("снилс")]
		public string SNILS { get; set; }

		/// <summary>
		/// ИНН должника
		/// </summary>
		[JsonProperty("инн")]
		public string INN { get; set; }

		/// <summary>
		/// ОГРН должника
		/// </summary>
		[JsonProperty("огрн")]
		public string OGRN { get; set; }

		/// <summary>
		/// КПП должника
		/// </summary>
		[JsonProperty("кпп")]
		public string KPP { get; set; }

		/// <summary>
		/// Юридический адрес должника
		/// </summary>
		[JsonProperty("юрАдрес")]
		public DebtorAddress JuridicalAddress { get; set; }

		/// <summary>
		/// Почтовый адрес должника
		/// </summary>
		[JsonProperty("почтАдрес")]
		public string PostAddress { get; set; }

		/// <summary>
		/// Регион почтового адреса должника
		/// </summary>
		[JsonProperty("почтАдресРегион")]
		public string PostRegion { get; set; }

		/// <summary>
		/// Фамилия руководителя должника
		/// </summary>
		[JsonProperty("рукФамилия")]
		public string DirectorLastName { get; set; }

		/// <summary>
		/// Имя руководителя должника
		/// </summary>
		[JsonProperty("рукИмя")]
		public string DirectorFirstName { get; set; }

		/// <summary>
		/// Отчество руководителя должника
		/// </summary>
		[JsonProperty("рукОтчество")]
		public string DirectorMiddleName { get; set; }

		/// <summary>
		/// Полное имя руководителя должника
		/// </summary>
		[JsonProperty("рукПолноеИмя")]
		public string DirectorFullName { get; set; }

		/// <summary>
		/// Тип руководства должника
		/// </summary>
		[JsonProperty("руководительТип")]        
		public string DirectorType { get; set; }

		/// <summary>
		/// Паспортные данные должника
		/// </summary>
		[JsonProperty("паспДанные")]
		public DebtorPassportData PassportData { get; set; }

		/// <summary>
		/// Предыдущие паспортные данные должника
		/// </summary>
		[JsonProperty("предПаспДанные")]
		public DebtorPreviousPassportData PreviousPassportData { get; set; }

		/// <summary>
		/// Номер факса должника
		/// </summary>
		[JsonProperty("факс")]
		public string Fax { get; set; }

		/// <summary>
		/// Номер мобильного телефона должника
		/// </summary>
		[JsonProperty("мобТел")]
		public string CellPhone { get; set; }

		/// <summary>
		/// Номер телефона должника
		/// </summary>
		[JsonProperty("тел")]
		public string Phone { get; set; }

		/// <summary>
		/// Пол должника  (true - мужской; false - женский)
		/// </summary>
		[JsonProperty("пол")]
		public bool Sex { get; set; }

		/// <summary>
		/// Электронная почта должника
		/// </summary>
		[JsonProperty("элПочта")]
		public string Email { get; set; }

		/// <summary>
		/// Данные о супружеской паре и иждивенцах должника
		/// </summary>
		[JsonProperty("супругиИждивенцы")]
		public DebtorPhysicalModelToLoad Spouses { get; set; }

		/// <summary>
		/// Предыдущие ФИО должника
		/// </summary>
		[JsonProperty("предыдущиеФИО")]
		public DebtorFIO[] PreviousFIOs { get; set; }

		/// <summary>
		/// Формулировка предыдущих ФИО должника
		/// </summary>
		[JsonProperty("формулировкаПредыдущиеФИО")]
		public string FormulationPreviousFIOs { get; set; }

		/// <summary>
		/// Сокращенная формулировка предыдущих ФИО должника
		/// </summary>
		[JsonProperty("сокрФормулировкаПредыдущиеФИО")]
		public string ShortFormulationPreviousFIOs { get; set; }
		
		/// <summary>
		/// Сокращенная формулировка полных предыдущих ФИО должника
		/// </summary>
		[JsonProperty("сокрФормулировкаПолныхПредыдущихФИО")]
		public string ShortFormulationFullPreviousFIOs { get; set; }
		
		/// <summary>
		/// Формулировка полных предыдущих ФИО должника
		/// </summary>
		[JsonProperty("формулировкаПолныхПредыдущихФИО")]
		public string FormulationFullPreviousFIOs { get; set; } 

		/// <summary>
		/// Данные о смерти должника
		/// </summary>
		[JsonProperty("данныеОСмерти")]
		public DebtorDeceasedInfo DeceasedInfo { get; set; }

		#endregion
	}
}
