using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Declension
{
    /// <summary>
    /// Падежи
    /// </summary>
    /// <typeparam name="T"></typeparam>
    [Serializable]
    public class Declension<T>
    {
        /// <summary>
        /// Именительный
        /// </summary>
        [JsonProperty("nominative")]
        public T Nominative { get; set; }

        /// <summary>
        /// Родительный
        /// </summary>
        [JsonProperty("genitive")]
        public T Genitive { get; set; }

        /// <summary>
        /// Дательный
        /// </summary>
        [JsonProperty("dative")]
        public T Dative { get; set; }

        /// <summary>
        /// Винительный
        /// </summary>
        [JsonProperty("accusative")]
        public T Accusative { get; set; }

        /// <summary>
        /// Творительный
        /// </summary>
        [JsonProperty("ablative")]
        public T Ablative { get; set; }

        /// <summary>
        /// Предложный
        /// </summary>
        [JsonProperty("prepositional")]
        public T Prepositional { get; set; }
    }

    /// <summary>
    /// Склонение ФИО
    /// </summary>
    [Serializable]
    public class DeclensionFIO
    {
        /// <summary>
        /// Фамилия
        /// </summary>
        [JsonProperty("lastname")]
        public string Lastname { get; set; }

        /// <summary>
        /// Имя
        /// </summary>
        [JsonProperty("firstname")]
        public string Firstname { get; set; }

        /// <summary>
        /// Отчество
        /// </summary>
        [JsonProperty("middlename")]
        public string Middlename { get; set; }
    }

    /// <summary>
    /// ФИО
    /// </summary>
    [Serializable]
    public class DeclensionFIOInfo : Declension<DeclensionFIO>
    {
        /// <summary>
        /// Creates all six cases up front, so callers can set name parts without null checks.
        /// Deserialized JSON with a missing case leaves that case's instance empty; a case given as
        /// null in the JSON replaces it with null.
        /// </summary>
        public DeclensionFIOInfo()
        {
            Nominative = new DeclensionFIO();
            Genitive = new DeclensionFIO();
            Dative = new DeclensionFIO();
            Accusative = new DeclensionFIO();
            Ablative = new DeclensionFIO();
            Prepositional = new DeclensionFIO();
        }
    }
}
