using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.PersonalProperty
{
    public class PersonalPropertyGroup
    {
        [JsonProperty("groupId")]
        public Guid GroupId { get; set; }

        [JsonProperty("groupTitle")]
        public string Title { get; set; }

        /// <summary>
        /// Has no JsonProperty attribute, so it is serialized under its own property name.
        /// </summary>
        public int ReportOrderBy { get; set; }

        public bool IsCustom { get; set; }
    }
}
