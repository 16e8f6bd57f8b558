using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.CustomManager;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Основные сведения о должнике
	/// </summary>
	public class DebtorInfo : PersonInfo
	{
		/// <summary>
		/// Основной государственный регистрационный номер
		/// </summary>
		[JsonProperty ("ogrn")]
		public string OGRN { get; set; }

		/// <summary>
		/// Код причины постановки
		/// </summary>
		[JsonProperty ("kpp")]
		public string KPP { get; set; }

		/// <summary>
		/// Факс должника
		/// </summary>
		[JsonProperty ("fax")]
		public string Fax { get; set; }

		/// <summary>
		/// Контактный телефон (мобильный)
		/// </summary>
		[JsonProperty ("cellPhone")]
		public string CellPhone { get; set; }

		/// <summary>
		/// Контактный телефон (стационарный)
		/// </summary>
		[JsonProperty ("phone")]
		public string Phone { get; set; }

		/// <summary>
		/// Контактный e-mail
		/// </summary>
		[JsonProperty ("email")]
		public string Email { get; set; }

		/// <summary>
		/// Формулировка о предыдущем ФИО
		/// </summary>
		[JsonProperty ("prevFioFormulation")]
		public string PrevFioFormulation { get; set; }

		/// <summary>
		/// Формулировка о предыдущем ФИО сокращенная
		/// </summary>
		[JsonProperty ("shortPrevFioFormulation")]
		public string ShortPrevFioFormulation { get; set; }

		/// <summary>
		/// Формулировка о предыдущем ФИО полная
		/// </summary>
		[JsonProperty ("fullPrevFioFormulation")]
		public string FullPrevFioFormulation { get; set; }

		/// <summary>
		/// Формулировка о предыдущем ФИО с дополнением
		/// </summary>
		[JsonProperty ("fullShortPrevFioFormulation")]
		public string FullShortPrevFioFormulation { get; set; }

		/// <summary>
		/// Фамилия с/з(я/я) соответственно т.п. (кого?) с дополнительными контактами
		/// </summary>
		[JsonProperty ("directorFullNames")]
		public Declension<string> DirectorFullNames { get; set; } = new Declension<string>();

		/// <summary>
		/// Прежний паспорт
		/// </summary>
		[JsonProperty ("prevPassport")]
		public PassportInfo PrevPassport { get; set; } = new PassportInfo();

		/// <summary>
		/// Сведения о смерти
		/// </summary>
		[JsonProperty ("deceasedInfo")]
		public DeceasedInfoModel DeceasedInfo { get; set; } = new DeceasedInfoModel();

		/// <summary>
		/// Юридический адрес
		/// </summary>
		[JsonProperty ("juridicalAddress")]
		public AddressModel JuridicalAddress { get; set; } = new AddressModel();

		/// <summary>
		/// Почтовый адрес
		/// </summary>
		[JsonProperty ("postAddress")]
		public AddressModel PostAddress { get; set; } = new AddressModel();

		/// <summary>
		/// Основной счет Должника
		/// </summary>
		[JsonProperty ("mainAccount")]
		public DebtorAccountInfo MainAccount { get; set; } = new DebtorAccountInfo();

		/// <summary>
		/// Death details are kept as plain strings and are not parsed as dates, so their format is
		/// whatever was entered.
		/// </summary>
		public class DeceasedInfoModel
		{
			/// <summary>
			/// The JSON key is spelled "deregistred" and must stay so for stored data to match.
			/// </summary>
			[JsonProperty ("deregistred")]
			public bool Deregistred { get; set; }

			/// <summary>
			/// Дата смерти
			/// </summary>
			[JsonProperty ("deathDate")]
			public string DateOfDeath { get; set; }

			/// <summary>
			/// Серия свидетельства о смерти
			/// </summary>
			[JsonProperty ("certificateSeries")]
			public string CertificateSeries { get; set; }

			/// <summary>
			/// Номер свидетельства о смерти
			/// </summary>
			[JsonProperty ("certificateNumber")]
			public string CertificateNumber { get; set; }

			/// <summary>
			/// Дата выдачи свидетельства о смерти
			/// </summary>
			[JsonProperty ("certificateGivenDate")]
			public string CertificateGivenDate { get; set; }
		}

		/// <summary>
		/// Account requisites stored on the debtor itself, separate from the AccountRequisitesInfo
		/// used in bank packets.
		/// </summary>
		public class DebtorAccountInfo
		{
			/// <summary>
			/// Наименование банка
			/// </summary>
			[JsonProperty ("bankName")]
			public string BankName { get; set; }

			/// <summary>
			/// БИК
			/// </summary>
			[JsonProperty ("bik")]
			public string BIK { get; set; }

			/// <summary>
			/// Кор/счет
			/// </summary>
			[JsonProperty ("correspondentAccount")]
			public string CorrespondentAccount { get; set; }

			/// <summary>
			/// Расч/счет
			/// </summary>
			[JsonProperty ("currentAccount")]
			public string СurrentAccount { get; set; }
		}
	}
}
