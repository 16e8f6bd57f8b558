using System;

namespace OBVEVO.Domain.RegistryBuilding
{
    /// <summary>
    /// Flat record of one claim row in the construction-participants registry import: identifiers
    /// first, then creditor, passport, contract, premise and exclusion data. Optional dates and
    /// numbers are nullable, but the money fields are plain decimals, so an absent amount reads as
    /// 0 and cannot be told apart from a real zero. Premise measurements such as square, rooms and
    /// level are kept as raw strings, so no numeric check happens at this level.
    /// </summary>
    public class RegistryBuildingImportInfo
    {
        /// <summary>
        /// Ид требования
        /// </summary>
        public Guid? ClaimGroupId { get; set; }

        /// <summary>
        /// Ид требования по ДДУ
        /// </summary>
        public Guid? DamageClaimGroupId { get; set; }

        /// <summary>
        /// Ид помещения
        /// </summary>
        public Guid BuildingId { get; set; }

        /// <summary>
        /// Ид кредитора
        /// </summary>
        public Guid CreditorId { get; set; }

        /// <summary>
        /// Ид контакта
        /// </summary>
        public Guid ContactId { get; set; }

        /// <summary>
        /// Наименование объекта строительства
        /// </summary>
        public string BuildingName { get; set; }

        /// <summary>
        /// Номер объекта
        /// </summary>
        public string BuildingNumberLine { get; set; }

        /// <summary>
        /// ПНФЛ кредитора
        /// </summary>
        public string CreditorPassportId { get; set; }

        /// <summary>
        /// Порядковый № записи в единой электронной базе данных участников строительства  
        /// </summary>
        public string Number { get; set; }

        /// <summary>
        /// Дата внесения записи о кредиторе в единую электронную базу данных участников строительства
        /// </summary>
        public DateTime? CreditorDateIn { get; set; }

        /// <summary>
        /// Порядковый номер требования кредитора
        /// </summary>
        public long? CreditorNumber { get; set; }

        /// <summary>
        /// Фамилия, имя, отчество либо наименование кредитора в соответствии с учредительными документами
        /// </summary>
        public string CreditorName { get; set; }

        /// <summary>
        /// Серия документа, удостоверяющего личность кредитора - физического лица
        /// </summary>
        public string PassportSeries { get; set; }

        /// <summary>
        /// Номер документа, удостоверяющего личность кредитора - физического лица
        /// </summary>
        public string PassportNumber { get; set; }

        /// <summary>
        /// Кем выдан документ, удостоверяющий личность кредитора - физического лица
        /// </summary>
        public string PassportGiven { get; set; }

        /// <summary>
        /// Дата выдачи документа, удостоверяющего личность кредитора - физического лица
        /// </summary>
        public DateTime? PassportDate { get; set; }

        /// <summary>
        /// Код подразделения, выдавшего документ, удостоверяющий личность кредитора - физического лица
        /// </summary>
        public string PassportCode { get; set; }

        /// <summary>
        /// Адрес кредитора
        /// </summary>
        public string Address { get; set; }

        /// <summary>
        /// Контактный номер телефона
        /// </summary>
        public string PhoneNumber { get; set; }

        /// <summary>
        /// Адрес электронной почты
        /// </summary>
        public string Email { get; set; }

        /// <summary>
        /// Банковские реквизиты
        /// </summary>
        public string BankRequisites { get; set; }

        /// <summary>
        /// Номер документа, на основании которого возникло требование кредитора
        /// </summary>
        public string ClaimReasonDocumentNumber { get; set; }

        /// <summary>
        /// Дата документа, на основании которого возникло требование кредитора
        /// </summary>
        public DateTime? ClaimReasonDocumentDate { get; set; }

        /// <summary>
        /// Сумма требования кредитора в отношении объекта долевого строительства, оплаченная в полном объеме
        /// </summary>
        public decimal ClaimSumPaid { get; set; }

        /// <summary>
        /// Сумма требования кредитора в отношении объекта долевого строительства, не оплаченная в полном объеме
        /// </summary>
        public decimal ClaimSumUnpaid { get; set; }

