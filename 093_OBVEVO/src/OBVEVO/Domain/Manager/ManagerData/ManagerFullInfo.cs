namespace OBVEVO.Domain.Manager.ManagerData
{
    using System;
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает информацию об АУ, который пришел из сервиса manager.
    /// </summary>
    public class ManagerFullInfo
    {
        /// <summary>
        /// Id
        /// </summary>
        private Guid? _id;

        /// <summary>
        /// Имя
        /// </summary>
        private string _firstName;

        /// <summary>
        /// Фамилия
        /// </summary>
        private string _lastName;

        /// <summary>
        /// Отчество
        /// </summary>
        private string _middleName;

        /// <summary>
        /// Полное имя
        /// </summary>
        private string _fullName;

        /// <summary>
        /// Полное имя в родительном падеже
        /// </summary>
        private string _fullNameGenetive;

        /// <summary>
        /// Имя АУ в сокращенном формате
        /// </summary>
        private string _shortName;

        /// <summary>
        /// Пол: true - мужской, false - женский.
        /// </summary>
        private bool _sex;

        /// <summary>
        /// Юр. адрес
        /// </summary>
        private ManagerAddress _juridicalAddress;

        /// <summary>
        /// Домашний адрес строкой
        /// </summary>
        private string _homeAddress;

        /// <summary>
        /// Обьект с полями адреса
        /// </summary>
        private ManagerAddressPart _homeAddressPart;

        /// <summary>
        /// Почтовый адрес строкой
        /// </summary>
        private string _postAddress;

        /// <summary>
        /// Обьект с полями адреса
        /// </summary>
        private ManagerAddressPart _postAddressPart;

        /// <summary>
        /// Телефон
        /// </summary>
        private string _phone;

        /// <summary>
        /// Сот. телефон
        /// </summary>
        private string _cellPhone;

        /// <summary>
        /// Эл. почта
        /// </summary>
        private string _email;

        /// <summary>
        /// факс
        /// </summary>
        private string _fax;

        /// <summary>
        /// Серия пасспорта
        /// </summary>
        private string _passportSerial;

        /// <summary>
        /// Номер пасспорта
        /// </summary>
        private string _passportNumber;

        /// <summary>
        /// Кем выдан пасспорт
        /// </summary>
        private string _passportGivenBy;

        /// <summary>
        /// Дата рождения
        /// </summary>
        private string _birthDate;

        /// <summary>
        /// Место рождения
        /// </summary>
        private string _birthPlace;

        /// <summary>
        /// ИНН
        /// </summary>
        private string _inn;

        /// <summary>
        /// Снилс
        /// </summary>
        private string _snils;

        /// <summary>
        /// Обьект с информацией о организации-члене саморегорганизации АУ
        /// </summary>
        private ManagerSro _sro;

        /// <summary>
        /// Рабочий адрес
        /// </summary>
        private string _businessAddress;

        /// <summary>
        /// Id
        /// </summary>
        [JsonProperty("id")]
        public Guid? Id
        {
            // Nullable. A missing or null "id" leaves it null rather than Guid.Empty. A non-GUID
            // string makes deserialization throw.
            get => this._id;
            set => this._id = value;
        }

        /// <summary>
        /// Имя
        /// </summary>
        [JsonProperty("имя")]
        public string FirstName
        {
            // FirstName, LastName and MiddleName map to "имя", "фамилия" and "отчество". Any of
            // them may be null.
            get => this._firstName;
            set => this._firstName = value;
        }

        /// <summary>
        /// Фамилия
        /// </summary>
        [JsonProperty("фамилия")]
        public string LastName
        {
            get => this._lastName;
            set => this._lastName = value;
        }

        /// <summary>
        /// Отчество
        /// </summary>
        [JsonProperty("отчество")]
        public string MiddleName
        {
            // Null or empty for persons without a patronymic. Formatting code must handle that
            // case.
            get => this._middleName;
            set => this._middleName = value;
        }

        /// <summary>
        /// Полное имя
        /// </summary>
        [JsonProperty("полноеИмя")]
        public string FullName
        {
            // The full name is supplied by the service, not composed from the three name parts. It
            // may not match them.
            get => this._fullName;
            set => this._fullName = value;
        }

        /// <summary>
        /// Полное имя в родительном падеже
        /// </summary>
        [JsonProperty("полноеИмяРодПадеж")]
        public string FullNameGenetive
        {
            // The genitive form comes ready-made from the service. Nothing here derives it from
            // FullName.
            get => this._fullNameGenetive;
            set => this._fullNameGenetive = value;
        }

        /// <summary>
        /// Имя АУ в сокращенном формате
        /// </summary>
        [JsonProperty("сокрИмя")]
        public string ShortName
        {
            // The short form is taken as received under "сокрИмя".
            get => this._shortName;
            set => this._shortName = value;
        }

        /// <summary>
        /// Пол: true - мужской, false - женский.
        /// </summary>
        [JsonProperty("пол")]
        public bool Sex
        {
            // A plain bool, so a missing or null "пол" yields false, which means female. An absent
            // value cannot be told apart from female.
            get => this._sex;
            set => this._sex = value;
        }

        /// <summary>
        /// Юр. адрес
        /// </summary>
        [JsonProperty("юрАдрес")]
        public ManagerAddress JuridicalAddress
        {
            // The legal address is a structured ManagerAddress with nested id/text parts. Null if
            // absent.
            get => this._juridicalAddress;
            set => this._juridicalAddress = value;
        }

        /// <summary>
        /// Домашний адрес строкой
        /// </summary>
        [JsonProperty("домашнийАдрес")]
        public string HomeAddress
        {
            // The home address exists twice: as this string and as HomeAddressPart. They are
            // filled independently.
            get => this._homeAddress;
            set => this._homeAddress = value;
        }

        /// <summary>
        /// Обьект с полями адреса
        /// </summary>
        [JsonProperty("домашнийАдресЧасти")]
        public ManagerAddressPart HomeAddressPart
        {
            // The parts object uses ManagerAddressPart (capitalized keys), not ManagerAddress.
            get => this._homeAddressPart;
            set => this._homeAddressPart = value;
        }

        /// <summary>
        /// Почтовый адрес строкой
        /// </summary>
        [JsonProperty("почтовыйАдрес")]
        public string PostAddress
        {
            // The postal address also has a string form and a parts form, filled independently.
            get => this._postAddress;
            set => this._postAddress = value;
        }

        /// <summary>
        /// Обьект с полями адреса
        /// </summary>
        [JsonProperty("почтовыйАдресЧасти")]
        public ManagerAddressPart PostAddressPart
        {
            // Null when "почтовыйАдресЧасти" is absent, even if PostAddress is filled.
            get => this._postAddressPart;
            set => this._postAddressPart = value;
        }

        /// <summary>
        /// Телефон
        /// </summary>
        [JsonProperty("телефон")]
        public string Phone
        {
            // Phone numbers are stored as strings, exactly as received. No format is enforced.
            get => this._phone;
            set => this._phone = value;
        }

        /// <summary>
        /// Сот. телефон
        /// </summary>
        [JsonProperty("сотТелефон")]
        public string CellPhone
        {
            // The mobile number is kept separate from Phone.
            get => this._cellPhone;
            set => this._cellPhone = value;
        }

        /// <summary>
        /// Эл. почта
        /// </summary>
        [JsonProperty("элПочта")]
        public string Email
        {
            // Not validated here.
            get => this._email;
            set => this._email = value;
        }

        /// <summary>
        /// факс
        /// </summary>
        [JsonProperty("факс")]
        public string Fax
        {
            // The fax number, stored as a string.
            get => this._fax;
            set => this._fax = value;
        }

        /// <summary>
        /// Серия пасспорта
        /// </summary>
        [JsonProperty("паспортСерия")]
        public string PassportSerial
        {
            // Passport series and number are stored as separate strings, so leading zeros are
            // kept.
            get => this._passportSerial;
            set => this._passportSerial = value;
        }

        /// <summary>
        /// Номер пасспорта
        /// </summary>
        [JsonProperty("паспортНомер")]
        public string PassportNumber
        {
            // Combine with PassportSerial when printing.
            get => this._passportNumber;
            set => this._passportNumber = value;
        }

        /// <summary>
        /// Кем выдан пасспорт
        /// </summary>
        [JsonProperty("паспортВыдан")]
        public string PassportGivenBy
        {
            // The issuing authority, as free text.
            get => this._passportGivenBy;
            set => this._passportGivenBy = value;
        }

        /// <summary>
        /// Дата рождения
        /// </summary>
        [JsonProperty("датаРожд")]
        public string BirthDate
        {
            // The birth date is a string, not a DateTime. No parsing is done and the format is
            // whatever the service sends.
            get => this._birthDate;
            set => this._birthDate = value;
        }

        /// <summary>
        /// Место рождения
        /// </summary>
        [JsonProperty("местоРожд")]
        public string BirthPlace
        {
            // The birth place, as free text.
            get => this._birthPlace;
            set => this._birthPlace = value;
        }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("инн")]
        public string INN
        {
            // The INN is a string, so leading zeros survive.
            get => this._inn;
            set => this._inn = value;
        }

        /// <summary>
        /// Снилс
        /// </summary>
        [JsonProperty("снилс")]
        public string SNILS
        {
            // The SNILS is kept as received, with or without separators.
            get => this._snils;
            set => this._snils = value;
        }

        /// <summary>
        /// Обьект с информацией о организации-члене саморегорганизации АУ
        /// </summary>
        [JsonProperty("сро")]
        public ManagerSro SRO
        {
            // The self-regulatory body details. Null when "сро" is absent, so check before
            // reaching Info or Address.
            get => this._sro;
            set => this._sro = value;
        }

        /// <summary>
        /// Рабочий адрес
        /// </summary>
        [JsonProperty("рабочийАдрес")]
        public string BusinessAddress
        {
            // The business address is a string only, with no parts counterpart.
            get => this._businessAddress;
            set => this._businessAddress = value;
        }
    }
}
