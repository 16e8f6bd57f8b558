using System;
using System.Collections.Generic;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.DebtorFamily.Dependent;
using OBVEVO.Domain.DebtorFamily.Spouse;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    ///     Должник.
    /// </summary>
    public class DebtorModel
    {
        /// <summary>
        ///  ИД
        /// </summary>
        public Guid DeptorId { get; set; }
        /// <summary>
        /// Название 
        /// </summary>
        public string Fullname { get; set; }
        /// <summary>
        /// Юридическое название 
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Категория в очереди кредиторов (hight,middle,low)
        /// </summary>
        public string Category { get; set; }
        /// <summary>
        ///  ИНН
        /// </summary>
        public string Inn { get; set; }
        /// <summary>
        ///  КПП
        /// </summary>
        public string Kpp { get; set; }
        /// <summary>
        ///  Индекс регистрации (основной адрес)
        /// </summary>
        public string PostIndex { get; set; }
        /// <summary>
        ///  Регион регистрации (основной адрес)
        /// </summary>
        public string Region1 { get; set; }
        /// <summary>
        ///  Город регистрации (основной адрес)
        /// </summary>
        public string City { get; set; }
        /// <summary>
        ///  Полный адрес регистрации (основной адрес)
        /// </summary>
        public string AAddress { get; set; }
        /// <summary>
        ///  Индекс корр. адреса
        /// </summary>
        public string PostIndex2 { get; set; }
        /// <summary>
        ///  Регион корр. адреса
        /// </summary>
        public string Region2 { get; set; }
        /// <summary>
        ///  Город корр. адреса
        /// </summary>
        public string City2 { get; set; }
        /// <summary>
        ///  Полный адрес корр. адреса
        /// </summary>
        public string AAddress2 { get; set; }
        /// <summary>
        ///  Код телефона
        /// </summary>
        public string PhoneCode { get; set; }
        /// <summary>
        ///  Телефон
        /// </summary>
        public string Phone { get; set; }
        /// <summary>
        ///  Факс
        /// </summary>
        public string Fax { get; set; }
        /// <summary>
        ///  Сотовый
        /// </summary>
        public string Celphone { get; set; }
        /// <summary>
        ///  ОГРН
        /// </summary>
        public string Ogrn { get; set; }
        /// <summary>
        ///  Лицевой счет
        /// </summary>
        public string Account { get; set; }
        /// <summary>
        ///  ОКВЭД
        /// </summary>
        public string Okved { get; set; }
        /// <summary>
        ///  ОКПО
        /// </summary>
        public string Okpo { get; set; }
        /// <summary>
        ///  ИД-Контакта доступа к должнику
        /// </summary>
        public string AccountContactId { get; set; }
        /// <summary>
        ///  Имя
        /// </summary>
        public string ManagerFirstname { get; set; }
        /// <summary>
        ///  Фамилия
        /// </summary>
        public string ManagerLastname { get; set; }
        /// <summary>
        ///  Отчество
        /// </summary>
        public string ManagerMiddlename { get; set; }
        /// <summary>
        ///  Тип руководителя
        /// </summary>
        public string ManagerType { get; set; }
        /// <summary>
        ///  Место работы
        /// </summary>
        public string Employer { get; set; }
        /// <summary>
        ///  Статус (действующий)
        /// </summary>
        public int Activity { get; set; }
        /// <summary>
        ///  Статус (закрытое дело)
        /// </summary>
        public int Closed { get; set; }
        /// <summary>
        /// The ЕГРЮЛ exclusion number and date are kept as strings, so no date format is checked on
        /// assignment.
        /// </summary>
        public string Egrulexclusionnumber { get; set; }
        public string Egrulexclusiondate { get; set; }
        public string IfnsId { get; set; }
        /// <summary>
        /// Securitylevel and Territoryfactor are plain strings, with no range or enumeration
        /// applied in this model.
        /// </summary>
        public string Securitylevel { get; set; }
        public string Territoryfactor { get; set; }
        /// <summary>
        /// SyncId is a Guid here but a string in ContactModel, so values cannot be copied between
        /// the two without conversion.
        /// </summary>
        public Guid SyncId { get; set; }
        /// <summary>
        /// The ФСС and ПФР registration numbers are stored as given, with no format check.
        /// </summary>
        public string FssReg { get; set; }
        public string PfrReg { get; set; }
        /// <summary>
        /// имя
        /// </summary>
        public string FirstName { get; set; }
        /// <summary>
        /// фамилия
        /// </summary>
        public string LastName { get; set; }
        /// <summary>
        /// отчество
        /// </summary>
        public string MiddleName { get; set; }
        /// <summary>
        /// Имя, падеж
        /// </summary>
        public string PadezhFirstName { get; set; }
        /// <summary>
        /// Фамилия, падеж
        /// </summary>
        public string PadezhLastName { get; set; }
        /// <summary>
        /// Отчество, падеж
        /// </summary>
        public string PadezhMiddleName { get; set; }
        /// <summary>
        /// Пол
        /// </summary>
        public int Sex { get; set; }
        /// <summary>
        ///  СНИЛС
        /// </summary>
        public string Snils { get; set; }
        /// <summary>
        ///   Серия паспорта
        /// </summary>
        public string PassportSeries { get; set; }
        /// <summary>
        ///   Номер паспорта
        /// </summary>
        public string PassportNumber { get; set; }
        /// <summary>
        ///   Кем выдан паспорт
        /// </summary>
        public string PassportGiven { get; set; }
        /// <summary>
        ///   Дата рождения
        /// </summary>
        public string DateBirth { get; set; }
        /// <summary>
        ///   Место рождения
        /// </summary>
        public string PlaceBirth { get; set; }
        /// <summary>
        ///  Email
        /// </summary>
        public string Email { get; set; }
        /// <summary>
        /// Предыдущие ФИО (Ранее ФИО Должника)
        /// </summary>
        public string PreviousFioList { get; set; }
        /// <summary>
        /// Предыдущие ФИО (Ранее ФИО Должника) родительный падеж 
        /// </summary>
        public string PreviousFioListGenitive { get; set; }
        /// <summary>
        /// Доп. информация
        /// </summary>
        public DebtorPhysicalModel PersonData { get; set; }
        /// <summary>
        /// Супруги
        /// </summary>
        public IList<DebtorFamily.Spouse.Spouse> Spouses { get; set; }
        /// <summary>
        /// Иждивенцы
        /// </summary>
        public IList<DebtorFamily.Dependent.Dependent> Dependents { get; set; }
        /// <summary>
        /// Расширение FA
        /// </summary>
        public DebtorPersonParamsFAModel PersonParamsFAData { get; set; }

    }
}
