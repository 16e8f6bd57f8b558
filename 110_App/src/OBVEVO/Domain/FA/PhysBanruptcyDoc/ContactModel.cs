using System;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    ///     Контакт-Модель.
    /// </summary>
    public class ContactModel
    {
        /// <summary>
        ///     ИД
        /// </summary>
        public Guid ContactId { get; set; }

        /// <summary>
        ///     Тип контакта
        /// </summary>
        public Guid TypeId { get; set; }

        /// <summary>
        ///     Имя
        /// </summary>
        public string Firstname { get; set; }

        /// <summary>
        ///     Фамилия
        /// </summary>
        public string Lastname { get; set; }

        /// <summary>
        ///     Отчество
        /// </summary>
        public string Middlename { get; set; }

        /// <summary>
        ///     Пол
        /// </summary>
        public int Sex { get; set; }

        /// <summary>
        ///     Индекс основного адреса
        /// </summary>
        public string PostIndex { get; set; }

        /// <summary>
        ///     Регион основного адреса
        /// </summary>
        public string Region1 { get; set; }

        /// <summary>
        ///     Город основного адреса
        /// </summary>
        public string City { get; set; }

        /// <summary>
        ///     Основной адрес
        /// </summary>
        public string AAddress { get; set; }

        /// <summary>
        ///     Код телефона
        /// </summary>
        public string PhoneCode { get; set; }

        /// <summary>
        ///     Телефон
        /// </summary>
        public string Phone { get; set; }

        /// <summary>
        ///     Сотовый
        /// </summary>
        public string Celphone { get; set; }

        /// <summary>
        ///     Факс
        /// </summary>
        public string Fax { get; set; }

        /// <summary>
        ///     Описание
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        ///     ИНН
        /// </summary>
        public string Inn { get; set; }

        /// <summary>
        ///     КПП
        /// </summary>
        public string Kpp { get; set; }

        /// <summary>
        ///     Наименование банка
        /// </summary>
        public string BankName { get; set; }

        /// <summary>
        ///     Бик банка
        /// </summary>
        public string BankBik { get; set; }

        /// <summary>
        ///     Корр. Счет
        /// </summary>
        public string BankKorrschet { get; set; }

        /// <summary>
        ///     Расчетный счет
        /// </summary>
        public string BankSchet { get; set; }

        /// <summary>
        ///     Аккредитован в страховой комп.
        /// </summary>
        public string IsAccredited { get; set; }

        /// <summary>
        ///     ОГРН
        /// </summary>
        public string Ogrn { get; set; }

        /// <summary>
        ///     Организация
        /// </summary>
        public string Author { get; set; }

        /// <summary>
        ///     Наименование отделения банка
        /// </summary>
        public string BankBranchName { get; set; }

        /// <summary>
        ///     Лицевой счет банка
        /// </summary>
        public string BankLicschet { get; set; }

        /// <summary>
        ///     Является филиалом для расчетов (letter)
        /// </summary>
        public string BankIsStructured { get; set; }

        /// <summary>
        ///     Реквизиты
        /// </summary>
        public string BankRequisites { get; set; }

        /// <summary>
        ///     Идентификатор синхронизации
        /// </summary>
        public string SyncId { get; set; }

        /// <summary>
        ///     Индекс корр.адреса
        /// </summary>
        public string PostIndex2 { get; set; }

        /// <summary>
        ///     Регион корр.адреса
        /// </summary>
        public string Region2 { get; set; }

        /// <summary>
        ///     Город корр.адреса
        /// </summary>
        public string City2 { get; set; }

        /// <summary>
        ///     Корр.Адрес
        /// </summary>
        public string AAddress2 { get; set; }

        /// <summary>
        ///     Email
        /// </summary>
        public string Email { get; set; }

        /// <summary>
        /// ID паспорта
        /// </summary>
        public string PassportId  { get; set; }

        /// <summary>
        /// Серия паспорта
        /// </summary>
        public string PassportSeries  { get; set; }

        /// <summary>
        /// Номер паспорта
        /// </summary>
        public string PassportNumber  { get; set; }

        /// <summary>
        /// дата выдачи и кем выдан
        /// </summary>
        public string PassportGiven   { get; set; }

        /// <summary>
        /// Аккаунт-ИД клиента.
        /// </summary>
        public string AccountContactId { get; set; }

        /// <summary>
        /// Директор. Фамилия И.О.
        /// </summary>
        public string Director { get; set; }
    }
}
