/*
 * Fifteen string forms of the manager's title and name, bound to identically named Russian JSON
 * keys: five grammatical cases, each in a Крат variant, a full variant and a БезИО variant. Each
 * is an independent string; nothing here derives one from another or checks that all are filled.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    /// <summary>
    /// Типы падежей должности и ФИО АУ
    /// </summary>
    [Serializable]
    public class ManagerTitles
    {
        /// <summary>
        /// The five Крат forms come first, then the five full forms, then the five БезИО forms.
        /// </summary>
        [JsonProperty("ИменПадежКрат")]
        public string ИменПадежКрат { get; set; }
        [JsonProperty("ВинитПадежКрат")]
        public string ВинитПадежКрат { get; set; }
        [JsonProperty("ДателПадежКрат")]
        public string ДателПадежКрат { get; set; }
        [JsonProperty("РодитПадежКрат")]
        public string РодитПадежКрат { get; set; }
        [JsonProperty("ТворПадежКрат")]
        public string ТворПадежКрат { get; set; }
        [JsonProperty("ИменПадеж")]
        public string ИменПадеж { get; set; }
        [JsonProperty("ВинитПадеж")]
        public string ВинитПадеж { get; set; }
        [JsonProperty("ДателПадеж")]
        public string ДателПадеж { get; set; }
        [JsonProperty("РодитПадеж")]
        public string РодитПадеж { get; set; }
        [JsonProperty("ТворПадеж")]
        public string ТворПадеж { get; set; }

        [JsonProperty("ИменПадежБезИО")]
        public string ИменПадежБезИО { get; set; }
        [JsonProperty("ВинитПадежБезИО")]
        public string ВинитПадежБезИО { get; set; }
        [JsonProperty("ДателПадежБезИО")]
        public string ДателПадежБезИО { get; set; }
        [JsonProperty("РодитПадежБезИО")]
        public string РодитПадежБезИО { get; set; }
        [JsonProperty("ТворПадежБезИО")]
        public string ТворПадежБезИО { get; set; }
    }
}
