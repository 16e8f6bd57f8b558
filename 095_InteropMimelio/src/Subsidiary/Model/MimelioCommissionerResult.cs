using System.Collections.Generic;
using Newtonsoft.Json;

namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Представляет информацию КДЛ из справки об КДЛ.
    /// </summary>
    internal class MimelioCommissionerResult
    {
        /// <summary>
        /// Получает или задаёт результаты поиска.
        /// </summary>
        [JsonProperty(PropertyName = "result")]
        public MimelioResultInfo result { get; set; }

        /// <summary>
        /// Получает или задаёт идентификатор результата поиска.
        /// </summary>
        [JsonProperty(PropertyName = "id")]
        public uint? id { get; set; }

        /// <summary>
        /// Получает или задаёт ошибку при поиске.
        /// </summary>
        [JsonProperty(PropertyName = "error")]
        public string error { get; set; }

        /// <summary>
        /// Представляет результаты поиска КДЛ из справки об КДЛ.
        /// </summary>
        internal class MimelioResultInfo
        {
            /// <summary>
            /// Получает или задаёт список КДЛ.
            /// </summary>
            [JsonProperty(PropertyName = "cofounders")]
            public List<MimelioCommissioner> cofounders { get; set; }

            /// <summary>
            /// Получает или задаёт ошибку при поиске.
            /// </summary>
            [JsonProperty(PropertyName = "error")]
            public string error { get; set; }
        }
    }
}
