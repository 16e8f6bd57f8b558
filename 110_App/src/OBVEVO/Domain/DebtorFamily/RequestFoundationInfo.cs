using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.ManagerProcedure;
using System;

namespace OBVEVO.Domain.DebtorFamily
{
    public class RequestFoundationInfo
    {
        /// <summary>
        /// Вид документа:
        /// свидетельство о рождении
        /// нотариальное решение об усыновлении
        /// свидетельство о регистрации акта об усыновлении
        /// свидетельство о заключении брака (для родственников-законных представителей, отличных от родителей)
        /// </summary>
        [JsonProperty("foundationType")]
        public DocumentOnInproductionProcedure? FoundationType { get; set; }

        /// <summary>
        /// The date goes through DateConverter, so its text form in JSON depends on that converter.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("foundationDate")]
        public DateTime? FoundationDate { get; set; }
    }
}
