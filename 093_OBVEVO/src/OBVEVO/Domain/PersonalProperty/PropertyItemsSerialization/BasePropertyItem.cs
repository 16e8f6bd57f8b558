namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    using Newtonsoft.Json;
    using System;
    using System.ComponentModel;

    public static class PersonalItemOwnershipTypeExtension
    {
        /// <summary>
        /// Reads the DescriptionAttribute of the enum member; a member without one yields an empty
        /// string.
        /// </summary>
        public static string GetDescriptionString(this PersonalItemOwnershipType val)
        {
            // GetField returns null for a value that is not a defined member, such as a cast
            // integer, and this line then throws.
            var attributes = (DescriptionAttribute[])val.GetType().GetField(val.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : string.Empty;
        }
    }

    /// <summary>
    /// Базовый класс для сериализации обьекта Инвентаря (все его поля).
    /// </summary>
    public class BasePropertyItem
    {

        /// <summary>
        /// дополнительный тип собственности для долевой собственности, как должник он имеет "1",
        /// для кредиторов нужно писать расчет долей. Например {количество кредиторов}/{и один должник}.
        /// Сейчас 1/1, да и скорее всего будет так всегда.
        /// </summary>
        public const string SHARE_OWNERSHIP_TYPE = "1";

        /// <summary>
        /// Группировка
        /// </summary>
        [JsonProperty("group_id")]
        public Guid GroupId { get; set; }

        /// <summary>
        /// Класс предмета - автомобиль, денежные средства, ценные бумаги и тп
        /// </summary>
        [JsonProperty("type")]
        public string ItemType { get; set; }

        /// <summary>
        /// Наименование обьекта
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Строка для отчета для дальнейшего форматирования
        /// </summary>
        [JsonProperty("report_string")]
        public string ReportString { get; set; }

        /// <summary>
        /// Строка для дальнейшего формирования отчета по тз
        /// </summary>
        [JsonProperty("inventory_report")]
        public string InventoryReport { get; set; }

        /// <summary>
        /// "Обьект не необходимо включать в КМ"
        /// </summary>
        [JsonProperty("object_not_in_KM")]
        public bool IsExcluded { get; set; }

        /// <summary>
        /// Описание обьекта
        /// </summary>
        [JsonProperty("description")]
        public string Description { get; set; }

        /// <summary>
        /// Единоличная или совместная собственность
        /// </summary>
        [JsonProperty("ownership_type")]
        public string OwnershipType { get; set; }

        /// <summary>
        /// Адрес инвентаря
        /// </summary>
        [JsonProperty("address")]
        public AddressEng Address { get; set; }

        /// <summary>
        /// Address is created up front so items built in code always carry an address object.
        /// </summary>
        public BasePropertyItem()
        {
            this.Address = new AddressEng();
        }
    }
}
