using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Declension
{
    /// <summary>
    /// Склонения по падежам
    /// </summary>
    /// <typeparam name="T">Тип обрабатываемых данных</typeparam>
    [Serializable()]
    public class Declension<T>
    {
        /// <summary>
        /// Именительный падеж - ИП
        /// </summary>
        [JsonProperty("nominative")]
        public T Nominative { get; set; }

        /// <summary>
        /// Родительный падеж - РП
        /// </summary>
        [JsonProperty("genitive")]
        public T Genitive { get; set; }

        /// <summary>
        /// Дательный падеж - ДП
        /// </summary>
        [JsonProperty("dative")]
        public T Dative { get; set; }

        /// <summary>
        /// Винительный падеж - ВП
        /// </summary>
        [JsonProperty("accusative")]
        public T Accusative { get; set; }

        /// <summary>
        /// Творительный падеж - ТП
        /// </summary>
        [JsonProperty("ablative")]
        public T Ablative { get; set; }

        /// <summary>
        /// Предложный падеж - ПП
        /// </summary>
        [JsonProperty("prepositional")]
        public T Prepositional { get; set; }
    }
}
