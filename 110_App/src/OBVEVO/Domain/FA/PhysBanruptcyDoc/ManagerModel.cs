using System;
namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    ///     Управляющий.
    /// </summary>
    public class ManagerModel
    {
        /// <summary>
        ///     ИД
        /// </summary>
        public Guid Id { get; set; }
        /// <summary>
        ///     Имя
        /// </summary>
        public string FirstName { get; set; }
        /// <summary>
        ///     Отчество
        /// </summary>
        public string MiddleName { get; set; }
        /// <summary>
        ///     Фамилия
        /// </summary>
        public string LastName { get; set; }
        /// <summary>
        ///     Пол
        /// </summary>
        public int Sex { get; set; }
        /// <summary>
        ///     Индекс основного адреса
        /// </summary>
        public string AIndex { get; set; }
        /// <summary>
        ///     Регион основного адреса
        /// </summary>
        public string ARegion { get; set; }
        /// <summary>
        ///     Город основного адреса
        /// </summary>
        public string ACity { get; set; }
        /// <summary>
        ///     Основной адрес
        /// </summary>
        public string AAdress { get; set; }
        /// <summary>
        ///     Индекс юр. адреса
        /// </summary>
        public string HIndex { get; set; }
        /// <summary>
        ///     Регион юр. адреса
        /// </summary>
        public string HRegion { get; set; }
        /// <summary>
        ///     Город юр. адреса
        /// </summary>
        public string HCity { get; set; }
        /// <summary>
        ///     Юр. адрес
        /// </summary>
        public string HAddress { get; set; }
        /// <summary>
        ///     Корреспондентский адрес
        /// </summary>
        public string CAddress { get; set; }
        /// <summary>
        ///     Телефон
        /// </summary>
        public string Phone { get; set; }
        /// <summary>
        ///     Факс
        /// </summary>
        public string Fax { get; set; }
        /// <summary>
        ///     Email
        /// </summary>
        public string Email { get; set; }
        /// <summary>
        ///     Серия паспорта
        /// </summary>
        public string PassportSeries { get; set; }
        /// <summary>
        ///     Номер паспорта
        /// </summary>
        public string PassportNumber { get; set; }
        /// <summary>
        ///     Паспорт выдан
        /// </summary>
        public string PassportGiven { get; set; }
        /// <summary>
        ///     Член СРО
        /// </summary>
        public string MemeberOf { get; set; }
        /// <summary>
        ///     Название
        /// </summary>
        public string ShortSro { get; set; }
        /// <summary>
        ///     Номер в СРО
        /// </summary>
        public string MemberNumber { get; set; }
        /// <summary>
        ///     Адрес СРО
        /// </summary>
        public string SroAddress { get; set; }
        /// <summary>
        ///     ИНН СРО
        /// </summary>
        public string SroInn { get; set; }
        /// <summary>
        ///     ОГРН СРО
        /// </summary>
        public string SroOgrn { get; set; }
        /// <summary>
        ///     Страхование. Номер
        /// </summary>
        public string EnsurNumber { get; set; }
        /// <summary>
        ///     Страхование. Компания страхования
        /// </summary>
        public string EnsurName { get; set; }
        /// <summary>
        ///     Диплом УФО
        /// </summary>
        public string DiplomaNumber { get; set; }
        /// <summary>
        ///     Почтовый адрес по умолчанию
        /// </summary>
        public string DefaultPostAddress { get; set; }
        /// <summary>
        ///     ИНН УФО
        /// </summary>
        public string Inn { get; set; }
        /// <summary>
        ///     СНИЛС УФО
        /// </summary>
        public string Snils { get; set; }
        /// <summary>
        ///     Фотография. Base64-encoded
        /// </summary>
        public string PhotoImage { get; set; }
        /// <summary>
        ///     Контрольная сумма должника
        /// </summary>
        public string DebtorCheckSum { get; set; }
        /// <summary>
        ///     Информация о должнике
        /// </summary>
        public string DebtorInfo { get; set; }
        /// <summary>
        ///     Логин ЕФИР
        /// </summary>
        public string ElrolorLogin { get; set; }
        /// <summary>
        ///     Пароль ЕФИР
        /// </summary>
        public string ElrolorPswrd { get; set; }
        /// <summary>
        ///     Идентификатор синхронизации
        /// </summary>
        public Guid SyncId { get; set; }
        /// <summary>
        ///     IIS. Файловое хранилище
        /// </summary>
        public string Filestorage { get; set; }
        /// <summary>
        ///     Аналители. Логин
        /// </summary>
        public string AnaliticsLogin { get; set; }
        /// <summary>
        ///     Аналители. Пароль
        /// </summary>
        public string AnaliticsPswrd { get; set; }
        /// <summary>
        ///     Арбитраж. Логин
        /// </summary>
        public string ArbitrLogin { get; set; }
        /// <summary>
        ///     Арбитраж. Пароль
        /// </summary>
        public string ArbitrPswrd { get; set; }
        /// <summary>
        ///   Переписка
        /// </summary>
        public string CorrespAddressJson { get; set; }
        /// <summary>
        ///  СРО
        /// </summary>
        public string SroAddressJson { get; set; }
    }
}
