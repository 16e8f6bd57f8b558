using Newtonsoft.Json;

namespace OBVEVO.Domain.Biddings
{
    /// <summary>
    /// Данные для отправки торгов ОТ
    /// </summary>
    public class BiddingData
    {
        /// <summary>
        /// Данные о сообщении
        /// </summary>
        [JsonProperty("сообщение")]
        public MessageData Message { get; set; }
    }

    /// <summary>
    /// Данные о сообщении
    /// </summary>
    public class MessageData
    {
        /// <summary>
        /// Текст объявления
        /// </summary>
        [JsonProperty("текст_объявления")]
        public string Text { get; set; }

        /// <summary>
        /// Дата и время начала подачи заявок
        /// </summary>
        [JsonProperty("дата_время_начала_подачи_заявок")]
        public string DateBeginFilling { get; set; }

        /// <summary>
        /// Дата и время окончания подачи заявок
        /// </summary>
        [JsonProperty("дата_время_окончания_подачи_заявок")]
        public string DateEndFilling { get; set; }

        /// <summary>
        /// Дата и время торгов
        /// </summary>
        [JsonProperty("дата_время_торгов")]
        public string AuctionDateTime { get; set; }

        /// <summary>
        /// Место проведения
        /// </summary>
        [JsonProperty("место_проведения")]
        public string Location { get; set; }

        /// <summary>
        /// Вид торгов
        /// </summary>
        [JsonProperty("вид_торгов")]
        public string TradeType { get; set; }

        /// <summary>
        /// Правила подачи заявок
        /// </summary>
        [JsonProperty("правила_подачи_заявок")]
        public string TradeApllicationsRule { get; set; }

        /// <summary>
        /// Форма подачи предложения о цене
        /// </summary>
        [JsonProperty("форма_подачи_предложения_о_цене")]
        public string TradePriceType { get; set; }

        /// <summary>
        /// Доп. информация
        /// </summary>
        [JsonProperty("доп_информация")]
        public string AdditionalInfo { get; set; }

        /// <summary>
        /// Список лотов
        /// </summary>
        [JsonProperty("список_лотов")]
        public Lot[] Lots { get; set; }
    }

    /// <summary>
    /// Параметры места проведения торгов
    /// </summary>
    public class LocationData
    {
        /// <summary>
        /// id
        /// </summary>
        [JsonProperty("id")]
        public int Id { get; set; }

        /// <summary>
        /// Название
        /// </summary>
        [JsonProperty("название")]
        public string Name { get; set; }
    }

    /// <summary>
    /// Лот
    /// </summary>
    public class Lot
    {
        /// <summary>
        /// Наименование
        /// </summary>
        [JsonProperty("Наименование")]
        public string Name { get; set; }

        /// <summary>
        /// Краткое описание
        /// </summary>
        [JsonProperty("Краткое_описание")]
        public string ShortDescription { get; set; }

        /// <summary>
        /// Начальная цена
        /// </summary>
        [JsonProperty("Начальная_цена")]
        public string StartPrice { get; set; }

        /// <summary>
        /// Шаг аукциона
        /// </summary>
        [JsonProperty("Шаг_аукциона")]
        public string AuctionStep { get; set; }

        /// <summary>
        /// Единица измерения шага аукциона
        /// </summary>
        [JsonProperty("Шаг_аукциона_ед")]
        public string AuctionStepUnit { get; set; }

        /// <summary>
        /// Размер задатка
        /// </summary>
        [JsonProperty("Размер_задатка")]
        public string DepositAmount { get; set; }

        /// <summary>
        /// Единица измерения размера задатка
        /// </summary>
        [JsonProperty("Размер_задатка_ед")]
        public string DepositAmountUnit { get; set; }

        /// <summary>
        /// Информация о снижении цены
        /// </summary>
        [JsonProperty("Снижение_цены")]
        public string PriceReductionInfo { get; set; }

        /// <summary>
        /// Объект конкурсной массы
        /// </summary>
        [JsonProperty("Объект_конкурсной_массы")]
        public System.Collections.Generic.List<BankruptObject> BankruptObject { get; set; }
    }

    /// <summary>
    /// Предмет торгов
    /// </summary>
    public class BankruptObject
    {
        /// <summary>
        /// Название предмета
        /// </summary>
        [JsonProperty("Группа")]
        public string Name { get; set; }
    }
}
