namespace OBVEVO.Domain.Manager.ManagerData
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает обьект с полями о субъекте/районе/городе/улице.
    /// </summary>
    public class ManagerAddressField
    {
        /// <summary>
        /// идентификатор
        /// </summary>
        private string _id;

        /// <summary>
        /// текстовое описание
        /// </summary>
        private string _text;

        /// <summary>
        /// идентификатор
        /// </summary>
        [JsonProperty("id")]
        public string Id
        {
            // The identifier is kept as a string, exactly as received.
            get => this._id;
            set => this._id = value;
        }

        /// <summary>
        /// текстовое описание
        /// </summary>
        [JsonProperty("text")]
        public string Text
        {
            // The display text. Null if absent.
            get => this._text;
            set => this._text = value;
        }
    }
}
