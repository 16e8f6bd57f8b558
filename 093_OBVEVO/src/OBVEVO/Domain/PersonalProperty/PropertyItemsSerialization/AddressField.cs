namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    using Newtonsoft.Json;
    /// <summary>
    /// Поле адреса
    /// </summary>
    public class AddressField
    {
        /// <summary>
        /// Конструктор класса <see cref="AddressField"/>
        /// </summary>
        public AddressField()
        {
            // Id and Text start empty instead of null, so a blank field serializes as "" rather
            // than null.
            this.Id = string.Empty;
            this.Text = string.Empty;
        }
        /// <summary>
        /// Id значения в ФИАС
        /// </summary>
        [JsonProperty("id")]
        public string Id { get; set; }

        /// <summary>
        /// Текстовое название
        /// </summary>
        [JsonProperty("text")]
        public string Text { get; set; }
    }
}
