using System;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Fields shared by all property items as stored in their JSON. ItemType equal to
    /// SHARE_OWNERSHIP_TYPE means a share in ownership.
    /// </summary>
    public class BasePropertyItem
    {
        /// <summary>
        /// Расшифровака типа: доля в праве
        /// </summary>
        public const string SHARE_OWNERSHIP_TYPE = "1";
        /// <summary>
        /// Группа предметов, к которой принадлежит предмет
        /// </summary>
        [JsonProperty("group_id")]
        public Guid GroupId { get; set; }

        /// <summary>
        /// Тип предмета. Информация о том любая ли это доля или все имущество.
        /// </summary>
        [JsonProperty("type")]
        public string ItemType { get; set; }

        /// <summary>
        /// Название предмета
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Описание для итогового отчета
        /// </summary>
        [JsonProperty("report_string")]
        public string ReportString { get; set; }

        /// <summary>
        /// Описание для описи имущества
        /// </summary>
        [JsonProperty("inventory_report")]
        public string InventoryReport { get; set; }

        /// <summary>
        /// Исключен ли объект из конкурсной массы
        /// </summary>
        [JsonProperty("object_not_in_KM")]
        public bool IsExcluded { get; set; }

        /// <summary>
        /// Подробное описание, отдельный сегмент
        /// </summary>
        [JsonProperty("description")]
        public string Description { get; set; }

        /// <summary>
        /// Тип принадлежности. Доля или собственное
        /// </summary>
        [JsonProperty("ownership_type")]
        public string OwnershipType { get; set; }

        /// <summary>
        /// Описание адреса предмета на английском
        /// </summary>
        [JsonProperty("address")]
        public AddressEng Address { get; set; }

        public BasePropertyItem()
        {
            // Address starts non-null so report code can read its parts; JSON with "address": null
            // still sets it to null.
            Address = new AddressEng();
        }
    }
}
