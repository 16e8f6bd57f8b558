namespace OBVEVO.Domain.PersonalProperty
{
    using Newtonsoft.Json;
    using System;

    /// <summary>
    /// Предмет Домашнего инвентаря, сериализованный класс для базы данных
    /// </summary>
    public class PersonalPropertyItem
    {
        /// <summary>
        /// Id предмета
        /// </summary>
        [JsonProperty("itemId")]
        public Guid ItemId { get; set; }

        /// <summary>
        /// Id процедуры
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Id группы
        /// </summary>
        [JsonProperty("groupId")]
        public Guid GroupId { get; set; }

        /// <summary>
        /// Сериализованный PropertyItem с данными о предмете ДИ
        /// </summary>
        [JsonProperty("json")]
        public string ItemInfo { get; set; }

        /// <summary>
        /// Цена по данным Управляющего
        /// </summary>
        [JsonProperty("priceByManager")]
        public double PriceByManager { get; set; }

        /// <summary>
        /// Цена по данным Оценщика
        /// </summary>
        [JsonProperty("priceByAppraisal")]
        public double PriceByAppraisal { get; set; }

        /// <summary>
        /// Цена реализации
        /// </summary>
        [JsonProperty("priceSold")]
        public double PriceSold { get; set; }

        /// <summary>
        /// Название предмета
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Номер предмета
        /// </summary>
        [JsonProperty("itemNumber")]
        public int ItemNumber { get; set; }

        /// <summary>
        /// Строка для отчета управляющего
        /// </summary>
        [JsonProperty("reportString")]
        public string ReportString { get; set; }

        /// <summary>
        /// Строка для отчета по результатам инвентаризации
        /// </summary>
        [JsonProperty("inventoryReport")]
        public string InventoryReport { get; set; }

        /// <summary>
        /// Признак "Обьект не включать в КМ"
        /// </summary>
        [JsonProperty("isExcluded")]
        public bool IsExcluded { get; set; }

        /// <summary>
        /// Причина "Обьект не включать в КМ"
        /// </summary>
        [JsonProperty("reasonForExcluded")]
        public string ReasonForExcluded { get; set; }

        /// <summary>
        /// Есть ли файл закрепленный за обьектом
        /// </summary>
        [JsonProperty("hasPinnedFile")]
        public bool HasPinnedFile { get; set; }

        /// <summary>
        /// Предмет находится в залоге у кредитора
        /// </summary>
        [JsonProperty("ownedByMortgagee")]
        public bool OwnedByMortgagee { get; set; }

        /// <summary>
        /// ИД претензии для обьекта
        /// </summary>
        [JsonProperty("claimId")]
        public Guid? ClaimId { get; set; }

        /// <summary>
        /// Метод реализации инвентаря
        /// </summary>
        [JsonProperty("methodImplementation")]
        public string MethodImplementation { get; set; }

        /// <summary>
        /// Продана/не продана
        /// </summary>
        [JsonProperty("isSalePaid")]
        public bool IsSalePaid { get; set; }
    }
}
