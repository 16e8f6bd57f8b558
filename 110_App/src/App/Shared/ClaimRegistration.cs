/*
 * Data holder for one claim registration: a description, a registration date serialized through
 * DateConverter, a reference and a decimal amount.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace App.Shared
{
    public class ClaimRegistration
    {
        public string Description { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime RegistrationDate { get; set; }
        public string Reference { get; set; }
        public decimal Amount { get; set; }
    }
}
