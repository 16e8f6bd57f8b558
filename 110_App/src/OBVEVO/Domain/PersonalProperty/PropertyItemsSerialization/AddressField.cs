using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Элемент адреса: идентификатор и текст
    /// </summary>
    public class AddressField
    {
        /// <summary>
        /// Идентификатор элемента адреса
        /// </summary>
        [JsonProperty("id")]
        public string Id { get; set; }

        /// <summary>
        /// Текст элемента адреса
        /// </summary>
        [JsonProperty("text")]
        public string Text { get; set; }

        /// <summary>
        /// конструктор класса
        /// </summary>
        public AddressField()
        {
            // Both start empty, so an element that is missing from the JSON reads as "".
            Id = string.Empty;
            Text = string.Empty;
        }
    }
}
