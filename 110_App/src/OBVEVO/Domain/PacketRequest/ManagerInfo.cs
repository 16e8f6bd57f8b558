using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using System;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Сведения об управляющем
	/// </summary>
	public class ManagerInfo : PersonInfo
	{
		/// <summary>
		/// ID в БД
		/// </summary>
		[JsonIgnore]
		public Guid ManagerId { get; set; }
		
		/// <summary>
		/// Факс управляющего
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
		/// Юридический адрес
		/// </summary>
		[JsonProperty ("juridicalAddress")]
        public AddressModel JuridicalAddress { get; set; } = new AddressModel();

		/// <summary>
		/// Домашний адрес
		/// </summary>
		[JsonProperty ("homeAddress")]
        public AddressModel HomeAddress { get; set; } = new AddressModel();
        
		/// <summary>
		/// Почтовый адрес для корреспонденции
		/// </summary>
		[JsonProperty ("correspondAddress")]
        public AddressModel CorrespondAddress { get; set; } = new AddressModel ();

        /// <summary>
        /// Тип адреса управляющего в деловых бумагах
        /// </summary>
        [JsonProperty ("addressForBusinessType")]
		public short AddressForBusinessType { get; set; }
		
		/// <summary>
		/// Возможные значения:
		/// КУ подпись
		/// Сведения о КУ
		/// </summary>
		[JsonProperty ("managerSign")]
		public string ManagerSign { get; set; }

		/// <summary>
		/// Сведения о СРО
		/// </summary>
		[JsonProperty ("sro")]
		public SroInfo Sro { get; set; } = new SroInfo ();


		/// <summary>
		/// API-ID управляющего в Департамент ЦАИС Росреестра
		/// </summary>
		[JsonProperty ("rpssApiId")]
		public string RpssApiId { get; set; }

		/// <summary>
		/// API-Token управляющего в Департамент ЦАИС Росреестра
		/// </summary>
		[JsonProperty ("rpssApiToken")]
		public string RpssApiToken { get; set; }
	}
}
