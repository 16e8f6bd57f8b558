using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Информация о арбитражном управляющем
	/// </summary>
    public class ManagerInfo : PersonInfo {

        /// <summary>
        /// Идентификатор арбитражного управляющего
        /// </summary>
        [JsonIgnore]
        public Guid ManagerId {
            get { return managerId; }
            set { managerId = value; }
        }
        Guid managerId;

		/// <summary>
		/// Факс
		/// </summary>
		[JsonProperty("fax")]
		public string Fax {
			get { return fax; }
			set { fax = value; }
		}
		
		[JsonProperty("cellPhone")]
		public string CellPhone {
			get { return cellPhone; }
			set { cellPhone = value; }
		}
		
		[JsonProperty("phone")]
		public string Phone {
			get { return phone; }
			set { phone = value; }
		}
		
		[JsonProperty("email")]
		public string Email {
			get { return email; }
			set { email = value; }
		}
		
		/// <summary>
		/// Юридический адрес
		/// </summary>
		[JsonProperty("juridicalAddress")]
		public AddressModel JuridicalAddress {
			get { return juridicalAddress; }
			set { juridicalAddress = value; }
		}
		
		/// <summary>
		/// Адрес регистрации из паспорта
		/// </summary>
		[JsonProperty("homeAddress")]
		public AddressModel HomeAddress {
			get { return homeAddress; }
			set { homeAddress = value; }
		}
		
		/// <summary>
		/// Адрес для корреспонденции
		/// </summary>
		[JsonProperty("correspondAddress")]
		public AddressModel CorrespondAddress {
			get { return correspondAddress; }
			set { correspondAddress = value; }
		}


		/// <summary>
		/// Адрес для типового документа Тип организации
		/// 1-юридический профадрес,
		/// 2-домашний профадрес
		/// 3-или специально созданный профадрес
		/// </summary>
		[JsonProperty("addressForBusinessType")]
		public short AddressForBusinessType {
			get { return addressForBusinessType; }
			set { addressForBusinessType = value; }
		}
		string fax;
		string cellPhone;
		string phone;
		string email;
		/// <summary>
		/// Each address starts as its own empty instance, so the three never share state.
		/// </summary>
		AddressModel juridicalAddress = new AddressModel();
		AddressModel homeAddress = new AddressModel();
		AddressModel correspondAddress = new AddressModel();
		short addressForBusinessType;

		/// <summary>
		/// Сведения о СРО
		/// </summary>
		[JsonProperty("sro")]
		public SroInfo Sro {
			get { return sro; }
			set { sro = value; }
		}
		/// <summary>
		/// Starts as an empty SroInfo, so "sro" serializes as an object even when no association is
		/// set.
		/// </summary>
		SroInfo sro = new SroInfo();

		/// <summary>
		/// Подпись ПУ
		/// </summary>	
		[JsonProperty("managerSign")]
		public string ManagerSign {
			get { return managerSign; }
			set { managerSign = value; }
		}

		/// <summary>
		/// Идентификатор API для ЕФРСБ
		/// </summary>
		[JsonProperty("rpssApiId")]
		public string RpssApiId {
			get { return rpssApiId; }
			set { rpssApiId = value; }
		}


		/// <summary>
		/// Токен API для ЕФРСБ
		/// </summary>
		[JsonProperty("rpssApiToken")]
		public string RpssApiToken {
			get { return rpssApiToken; }
			set { rpssApiToken = value; }
		}
		string managerSign;
		string rpssApiId;
		string rpssApiToken;
	}
}
