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

        /// <summary>The group of the debts owed to the citizen (receivables, group 0x1C).</summary>
        [JsonIgnore]
        public bool IsDebt => GroupId == new Guid("0000001C-0000-0000-0000-000000000000");
    }
}
