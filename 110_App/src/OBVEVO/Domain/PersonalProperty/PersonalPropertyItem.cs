using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty
{
    /// <summary>
    /// One property item of a procedure. The full item data is in ItemInfo as JSON text; the other
    /// fields are copies for lists and reports.
    /// </summary>
    public class PersonalPropertyItem
    {   
        /// <summary>
        /// ID Имущества
        /// </summary>
        [JsonProperty("itemId")]
        public Guid ItemId { get; set; }
        /// <summary>
        /// ID процедуры
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }
        /// <summary>
        /// ID группы
        /// </summary>
        [JsonProperty("groupId")]
        public Guid GroupId { get; set; }
        /// <summary>
        /// Полная информация об объекте в сериализованном виде JSON
        /// </summary>
        [JsonProperty("json")]
        public string ItemInfo { get; set; }
        /// <summary>
        /// Цена на которую был выставлен объект с учетом снижения
        /// </summary>
        [JsonProperty("priceByManager")]
        public double PriceByManager { get; set; }
        /// <summary>
        /// Цена оценки
        /// </summary>
        [JsonProperty("priceByAppraisal")]
        public double PriceByAppraisal { get; set; }
        /// <summary>
        /// Цена продажи объекта
        /// </summary>
        [JsonProperty("priceSold")]
        public double PriceSold { get; set; }

        /// <summary>
        /// Укороченное название объекта для таблиц и прочих узких полей
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }
        /// <summary>
        /// Построчный номер вида имущества. По нему же сортировка в реплике
        /// </summary>
        [JsonProperty("itemNumber")]
        public int ItemNumber { get; set; }
        /// <summary>
        /// Длинное название предмета для формирования отчета
        /// </summary>
        [JsonProperty("reportString")]
        public string ReportString { get; set; }
        /// <summary>
        /// Длинное название предмета для формирования отчета в описи имущества
        /// </summary>
        [JsonProperty("inventoryReport")]
        public string InventoryReport { get; set; }
        /// <summary>
        /// Исключен из конкурсной массы или нет
        /// </summary>
        [JsonProperty("isExcluded")]
        public bool IsExcluded { get; set; }
        /// <summary>
        /// Причина исключения из конкурсной массы, заполняется самим управляющим
        /// </summary>
        [JsonProperty("reasonForExcluded")]
        public string ReasonForExcluded { get; set; }
        /// <summary>
        /// Имеет ли прикрепленные файлы
        /// </summary>
        [JsonProperty("hasPinnedFile")]
        public bool HasPinnedFile { get; set; }
        /// <summary>
        /// Признак того, что объект принадлежит залогодержателю
        /// </summary>
        [JsonProperty("ownedByMortgagee")]
        public bool OwnedByMortgagee { get; set; }
        /// <summary>
        /// Идентификатор требования залогодержателя
        /// </summary>
        [JsonProperty("claimId")]
        public Guid? ClaimId { get; set; }   
        /// <summary>
        /// Поле способа реализации имущества - Инвентаризация\Оценка
        /// </summary>
        [JsonProperty("methodImplementation")]
        public string MethodImplementation { get; set; }
        /// <summary>
        /// Произведена ли оплата имущества
        /// </summary>
        [JsonProperty("isSalePaid")]
        public bool IsSalePaid { get; set; }

    }
}
