namespace OBVEVO.Domain.Manager.ManagerData
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает информацию о сро, который пришел из сервиса manager.
    /// </summary>
    public class SroInfo
    {
        /// <summary>
        /// Специальный код из гос. реестра СРО
        /// </summary>
        private string _id;

        /// <summary>
        /// ИНН
        /// </summary>
        private string _inn;

        /// <summary>
        /// ОГРН
        /// </summary>
        private string _ogrn;

        /// <summary>
        /// Полное имя
        /// </summary>
        private string _title;

        /// <summary>
        /// Короткое имя
        /// </summary>
        private string _shortTitle;

        /// <summary>
        /// Выбранное имя
        /// </summary>
        private string _selectedName;

        /// <summary>
        /// Номер
        /// </summary>
        private string _regNumber;

        /// <summary>
        /// Обьект с адресом
        /// </summary>
        private SroAddress _address;

        /// <summary>
        /// Обьект с адресом
        /// </summary>
        private SroAddress _addressf;

        /// <summary>
        /// Телефон
        /// </summary>
        private string _phone;

        /// <summary>
        /// Эл. почта
        /// </summary>
        private string _email;

        /// <summary>
        /// Фио директора
        /// </summary>
        private string _directorFIO;

        /// <summary>
        /// Id ЕФРСБ
        /// </summary>
        private string _efrsbId;

        /// <summary>
        /// Кол-во АУ
        /// </summary>
        private string _managerCount;

        /// <summary>
        /// Специальный код из гос. реестра СРО
        /// </summary>
        [JsonProperty("id_sro")]
        public string Id
        {
            // Maps to "id_sro", not "id".
            get => this._id;
            set => this._id = value;
        }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string INN
        {
            // Keys in this class are lowercase Latin.
            get => this._inn;
            set => this._inn = value;
        }

        /// <summary>
        /// ОГРН
        /// </summary>
        [JsonProperty("ogrn")]
        public string OGRN
        {
            // The OGRN, as a string.
            get => this._ogrn;
            set => this._ogrn = value;
        }

        /// <summary>
        /// Полное имя
        /// </summary>
        [JsonProperty("title")]
        public string Title
        {
            // The full title.
            get => this._title;
            set => this._title = value;
        }

        /// <summary>
        /// Короткое имя
        /// </summary>
        [JsonProperty("stitle")]
        public string ShortTitle
        {
            // Maps to "stitle".
            get => this._shortTitle;
            set => this._shortTitle = value;
        }

        /// <summary>
        /// Выбранное имя
        /// </summary>
        [JsonProperty("selected_name")]
        public string SelectedName
        {
            // Maps to "selected_name". Which name it holds is set by the service.
            get => this._selectedName;
            set => this._selectedName = value;
        }

        /// <summary>
        /// Номер
        /// </summary>
        [JsonProperty("reg_num")]
        public string RegNumber
        {
            // The registration number, as a string.
            get => this._regNumber;
            set => this._regNumber = value;
        }

        /// <summary>
        /// Обьект с адресом
        /// </summary>
        [JsonProperty("address")]
        public SroAddress Address
        {
            // Address and Addressf are two separate SroAddress objects under "address" and
            // "addressf". Either may be null.
            get => this._address;
            set => this._address = value;
        }

        /// <summary>
        /// Обьект с адресом
        /// </summary>
        [JsonProperty("addressf")]
        public SroAddress Addressf
        {
            // The property keeps the odd name Addressf to match its key.
            get => this._addressf;
            set => this._addressf = value;
        }

        /// <summary>
        /// Телефон
        /// </summary>
        [JsonProperty("phone")]
        public string Phone
        {
            // The phone number, as received.
            get => this._phone;
            set => this._phone = value;
        }

        /// <summary>
        /// Эл. почта
        /// </summary>
        [JsonProperty("email")]
        public string Email
        {
            // The email address, as received.
            get => this._email;
            set => this._email = value;
        }

        /// <summary>
        /// Фио директора
        /// </summary>
        [JsonProperty("director_fio")]
        public string DirectorFIO
        {
            // The director's full name in one string, not split into parts.
            get => this._directorFIO;
            set => this._directorFIO = value;
        }

        /// <summary>
        /// Id ЕФРСБ
        /// </summary>
        [JsonProperty("id_efrsb")]
        public string EfrsbId
        {
            // Maps to "id_efrsb".
            get => this._efrsbId;
            set => this._efrsbId = value;
        }

        /// <summary>
        /// Кол-во АУ
        /// </summary>
        [JsonProperty("count_au")]
        public string ManagerCount
        {
            // The count is a string, not a number. Parse it before doing arithmetic, and expect
            // non-numeric or empty values.
            get => this._managerCount;
            set => this._managerCount = value;
        }
    }
}
