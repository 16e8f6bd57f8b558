using System;
using System.Xml.Serialization;

namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Класс для сериализации данных о процедуре банкротства в XML-формат.
    /// </summary>
    [Serializable]
    [XmlRoot("BankruptcyData")]
    public class BankruptcyData
    {
        /// <summary>
        /// Список кредиторов.
        /// </summary>
        public CreditorsList Creditors { get; set; }

        /// <summary>
        /// Список должников.
        /// </summary>
        public DebtorsList Debtors { get; set; }

        /// <summary>
        /// Личные данные.
        /// </summary>
        public PersonData PersonData { get; set; }

        /// <summary>
        /// Имущество.
        /// </summary>
        public Property Property { get; set; }

        /// <summary>
        /// Данные о супруге.
        /// </summary>
        public SpouseData SpouseData { get; set; }

        /// <summary>
        /// Иждивенцы.
        /// </summary>
        public Dependents Dependents { get; set; }

        /// <summary>
        /// Транзакции.
        /// </summary>
        public Transactions Transactions { get; set; }
    }

    /// <summary>
    /// Общий класс для данных, связанных с контрагентами (кредиторами, должниками).
    /// </summary>
    public class ContactBase
    {
        /// <summary>
        /// Уникальный идентификатор.
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Тип контрагента: физическое или юридическое лицо.
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Имя контрагента.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Адрес контрагента.
        /// </summary>
        public AddressType Address { get; set; }

        /// <summary>
        /// ИНН контрагента.
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// Сумма долга перед контрагентом.
        /// </summary>
        public decimal Debt { get; set; }

        /// <summary>
        /// Штрафы и проценты.
        /// </summary>
        public decimal Fines { get; set; }
    }

    /// <summary>
    /// Класс для описания кредитора.
    /// </summary>
    public class Creditor : ContactBase
    {
    }

    /// <summary>
    /// Класс, представляющий список кредиторов.
    /// </summary>
    public class CreditorsList
    {
        /// <summary>
        /// Список кредиторов.
        /// </summary>
        public Creditor[] CreditorList { get; set; }
    }

    /// <summary>
    /// Класс для описания должника.
    /// </summary>
    public class Debtor : ContactBase
    {
        /// <summary>
        /// Общий размер задолженности.
        /// </summary>
        public decimal Total { get; set; }
    }

    /// <summary>
    /// Класс, представляющий список должников.
    /// </summary>
    public class DebtorsList
    {
        /// <summary>
        /// Список должников.
        /// </summary>
        public Debtor[] DebtorList { get; set; }
    }

    /// <summary>
    /// Класс для хранения данных о личности.
    /// </summary>
    public class PersonData
    {
        /// <summary>
        /// Место рождения.
        /// </summary>
        public SimpleAddressType BirthPlace { get; set; }

        /// <summary>
        /// Адрес регистрации.
        /// </summary>
        public AddressType RegistrationAddress { get; set; }

        /// <summary>
        /// Фамилия.
        /// </summary>
        public string LastName { get; set; }

        /// <summary>
        /// Имя.
        /// </summary>
        public string FirstName { get; set; }

        /// <summary>
        /// Отчество.
        /// </summary>
        public string MiddleName { get; set; }

        /// <summary>
        /// Ранее использованные имена.
        /// </summary>
        public string PreviousNames { get; set; }

        /// <summary>
        /// Дата рождения.
        /// </summary>
        public DateTime BirthDate { get; set; }

        /// <summary>
        /// СНИЛС.
        /// </summary>
        public string SNILS { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// Паспортные данные.
        /// </summary>
        public PassportData Passport { get; set; }

        /// <summary>
        /// Признак трудоспособности.
        /// </summary>
        public bool IsEmployable { get; set; }

        /// <summary>
        /// Статус пенсионера.
        /// </summary>
        public bool IsPensioner { get; set; }
    }

    /// <summary>
    /// Класс для описания информации о супруге.
    /// </summary>
    public class SpouseData
    {
    }

    /// <summary>
    /// Класс для описания информации об иждивенцах.
    /// </summary>
    public class Dependents
    {
    }

    /// <summary>
    /// Класс для описания транзакций.
    /// </summary>
    public class Transactions
    {
    }

    /// <summary>
    /// Класс для описания подробного адреса.
    /// </summary>
    public class AddressType : SimpleAddressType
    {
        /// <summary>
        /// Улица.
        /// </summary>
        public string Street { get; set; }

        /// <summary>
        /// Номер дома.
        /// </summary>
        public string HouseNumber { get; set; }

        /// <summary>
        /// Номер строения.
        /// </summary>
        public string BuildingNumber { get; set; }

        /// <summary>
        /// Номер квартиры.
        /// </summary>
        public string ApartmentNumber { get; set; }
    }

    /// <summary>
    /// Класс для описания простого адреса.
    /// </summary>
    public class SimpleAddressType
    {
        /// <summary>
        /// Страна.
        /// </summary>
        public string Country { get; set; }

        /// <summary>
        /// Регион.
        /// </summary>
        public string Region { get; set; }

        /// <summary>
        /// Город.
        /// </summary>
        public string City { get; set; }

        /// <summary>
        /// Населённый пункт.
        /// </summary>
        public string Settlement { get; set; }

        /// <summary>
        /// Полный адрес.
        /// </summary>
        public string FullAddress { get; set; }
    }

    /// <summary>
    /// Класс для хранения данных паспорта.
    /// </summary>
    public class PassportData
    {
        /// <summary>
        /// Тип документа.
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Серия.
        /// </summary>
        public string Series { get; set; }

        /// <summary>
        /// Номер.
        /// </summary>
        public string Number { get; set; }

        /// <summary>
        /// Кем выдан.
        /// </summary>
        public string IssuedBy { get; set; }

        /// <summary>
        /// Дата выдачи.
        /// </summary>
        public string IssueDate { get; set; }

        /// <summary>
        /// Подразделение по коду.
        /// </summary>
        public string DepartmentCode { get; set; }
    }

}
