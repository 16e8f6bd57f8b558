/*
 * Holds the insurance and pledge contract details of a registry owner for JSON exchange. The two
 * dates go through DateConverter, and IsEmpty reports whether anything at all was filled in.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.Procedures
{
    public class RegistryOwner
    {
        [JsonProperty("insuranceСompanyName")]
        public string InsuranceСompanyName { get; set; } //Наименование(ФИО) страховой компании
        [JsonProperty("insuranceContractName")]
        public string InsuranceContractName { get; set; } //Наименование договора страхования
        [JsonProperty("insuranceContractNumber")]
        public string InsuranceContractNumber { get; set; } //Номер договора страхования
        [JsonProperty("insuranceContractDate"), JsonConverter(typeof(DateConverter))]
        public DateTime? InsuranceContractDate { get; set; } //Дата договора страхования
        [JsonProperty("ownerContractName")]
        public string OwnerContractName { get; set; } //Наименование договора залога
        [JsonProperty("ownerContractNumber")]
        public string OwnerContractNumber { get; set; } //Номер договора залога
        [JsonProperty("ownerContractDate"), JsonConverter(typeof(DateConverter))]
        public DateTime? OwnerContractDate { get; set; } //Дата договора залога

        /// <summary>
        /// Excluded from JSON, so it is only computed and is never read from or written to the
        /// payload.
        /// </summary>
        [JsonIgnore]
        public bool IsEmpty
        {
            get
            {
                // True only when all five strings are null or "" and both dates are null. A string
                // of spaces or any set date makes the owner non-empty.
                if (string.IsNullOrEmpty(InsuranceСompanyName) &&
                    string.IsNullOrEmpty(InsuranceContractName) &&
                    string.IsNullOrEmpty(InsuranceContractNumber) &&
                    string.IsNullOrEmpty(OwnerContractName) &&
                    string.IsNullOrEmpty(OwnerContractNumber) &&
                    InsuranceContractDate == null &&
                    OwnerContractDate == null
                )
                    return true;

                return false;
            }
        }

    }
}
