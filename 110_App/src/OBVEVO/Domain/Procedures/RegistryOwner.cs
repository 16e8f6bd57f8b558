using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Страховщик кредиторов
    /// </summary>
    public class RegistryOwner
    {
        /// <summary>
        /// Наименование страхрвщика кредиторов
        /// </summary>
        /// <value></value>
        [JsonProperty("insuranceСompanyName")]
        public string InsuranceСompanyName
        {
            get; set;
        }

        /// <summary>
        /// Вид договора страхования
        /// </summary>
        /// <value></value>
        [JsonProperty("insuranceContractName")]
        public string InsuranceContractName
        {
            get; set;
        }

        /// <summary>
        /// Номер договора
        /// </summary>
        /// <value></value>
        [JsonProperty("insuranceContractNumber")]
        public string InsuranceContractNumber
        {
            get; set;
        }

        /// <summary>
        /// Дата договора
        /// </summary>
        /// <value></value>
        [JsonProperty("insuranceContractDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? InsuranceContractDate
        {
            get; set;
        }

        /// <summary>
        /// Вид договора
        /// </summary>
        /// <value></value>
        [JsonProperty("ownerContractName")]
        public string OwnerContractName
        {
            get; set;
        }

        /// <summary>
        /// Номер договора
        /// </summary>
        /// <value></value>
        [JsonProperty("ownerContractNumber")]
        public string OwnerContractNumber
        {
            get; set;
        }

        /// <summary>
        /// Дата договора
        /// </summary>
        /// <value></value>
        [JsonProperty("ownerContractDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? OwnerContractDate
        {
            get; set;
        }


        /// <summary>
        /// Проверка на наличие информации
        /// </summary>
        /// <value></value>
        [JsonIgnore]
        public bool IsEmpty
        {
            // True only when every string is null or empty and neither contract date is set; a
            // string of spaces alone counts as information.
            get
            {
                return string.IsNullOrEmpty(InsuranceСompanyName) && string.IsNullOrEmpty(InsuranceContractName) &&
                    string.IsNullOrEmpty(InsuranceContractNumber) && string.IsNullOrEmpty(OwnerContractName) &&
                    string.IsNullOrEmpty(OwnerContractNumber) && !InsuranceContractDate.HasValue && !OwnerContractDate.HasValue;
            }
        }
    }
}
