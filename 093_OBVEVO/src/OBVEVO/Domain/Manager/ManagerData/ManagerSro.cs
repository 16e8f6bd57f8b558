namespace OBVEVO.Domain.Manager.ManagerData
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает обьект с названием и информацией об организации-члене саморегорганизации АУ, который пришел из сервиса manager.
    /// </summary>
    public class ManagerSro
    {
        /// <summary>
        /// Название
        /// </summary>
        private string _name;

        /// <summary>
        /// Полное название
        /// </summary>
        private string _fullName;

        /// <summary>
        /// Имя в родительном падеже
        /// </summary>
        private string _nameGenetive;

        /// <summary>
        /// Полное имя в родительном падеже
        /// </summary>
        private string _fullNameGenetive;

        /// <summary>
        /// Адрес
        /// </summary>
        private ManagerAddress _address;

        /// <summary>
        /// Номер
        /// </summary>
        private string _number;

        /// <summary>
        /// ИНН
        /// </summary>
        private string _inn;

        /// <summary>
        /// ОГРН
        /// </summary>
        private string _ogrn;

        /// <summary>
        /// Информация о сро
        /// </summary>
        private SroInfo _info;

        /// <summary>
        /// Название
        /// </summary>
        [JsonProperty("имя")]
        public string Name
        {
            // The short name under "имя".
            get => this._name;
            set => this._name = value;
        }

        /// <summary>
        /// Полное название
        /// </summary>
        [JsonProperty("полноеИмя")]
        public string FullName
        {
            // The full name under "полноеИмя".
            get => this._fullName;
            set => this._fullName = value;
        }

        /// <summary>
        /// Имя в родительном падеже
        /// </summary>
        [JsonProperty("имяРодитПадеж")]
        public string NameGenetive
        {
            // The key is "имяРодитПадеж", which differs from "полноеИмяРодПадеж" in
            // ManagerFullInfo. Keep the exact spellings.
            get => this._nameGenetive;
            set => this._nameGenetive = value;
        }

        /// <summary>
        /// Полное имя в родительном падеже
        /// </summary>
        [JsonProperty("полноеИмяРодитПадеж")]
        public string FullNameGenetive
        {
            // The genitive full name under "полноеИмяРодитПадеж".
            get => this._fullNameGenetive;
            set => this._fullNameGenetive = value;
        }

        /// <summary>
        /// Адрес
        /// </summary>
        [JsonProperty("адрес")]
        public ManagerAddress Address
        {
            // The address uses ManagerAddress, while Info.Address uses SroAddress. The same body
            // can carry two differently shaped addresses.
            get => this._address;
            set => this._address = value;
        }

        /// <summary>
        /// Номер
        /// </summary>
        [JsonProperty("номер")]
        public string Number
        {
            // The number is held as a string.
            get => this._number;
            set => this._number = value;
        }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("инн")]
        public string INN
        {
            // The INN appears here and again in Info.INN. The two are filled independently.
            get => this._inn;
            set => this._inn = value;
        }
        
        /// <summary>
        /// ОГРН
        /// </summary>
        [JsonProperty("огрн")]
        public string OGRN
        {
            // The OGRN is likewise duplicated in Info.OGRN.
            get => this._ogrn;
            set => this._ogrn = value;
        }

        /// <summary>
        /// Информация о сро
        /// </summary>
        [JsonProperty("подробно")]
        public SroInfo Info
        {
            // The nested object comes under "подробно". Its keys are Latin snake_case, unlike the
            // Cyrillic keys around it.
            get => this._info;
            set => this._info = value;
        }
    }
}
