using System;
using Newtonsoft.Json;

namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Представляет информацию об КДЛ из справки о КДЛ
    /// </summary>
    public class MimelioCommissioner
    {
        /// <summary>
        /// Получает или задаёт должность КДЛ.
        /// </summary>
        [JsonProperty(PropertyName = "post")]
        public string Post { get; set; }

        /// <summary>
        /// Получает или задаёт имя КДЛ-физ. лица.
        /// </summary>
        [JsonProperty(PropertyName = "firstname")]
        public string FirstName { get; set; }

        /// <summary>
        /// Получает или задаёт отчество КДЛ-физ. лица.
        /// </summary>
        [JsonProperty(PropertyName = "patronymic")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Получает или задаёт фамилию КДЛ-физ. лица или имя КДЛ-юр. лица.
        /// </summary>
        [JsonProperty(PropertyName = "surname")]
        public string LastName { get; set; }

        /// <summary>
        /// Получает или задаёт ОГРН КДЛ-юр. лица.
        /// </summary>
        [JsonProperty(PropertyName = "ogrn")]
        public string Ogrn { get; set; }

        /// <summary>
        /// Получает или задаёт ИНН КДЛ.
        /// </summary>
        [JsonProperty(PropertyName = "inn")]
        public string Inn { get; set; }

        /// <summary>
        /// Получает или задаёт дату регистрации КДЛ.
        /// </summary>
        [JsonProperty(PropertyName = "start_date")]
        public DateTime StartDate { get; set; }
    }
}