        /// <summary>
        /// Тип объекта долевого строительства (квартира, нежилое помещение, машиноместо,и т.п.)
        /// </summary>
        public string PremiseType { get; set; }

        /// <summary>
        /// Номер объекта долевого строительства
        /// </summary>
        public string BuildingNumber { get; set; }

        /// <summary>
        /// Площадь объекта долевого строительства
        /// </summary>
        public string BuildingSquare { get; set; }

        /// <summary>
        /// Количество комнат
        /// </summary>
        public string RoomsCount { get; set; }

        /// <summary>
        /// Секция (корпус) многоквартирного дома
        /// </summary>
        public string BuildingSection { get; set; }

        /// <summary>
        /// Строительный номер подъезда
        /// </summary>
        public string BuildingEntrance { get; set; }

        /// <summary>
        /// Этаж размещения объекта долевого строительства
        /// </summary>
        public string BuildingLevel { get; set; }

        /// <summary>
        /// Цена объекта долевого строительства в соответствии с договором
        /// </summary>
        public decimal CostDDU { get; set; }

        /// <summary>
        /// Дата включения в реестр требований кредиторов
        /// </summary>
        public DateTime? DateOfClaim { get; set; }

        /// <summary>
        /// Сумма денежного требования кредитора
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Тип требования (основное требование, размер компенсации некачественного товара, выплата процентов и неустойки за просрочку, цена дополнительного товара или дополнительной работы и т.д.
        /// </summary>
        public string ClaimType { get; set; }

        /// <summary>
        /// Сведения об оплате застройщику стоимости объекта долевого строительства
        /// </summary>
        public string BuilderPaymentData { get; set; }

        /// <summary>
        /// Дата исключения из реестра требований
        /// </summary>
        public DateTime? ClaimCancelDate { get; set; }

        /// <summary>
        /// Сумма требования, по которому принято частичноедовлетворение, либо которое удовлетворено в полномобъеме
        /// </summary>
        public decimal ClaimCancelSum { get; set; }

        /// <summary>
        /// Основания исключения из реестра требований кредиторов
        /// </summary>
        public string ClaimExcludedReason { get; set; }

        /// <summary>
        /// Основания изменения реестраттребований кредиторов
        /// </summary>
        public string ClaimChangedReason { get; set; }

        /// <summary>
        /// Проект строительства
        /// </summary>
        public string ProjectName { get; set; }

        /// <summary>
        /// Строительный номер дома
        /// </summary>
        public string HouseNumber { get; set; }

        /// <summary>
        /// Номер корпуса
        /// </summary>
        public string HousingNumber { get; set; }

        /// <summary>
        /// Рыночная стоимость объекта ДДУ
        /// </summary>
        public decimal MarketPrice { get; set; }

        /// <summary>
        /// Дата уведомления кредитора
        /// </summary>
        public DateTime? DateOfNotificationCreditor { get; set; }

        /// <summary>
        /// Передано ли помещение кредитору
        /// </summary>
        public bool BuildingWasPassed { get; set; }

        /// <summary>
        /// Идентификатор наличия компенсации
        /// </summary>
        public bool BuildingHasCompensation { get; set; }

        /// <summary>
        /// Размер ущерба
        /// </summary>
        public decimal AmountOfDamage { get; set; }

        /// <summary>
        /// Является ли кредитор сособственником
        /// </summary>
        public bool IsCoOwner { get; set; }

        /// <summary>
        /// Expected number of columns in an import row. It is a fixed count, so adding or removing
        /// a column in the source layout means changing this value along with the mapping that
        /// reads the row. It is static readonly rather than const, so other assemblies read the
        /// current value at run time instead of a copy baked in when they were built.
        /// </summary>
        public static readonly int NEED_ROWS_COUNT = 41;
    }

    /// <summary>
    /// Pairs the claim's ordinal number with its line number. Both are non-nullable longs, so an
    /// unset value is 0.
    /// </summary>
    public class ClaimNumbers
    {
        /// <summary>
        /// Порядковый номер требования кредитора
        /// </summary>
        public long Number { get; set; }

        /// <summary>
        /// Порядковый номер требования кредитора
        /// </summary>
        public long NumberLine { get; set; }
    }
}
