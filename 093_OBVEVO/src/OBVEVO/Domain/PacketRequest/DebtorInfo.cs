using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Информация о должнике
	/// </summary>
    public class DebtorInfo : PersonInfo {
		
		/// <summary>
		/// Информация о смерти
		/// </summary>
	public class DeceasedInfoModel {
		
		/// <summary>
		/// Образан ли
		/// </summary>
		[JsonProperty("deregistred")]
		public Boolean Deregistred {
			get { return deregistred; }
			set { deregistred = value; }
		}
		
		/// <summary>
		/// Дата смерти
		/// </summary>
		[JsonProperty("deathDate")]
		public string DateOfDeath {
			get { return dateOfDeath; }
			set { dateOfDeath = value; }
		}
		
		/// <summary>
		/// Серия свидетельства о смерти
		/// </summary>
		[JsonProperty("certificateSeries")]
		public string CertificateSeries {
			get { return certificateSeries; }
			set { certificateSeries = value; }
		}
		
		/// <summary>
		/// Номер свидетельства о смерти 
		/// </summary>
		[JsonProperty("certificateNumber")]
		public string CertificateNumber {
			get { return certificateNumber; }
			set { certificateNumber = value; }
		}
		
		/// <summary>
		/// Дата выдачи свидетельства о смерти
		/// </summary>
		[JsonProperty("certificateGivenDate")]
		public string CertificateGivenDate {
			get { return certificateGivenDate; }
			set { certificateGivenDate = value; }
		}
		/// <summary>
		/// A freshly built model always serializes "deregistred" as false, so a false value alone
		/// does not tell whether the field was filled in.
		/// </summary>
		private bool deregistred = false;
		private string dateOfDeath;
		private string certificateSeries;
		private string certificateNumber;
		private string certificateGivenDate;
	}
	
	/// <summary>
	/// Информация о руководителе
	/// </summary>
	[JsonProperty("directorFullNames")]
	public Declension<string> DirectorFullNames {
		get { return directorFullNames; }
		set { directorFullNames = value; }
	}
	
	/// <summary>
	/// Starts as an empty PassportInfo, so "prevPassport" is serialized as an object rather than
	/// null even when no earlier passport exists.
	/// </summary>
	[JsonProperty("prevPassport")]
	public PassportInfo PrevPassport {
		get { return prevPassport; }
		set { prevPassport = value; }
	}
	
	/// <summary>
	/// ОГРН
	/// </summary>
	[JsonProperty("ogrn")]
	public string OGRN {
		get { return oGRN; }
		set { oGRN = value; }
	}
	/// <summary>
	/// КПП
	/// </summary>
	[JsonProperty("kpp")]
	public string KPP {
		get { return kPP; }
		set { kPP = value; }
	}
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
	/// Never null on a new DebtorInfo; readers check the fields inside rather than the object
	/// itself for whether death data is present.
	/// </summary>
	[JsonProperty("deceasedInfo")]
	public DeceasedInfoModel DeceasedInfo {
		get { return deceasedInfo; }
		set { deceasedInfo = value; }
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
	/// Почтовый адрес
	/// </summary>
	[JsonProperty("postAddress")]
	public AddressModel PostAddress {
		get { return postAddress; }
		set { postAddress = value; }
	}
	
	/// <summary>
	/// Надпись ФИО на русском если до брака
	/// </summary>
	[JsonProperty("prevFioFormulation")]
	public string PrevFioFormulation {
		get { return prevFioFormulation; }
		set { prevFioFormulation = value; }
	}
	
	/// <summary>
	/// Надпись ФИО кратко на русском если до брака
	/// </summary>
	[JsonProperty("shortPrevFioFormulation")]
	public string ShortPrevFioFormulation {
		get { return shortPrevFioFormulation; }
		set { shortPrevFioFormulation = value; }
	}
	
	/// <summary>
	/// Надпись ФИО на русском если до брака
	/// </summary>
	[JsonProperty("fullPrevFioFormulation")]
	public string FullPrevFioFormulation {
		get { return fullPrevFioFormulation; }
		set { fullPrevFioFormulation = value; }
	}
	
	/// <summary>
	/// Надпись ФИО кратко на русском если до брака
	/// </summary>
	[JsonProperty("fullShortPrevFioFormulation")]
	public string FullShortPrevFioFormulation {
		get { return fullShortPrevFioFormulation; }
		set { fullShortPrevFioFormulation = value; }
	}
	
	/// <summary>
	/// The JSON keys and the class name DebtorAccountInfo are what callers bind to, so renaming
	/// either breaks existing payloads.
	/// </summary>
	[JsonProperty("mainAccount")]
	public DebtorAccountInfo MainAccount {
		get { return mainAccount; }
		set { mainAccount = value; }
	}
	
	/// <summary>
	/// Reference-typed members below start as empty instances so nested objects serialize as empty
	/// objects, not null; string fields stay null until set.
	/// </summary>
	string oGRN;
	Declension<string> directorFullNames = new Declension<string>();
	string kPP;
	PassportInfo prevPassport = new PassportInfo();
	DeceasedInfoModel deceasedInfo = new DeceasedInfoModel();
	string fax;
	string cellPhone;
	string phone;
	string email;
	/// <summary>
	/// Each address gets its own instance, so editing JuridicalAddress never changes PostAddress.
	/// </summary>
	AddressModel juridicalAddress = new AddressModel();
	AddressModel postAddress = new AddressModel();
	string prevFioFormulation;
	string shortPrevFioFormulation;
	string fullPrevFioFormulation;
	string fullShortPrevFioFormulation;

	/// <summary>
	/// Assigning null through the setter replaces this default, and the JSON then carries null.
	/// </summary>
	DebtorAccountInfo mainAccount = new DebtorAccountInfo();

	/// <summary>
	/// Информация о банковском счете
	/// </summary>
public class DebtorAccountInfo {

	/// <summary>
	/// Банк
	/// </summary>
	[JsonProperty("bankName")]
	public string BankName {
		get { return bankName; }
		set { bankName = value; }
	}
	
	/// <summary>
	/// БИК банка
	/// </summary>
	[JsonProperty("bik")]
	public string BIK {
		get { return bik; }
		set { bik = value; }
	}
	
	/// <summary>
	/// Корреспондентский счет
	/// </summary>
	[JsonProperty("correspondentAccount")]
	public string CorrespondentAccount {
		get { return correspondentAccount; }
		set { correspondentAccount = value; }
	}
	
	/// <summary>
	/// Расчетный счет
	/// </summary>
	[JsonProperty("currentAccount")]
	public string СurrentAccount {
		// The property name begins with a Cyrillic letter, so code that looks it up by name with a
		// Latin "C" will not find it; the JSON key "currentAccount" is Latin.
		get { return currentAccount; }
		set { currentAccount = value; }
	}
	string bankName;
	string bik;
	string correspondentAccount;
	/// <summary>
	/// All account values are kept as strings so leading zeros in BIK and account numbers survive.
	/// </summary>
	string currentAccount;
}
    }
}
