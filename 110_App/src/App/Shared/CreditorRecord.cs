/*
 * Data holder for a creditor record: name, reference, active flag, contact details, notes, and a
 * registration date serialized through DateConverter.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace App.Shared
{
    public class CreditorRecord
    {
        public string Name { get; set; }

        public string Reference { get; set; }

        public bool IsActive { get; set; }

        public string Address { get; set; }

        public string Phone { get; set; }

        public string Email { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime RegistrationDate { get; set; }

        public string Notes { get; set; }
    }
}
