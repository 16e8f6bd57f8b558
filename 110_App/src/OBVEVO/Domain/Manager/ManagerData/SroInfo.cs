/*
 * Detailed record bound to snake_case English JSON keys and nested under ManagerSro.Info. Every
 * value, ids and counts included, stays a string, so any numeric use needs parsing by the caller.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager.ManagerData
{
   public class SroInfo
    {
        [JsonProperty("id_sro")]
        public string Id { get; set; }
        [JsonProperty("inn")]
        public string INN { get; set; }
        [JsonProperty("ogrn")]
        public string OGRN { get; set; }
        [JsonProperty("title")]
        public string Title { get; set; }
        [JsonProperty("stitle")]
        public string ShortTitle { get; set; }
        [JsonProperty("selected_name")]
        public string SelectedName { get; set; }
        [JsonProperty("reg_num")]
        public string RegNumber { get; set; }
        [JsonProperty("address")]
        public  SroAddress Address { get; set; }
        /// <summary>
        /// A second SroAddress read from addressf with the same shape as Address; this code treats
        /// the two no differently.
        /// </summary>
        [JsonProperty("addressf")]
        public SroAddress Addressf { get; set; }
        [JsonProperty("phone")]
        public string Phone { get; set; }
        [JsonProperty("email")]
        public string Email { get; set; }
        [JsonProperty("director_fio")]
        public string DirectorFIO { get; set; }
        [JsonProperty("id_efrsb")]
        public string EfrsbId { get; set; }
        /// <summary>
        /// The count_au value arrives as a string, not a number; empty or non-numeric text passes
        /// through unchanged.
        /// </summary>
        [JsonProperty("count_au")]
        public string ManagerCount { get; set; }
    }
}
