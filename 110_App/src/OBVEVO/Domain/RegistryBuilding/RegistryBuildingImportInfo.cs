using System;

namespace OBVEVO.Domain.RegistryBuilding {

    /// <summary>
    /// Структура, описывающая строку в реестре требований
    /// </summary>
    public class RegistryBuildingImportInfo {

        /// <summary>
        /// Количество строк в реестре в сумме по всему документу требований
        /// </summary>
        public static readonly int NEED_ROWS_COUNT = 41;

        /// <summary>
        /// Guid группы требований в Амод (ИД ClaimGroupId)
        /// </summary>
        public Guid? ClaimGroupId { get; set; }

        /// <summary>
        /// Guid группы требований, связанный с заявленной площадью в Амод (ИД DamageClaimGroupId)
        /// </summary>
        public Guid? DamageClaimGroupId { get; set; }

        /// <summary>
        /// ИД помещения
        /// </summary>
        public Guid BuildingId { get; set; }

        /// <summary>
        /// ИД кредитора
        /// </summary>
        public Guid CreditorId { get; set; }

        /// <summary>
        /// ИД контакта
        /// </summary>
        public Guid ContactId { get; set; }

        /// <summary>
        /// Наименование помещения
        /// </summary>
        public string BuildingName { get; set; }

        /// <summary>
        /// Номер помещения в реестре
        /// </summary>
        public string BuildingNumberLine { get; set; }

        /// <summary>
        /// Паспортные данные кредитора
        /// </summary>
        public string CreditorPassportId { get; set; }

        /// <summary>
        /// Sequential number строки реестра в рамках ClaimGroup
        /// </summary>
        public string Number { get; set; }

        /// <summary>
        /// Дата подачи реестра требований
        /// </summary>
        public DateTime? CreditorDateIn { get; set; }

        /// <summary>
        /// Номер строки реестра требований от Кредитора
        /// </summary>
        public long? CreditorNumber { get; set; }

        /// <summary>
        /// Имя кредитора
        /// </summary>
        public string CreditorName { get; set; }

        /// <summary>
        /// Серия паспорта
        /// </summary>
        public string PassportSeries { get; set; }

        /// <summary>
        /// Номер паспорта
        /// </summary>
        public string PassportNumber { get; set; }

        /// <summary>
        /// Кем выдан паспорт
        /// </summary>
        public string PassportGiven { get; set; }

        /// <summary>
        /// Дата выдачи паспорта
        /// </summary>
        public DateTime? PassportDate { get; set; }

        /// <summary>
        /// Код подразделения, выдавшего паспорт
        /// </summary>
        public string PassportCode { get; set; }

        /// <summary>
        /// Адрес кредитора
        /// </summary>
        public string Address { get; set; }

        /// <summary>
        /// Номер телефона кредитора
        /// </summary>
        public string PhoneNumber { get; set; }

        /// <summary>
        /// Электронный адрес кредитора
        /// </summary>
        public string Email { get; set; }

        /// <summary>
        /// Банковские реквизиты кредитора
        /// </summary>
        public string BankRequisites { get; set; }

        /// <summary>
        /// Номер документа, подтверждающий основания для предъявления требования
        /// </summary>
        public string ClaimReasonDocumentNumber { get; set; }

        /// <summary>
        /// Дата документа, подтверждающий основания для предъявления требования
        /// </summary>
        public DateTime? ClaimReasonDocumentDate { get; set; }

        /// <summary>
        /// Сумма уплаченная по ДДУ
        /// </summary>
        public decimal ClaimSumPaid { get; set; }

        /// <summary>
        /// Сумма не уплаченная по ДДУ
        /// </summary>
        public decimal ClaimSumUnpaid { get; set; }

        /// <summary>
        /// Тип помещения
        /// </summary>
        public string PremiseType { get; set; }

        /// <summary>
        /// Номер помещения
        /// </summary>
        public string BuildingNumber { get; set; }

        /// <summary>
        /// Площадь помещения
        /// </summary>
        public string BuildingSquare { get; set; }

        /// <summary>
        /// Количество комнат
        /// </summary>
        public string RoomsCount { get; set; }

        /// <summary>
        /// Номер секции
        /// </summary>
        public string BuildingSection { get; set; }

        /// <summary>
        /// Номер подьезда
        /// </summary>
        public string BuildingEntrance { get; set; }

        /// <summary>
        /// Номер этажа
        /// </summary>
        public string BuildingLevel { get; set; }

        /// <summary>
        /// Цена по ДДУ
        /// </summary>
        public decimal CostDDU { get; set; }

        /// <summary>
        /// Дата подачи требования
        /// </summary>
        public DateTime? DateOfClaim { get; set; }

        /// <summary>
        /// Сумма долга
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Вид требования
        /// </summary>
        public string ClaimType { get; set; }

        /// <summary>
        /// Данные о внесённых платежах
        /// </summary>
        public string BuilderPaymentData { get; set; }

        /// <summary>
        /// Дата отзыва
        /// </summary>
        public DateTime? ClaimCancelDate { get; set; }

        /// <summary>
        /// Сумма отзыва
        /// </summary>
        public decimal ClaimCancelSum { get; set; }

        /// <summary>
        /// Причины исключения требования
        /// </summary>
        public string ClaimExcludedReason { get; set; }

        /// <summary>
        /// Причины изменения требования
        /// </summary>
        public string ClaimChangedReason { get; set; }

        /// <summary>
        /// Наименование ещё не достроенного ОКС
        /// </summary>
        public string ProjectName { get; set; }

        /// <summary>
        /// Номер дома/корпуса
        /// </summary>
        public string HouseNumber { get; set; }

        /// <summary>
        /// Номер корпуса
        /// </summary>
        public string HousingNumber { get; set; }

        /// <summary>
        /// Рыночная стоимость объекта в текущей группе требований
        /// </summary>
        public decimal MarketPrice { get; set; }

        /// <summary>
        /// Дата получения заявления кредитора
        /// </summary>
        public DateTime? DateOfNotificationCreditor { get; set; }

        /// <summary>
        /// Признак сдачи объекта в эксплуатацию
        /// </summary>
        public bool BuildingWasPassed { get; set; }

        /// <summary>
        /// Были ли уже получены компенсационные выплаты по объекту (href:ClaimFund)
        /// </summary>
        public bool BuildingHasCompensation { get; set; }

        /// <summary>
        /// Документально подтвержденный размер ущерба по объекту в текущей группе требований
        /// </summary>
        public decimal AmountOfDamage { get; set; }

        /// <summary>
        /// Признак того, что кредитор - сособственник данного помещения
        /// </summary>
        public bool IsCoOwner { get; set; }
    }
}
