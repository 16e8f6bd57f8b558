using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.Biddings
{
    /// <summary>
    /// Auction lot; price, step and deposit stay as text, each with a separate unit field, so a
    /// step of "5" with unit "%" and one with a currency unit are told apart only by the unit.
    /// </summary>
    public class Lot
    {
        /// <summary>
        /// Данные о наименовании лота.
        /// </summary>
        [JsonProperty("Наименование")]
        public string Name { get; set; }

        /// <summary>
        /// Краткое описание лота.
        /// </summary>
        [JsonProperty("Краткое_описание")]
        public string ShortDescription { get; set; }

        /// <summary>
        /// Данные о стартовой цене лота.
        /// </summary>
        [JsonProperty("Начальная_цена")]
        public string StartPrice { get; set; }


        /// <summary>
        /// Данные о шаге аукциона.
        /// </summary>
        [JsonProperty("Шаг_аукциона")]
        public string AuctionStep { get; set; }


        /// <summary>
        /// Единица измерения шага аукциона.
        /// </summary>
        [JsonProperty("Шаг_аукциона_ед")]
        public string AuctionStepUnit { get; set; }


        /// <summary>
        /// Данные о размере задатка.
        /// </summary>
        [JsonProperty("Размер_задатка")]
        public string DepositAmount { get; set; }


        /// <summary>
        /// Единица измерения размера задатка.
        /// </summary>
        [JsonProperty("Размер_задатка_ед")]
        public string DepositAmountUnit { get; set; }


        /// <summary>
        /// Данные о снижении цены.
        /// </summary>
        [JsonProperty("Снижение_цены")]
        public string PriceReductionInfo { get; set; }


        /// <summary>
        /// Данные о банкроте.
        /// </summary>
        [JsonProperty("Объект_конкурсной_массы")]
        public List<BankruptObject> BankruptObject { get; set; }
    }

    /// <summary>
    /// Item of the bankruptcy estate; its name is read from the "Группа" key.
    /// </summary>
    public class BankruptObject
    {
        /// <summary>
        /// Данные о наименовании объекта конкурсной массы.
        /// </summary>
        [JsonProperty("Группа")]
        public string Name { get; set; }
    }
}
