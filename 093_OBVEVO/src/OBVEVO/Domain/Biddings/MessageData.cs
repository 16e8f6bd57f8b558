/*
 * Describes the JSON of a bidding announcement: BiddingData wraps one MessageData under the key
 * "сообщение", and MessageData holds the announcement text, application and auction times, venue,
 * trade type, rules and the array of Lot objects. Property names map to Russian JSON keys through
 * JsonProperty, so a C# property can be renamed freely, but changing a key string stops existing
 * data from being read into that property.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Biddings
{
    public class BiddingData
    {
        /// <summary>
        /// Данные сообщение о торгах.
        /// </summary>
        [JsonProperty("сообщение")]
        public MessageData Message { get; set; }
    }

    public class MessageData
    {
        /// <summary>
        /// Данные сообщение о торгах.
        /// </summary>
        [JsonProperty("текст_объявления")]
        public string Text { get; set; }

        /// <summary>
        /// Dates and times are kept as the raw JSON strings; nothing here parses them or checks
        /// their format.
        /// </summary>
        [JsonProperty("дата_время_начала_подачи_заявок")]
        public string DateBeginFilling { get; set; }

        [JsonProperty("дата_время_окончания_подачи_заявок")]
        public string DateEndFilling { get; set; }

        [JsonProperty("дата_время_торгов")]
        public string AuctionDateTime { get; set; }

        [JsonProperty("место_проведения")]
        public string Location { get; set; }

        [JsonProperty("вид_торгов")]
        public string TradeType { get; set; }

        [JsonProperty("правила_подачи_заявок")]
        public string TradeApllicationsRule { get; set; }

        [JsonProperty("форма_подачи_предложения_о_цене")]
        public string TradePriceType { get; set; }

        [JsonProperty("доп_информация")]
        public string AdditionalInfo { get; set; }

        [JsonProperty("список_лотов")]
        public Lot[] Lots { get; set; }
    }

    public class LocationData
    {
        /// <summary>
        /// Id места проведения торгов.
        /// </summary>
        [JsonProperty("id")]
        public int Id { get; set; }

        /// <summary>
        /// Название места проведения торгов.
        /// </summary>
        [JsonProperty("название")]
        public string Name { get; set; }
    }
}
