using System;

using System.Xml.Serialization;
using System.Xml.Schema;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    /// Менеджер
    /// Данный модуль является машинным представлением сущности "Менеджер" (Уполномоченный, арбитражный управляющий) для целей обмена данными в с рамках процедуры несостоятельности
    /// Уникальным идентификатором данного класса является поле Id
    /// </summary>
    public partial class ManagerModel
    {
        /// <summary>
        /// Первичный ключ/идентификатор менеджера. В БД имеет тип uniqueidentifier. В данной модели представлен в виде System.Guid
        /// </summary>
        private System.Guid _id;
        /// <summary>
        /// Имя менеджера
        /// </summary>
        private string _firstName;
        /// <summary>
        /// Отчество менеджера
        /// </summary>
        private string _middleName;
        /// <summary>
        /// Фамилия менеджера
        /// </summary>
        private string _lastName;
        /// <summary>
        /// Пол менеджера
        /// Мужской (0), Женский (1), Другой (2)
        /// Это поле является лишь вспомогательным, определяющим пол менеджера в тех местах, где это невозможно установить автоматически
        /// </summary>
        private int _sex;
        /// <summary>
        /// Индекс адреса регистрации менеджера
        /// </summary>
        private string _aIndex;
        /// <summary>
        /// Регион (субъект) адреса регистрации менджера
        /// </summary>
        private string _aRegion;
        /// <summary>
        /// Город (населенный пункт) адреса регистрации менбаджера
        /// </summary>
        private string _aCity;
        /// <summary>
        /// Адрес регистрации менеджера
        /// </summary>
        private string _aAdress;
        /// <summary>
        /// Индекс адреса места проживания менеджера
        /// </summary>
        private string _hIndex;
        /// <summary>
        /// Регион (субъект) адреса места проживания менджера
        /// </summary>
        private string _hRegion;
        /// <summary>
        /// Город (населенный пункт) адреса места проживания менбаджера
        /// </summary>
        private string _hCity;
        /// <summary>
        /// Адрес места проживания менеджера
        /// </summary>
        private string _hAddress;
        /// <summary>
        /// Корреспондентский адрес менеджера
        /// </summary>
        private string _cAddress;
        /// <summary>
        /// Телефон менеджера
        /// </summary>
        private string _phone;
        /// <summary>
        /// Факс менеджера
        /// </summary>
        private string _fax;
        /// <summary>
        /// E-mail адрес менеджера
        /// </summary>
        private string _email;
        /// <summary>
        /// Серия паспорта менеджера
        /// </summary>
        private string _passportSeries;
        /// <summary>
        /// Номер паспорта менеджера
        /// </summary>
        private string _passportNumber;
        /// <summary>
        /// Место выдачи паспорта менеджера
        /// </summary>
        private string _passportGiven;
        /// <summary>
        /// Член какой СРО является менеджер
        /// Наименование СРО, члену которой является менджер в полном объеме
        /// </summary>
        private string _memeberOf;
        /// <summary>
        /// Краткое наименование СРО
        /// </summary>
        private string _shortSro;
        /// <summary>
        /// Номер при вступлении в СРО
        /// </summary>
        private string _memberNumber;
        /// <summary>
        /// Адрес СРО
        /// </summary>
        private string _sroAddress;
        /// <summary>
        /// ИНН СРО
        /// </summary>
        private string _sroInn;
        /// <summary>
        /// ОГРН СРО
        /// </summary>
        private string _sroOgrn;
        /// <summary>
        /// Регистрационный номер страхования ответственности менеджера
        /// </summary>
        private string _ensurNumber;
        /// <summary>
        /// Полное наименование страховой организации
        /// </summary>
        private string _ensurName;
        /// <summary>
        /// Номер диплома менеджера
        /// </summary>
        private string _diplomaNumber;
        /// <summary>
        /// Основной почтовый адрес менеджера
        /// </summary>
        private string _defaultPostAddress;
        /// <summary>
        /// ИНН
        /// </summary>
        private string _inn;
        /// <summary>
        /// СНИЛС
        /// </summary>
        private string _snils;
        /// <summary>
        /// Фотография менеджера
        /// </summary>
        private string _photoImage;
        /// <summary>
        /// Контрольная сумма сведений о менеджерах. Пример значения: 2457192e35b117c659aab772167029dd
        /// </summary>
        private string _debtorCheckSum;
        /// <summary>
        /// Информация о менеджерах в формате XML. Здесь при передаче всегда отправляется только одна запись, содержащая всю информацию о текущем менеджере
        /// </summary>
        private string _debtorInfo;
        /// <summary>
        /// Идентификатор и пароль для работы с блогом на ЕФРСБ
        /// </summary>
        private string _elrolorLogin;
        private string _elrolorPswrd;

        /// <summary>
        /// Для внутреннего использования в системе синхронизации
        /// </summary>
        private System.Guid _syncId;
        /// <summary>
        /// Файловое хранилище (данное поле для внутреннего использования)
        /// Значение: Google Disk, для Yandex Disk и Dropbox на данный момент используются одноименные обработчики (не написанны)
        /// </summary>
        private string _filestorage;
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        private string _analiticsLogin;
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        private string _analiticsPswrd;

        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        private string _arbitrLogin;
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        private string _arbitrPswrd;
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        private string _correspAddressJson;
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        private string _sroAddressJson;

        /// <summary>
        /// Первичный ключ/идентификатор менеджера. В БД имеет тип uniqueidentifier. В данной модели представлен в виде System.Guid
        /// </summary>
        public System.Guid Id
        {
            // Every property in this class is a plain field accessor with no validation, so null,
            // empty and any length of value are stored as given.
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }
        /// <summary>
        /// Имя менеджера
        /// </summary>
        public string FirstName
        {
            get
            {
                return _firstName;
            }
            set
            {
                _firstName = value;
            }
        }
        /// <summary>
        /// Отчество менеджера
        /// </summary>
        public string MiddleName
        {
            get
            {
                return _middleName;
            }
            set
            {
                _middleName = value;
            }
        }
        /// <summary>
        /// Фамилия менеджера
        /// </summary>
        public string LastName
        {
            get
            {
                return _lastName;
            }
            set
            {
                _lastName = value;
            }
        }
        /// <summary>
        /// Пол менеджера
        /// Мужской (0), Женский (1), Другой (2)
        /// Это поле является лишь вспомогательным, определяющим пол менеджера в тех местах, где это невозможно установить автоматически
        /// </summary>
        public int Sex
        {
            // Values outside 0 to 2 are not rejected. Unset, the field is 0, so a record with no
            // sex given reads as the first value in the list above.
            get
            {
                return _sex;
            }
            set
            {
                _sex = value;
            }
        }
        /// <summary>
        /// Индекс адреса регистрации менеджера
        /// </summary>
        public string AIndex
        {
            get
            {
                return _aIndex;
            }
            set
            {
                _aIndex = value;
            }
        }
        /// <summary>
        /// Регион (субъект) адреса регистрации менджера
        /// </summary>
        public string ARegion
        {
            get
            {
                return _aRegion;
            }
            set
            {
                _aRegion = value;
            }
        }
        /// <summary>
        /// Город (населенный пункт) адреса регистрации менбаджера
        /// </summary>
        public string ACity
        {
            get
            {
                return _aCity;
            }
            set
            {
                _aCity = value;
            }
        }
        /// <summary>
        /// Адрес регистрации менеджера
        /// </summary>
        public string AAdress
        {
            // The property keeps the field's spelling, so serialized output uses the name AAdress,
            // while the residential address uses HAddress.
            get
            {
                return _aAdress;
            }
            set
            {
                _aAdress = value;
            }
        }
        /// <summary>
        /// Индекс адреса места проживания менеджера
        /// </summary>
        public string HIndex
        {
            get
            {
                return _hIndex;
            }
            set
            {
                _hIndex = value;
            }
        }
        /// <summary>
        /// Регион (субъект) адреса места проживания менджера
        /// </summary>
        public string HRegion
        {
            get
            {
                return _hRegion;
            }
            set
            {
                _hRegion = value;
            }
        }
        /// <summary>
        /// Город (населенный пункт) адреса места проживания менбаджера
        /// </summary>
        public string HCity
        {
            get
            {
                return _hCity;
            }
            set
            {
                _hCity = value;
            }
        }
        /// <summary>
        /// Адрес места проживания менеджера
        /// </summary>
        public string HAddress
        {
            get
            {
                return _hAddress;
            }
            set
            {
                _hAddress = value;
            }
        }
        /// <summary>
        /// Корреспондентский адрес менеджера
        /// </summary>
        public string CAddress
        {
            get
            {
                return _cAddress;
            }
            set
            {
                _cAddress = value;
            }
        }
        /// <summary>
        /// Телефон менеджера
        /// </summary>
        public string Phone
        {
            get
            {
                return _phone;
            }
            set
            {
                _phone = value;
            }
        }
        /// <summary>
        /// Факс менеджера
        /// </summary>
        public string Fax
        {
            get
            {
                return _fax;
            }
            set
            {
                _fax = value;
            }
        }
        /// <summary>
        /// E-mail адрес менеджера
        /// </summary>
        public string Email
        {
            get
            {
                return _email;
            }
            set
            {
                _email = value;
            }
        }
        /// <summary>
        /// Серия паспорта менеджера
        /// </summary>
        public string PassportSeries
        {
            get
            {
                return _passportSeries;
            }
            set
            {
                _passportSeries = value;
            }
        }
        /// <summary>
        /// Номер паспорта менеджера
        /// </summary>
        public string PassportNumber
        {
            get
            {
                return _passportNumber;
            }
            set
            {
                _passportNumber = value;
            }
        }
        /// <summary>
        /// Место выдачи паспорта менеджера
        /// </summary>
        public string PassportGiven
        {
            get
            {
                return _passportGiven;
            }
            set
            {
                _passportGiven = value;
            }
        }
        /// <summary>
        /// Член какой СРО является менеджер
        /// Наименование СРО, члену которой является менджер в полном объеме
        /// </summary>
        public string MemeberOf
        {
            // The spelling is part of the public name; renaming it changes the serialized name.
            get
            {
                return _memeberOf;
            }
            set
            {
                _memeberOf = value;
            }
        }
        /// <summary>
        /// Краткое наименование СРО
        /// </summary>
        public string ShortSro
        {
            get
            {
                return _shortSro;
            }
            set
            {
                _shortSro = value;
            }
        }
        /// <summary>
        /// Номер при вступлении в СРО
        /// </summary>
        public string MemberNumber
        {
            get
            {
                return _memberNumber;
            }
            set
            {
                _memberNumber = value;
            }
        }
        /// <summary>
        /// Адрес СРО
        /// </summary>
        public string SroAddress
        {
            get
            {
                return _sroAddress;
            }
            set
            {
                _sroAddress = value;
            }
        }
        /// <summary>
        /// ИНН СРО
        /// </summary>
        public string SroInn
        {
            get
            {
                return _sroInn;
            }
            set
            {
                _sroInn = value;
            }
        }
        /// <summary>
        /// ОГРН СРО
        /// </summary>
        public string SroOgrn
        {
            get
            {
                return _sroOgrn;
            }
            set
            {
                _sroOgrn = value;
            }
        }
        /// <summary>
        /// Регистрационный номер страхования ответственности менеджера
        /// </summary>
        public string EnsurNumber
        {
            get
            {
                return _ensurNumber;
            }
            set
            {
                _ensurNumber = value;
            }
        }
        /// <summary>
        /// Полное наименование страховой организации
        /// </summary>
        public string EnsurName
        {
            get
            {
                return _ensurName;
            }
            set
            {
                _ensurName = value;
            }
        }
        /// <summary>
        /// Номер диплома менеджера
        /// </summary>
        public string DiplomaNumber
        {
            get
            {
                return _diplomaNumber;
            }
            set
            {
                _diplomaNumber = value;
            }
        }
        /// <summary>
        /// Основной почтовый адрес менеджера
        /// </summary>
        public string DefaultPostAddress
        {
            get
            {
                return _defaultPostAddress;
            }
            set
            {
                _defaultPostAddress = value;
            }
        }
        /// <summary>
        /// ИНН
        /// </summary>
        public string Inn
        {
            get
            {
                return _inn;
            }
            set
            {
                _inn = value;
            }
        }
        /// <summary>
        /// СНИЛС
        /// </summary>
        public string Snils
        {
            get
            {
                return _snils;
            }
            set
            {
                _snils = value;
            }
        }
        /// <summary>
        /// Фотография менеджера
        /// </summary>
        public string PhotoImage
        {
            // The image is held as a string, in whatever encoding the caller uses.
            get
            {
                return _photoImage;
            }
            set
            {
                _photoImage = value;
            }
        }
        /// <summary>
        /// Контрольная сумма сведений о менеджерах. Пример значения: 2457192e35b117c659aab772167029dd
        /// </summary>
        public string DebtorCheckSum
        {
            // This value is stored as given. Nothing here computes or checks it against the other
            // fields, so it goes stale when they change.
            get
            {
                return _debtorCheckSum;
            }
            set
            {
                _debtorCheckSum = value;
            }
        }
        /// <summary>
        /// Информация о менеджерах в формате XML. Здесь при передаче всегда отправляется только одна запись, содержащая всю информацию о текущем менеджере
        /// </summary>
        public string DebtorInfo
        {
            // XML text kept as a string; the model neither parses nor validates it.
            get
            {
                return _debtorInfo;
            }
            set
            {
                _debtorInfo = value;
            }
        }
        /// <summary>
        /// Идентификатор и пароль для работы с блогом на ЕФРСБ
        /// </summary>
        public string ElrolorLogin
        {
            get
            {
                return _elrolorLogin;
            }
            set
            {
                _elrolorLogin = value;
            }
        }
        /// <summary>
        /// Holds the password that pairs with ElrolorLogin, kept as plain text in memory and in any
        /// serialized copy of this model.
        /// </summary>
        public string ElrolorPswrd
        {
            get
            {
                return _elrolorPswrd;
            }
            set
            {
                _elrolorPswrd = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования в системе синхронизации
        /// </summary>
        public System.Guid SyncId
        {
            // Defaults to Guid.Empty when never assigned.
            get
            {
                return _syncId;
            }
            set
            {
                _syncId = value;
            }
        }
        /// <summary>
        /// Файловое хранилище (данное поле для внутреннего использования)
        /// Значение: Google Disk, для Yandex Disk и Dropbox на данный момент используются одноименные обработчики (не написанны)
        /// </summary>
        public string Filestorage
        {
            // Free text; any value is accepted, and nothing here selects a handler from it.
            get
            {
                return _filestorage;
            }
            set
            {
                _filestorage = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        public string AnaliticsLogin
        {
            get
            {
                return _analiticsLogin;
            }
            set
            {
                _analiticsLogin = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        public string AnaliticsPswrd
        {
            get
            {
                return _analiticsPswrd;
            }
            set
            {
                _analiticsPswrd = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        public string ArbitrLogin
        {
            get
            {
                return _arbitrLogin;
            }
            set
            {
                _arbitrLogin = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        public string ArbitrPswrd
        {
            get
            {
                return _arbitrPswrd;
            }
            set
            {
                _arbitrPswrd = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        public string CorrespAddressJson
        {
            get
            {
                return _correspAddressJson;
            }
            set
            {
                _correspAddressJson = value;
            }
        }
        /// <summary>
        /// Для внутреннего использования (не задействовано)
        /// </summary>
        public string SroAddressJson
        {
            get
            {
                return _sroAddressJson;
            }
            set
            {
                _sroAddressJson = value;
            }
        }
    }
}
