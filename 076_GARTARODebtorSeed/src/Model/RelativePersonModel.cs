/*
 * Holds the data for one relative, serialized with Newtonsoft.Json under camelCase keys. String
 * properties start empty. The passport, address, certificate and request foundation properties
 * each start as a new instance. A freshly built model therefore has no null references except Id
 * and BirthDate.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.PassportDocument;
using System;

namespace GARTARO.Debtor.Seed.Model
{
    public class RelativePersonModel
    {
        /// <summary>
        /// Nullable with no initializer, so it stays null until a value is assigned.
        /// </summary>
        [JsonProperty("id")]
        public Guid? Id { get; set; }

        [JsonProperty("lastName")]
        public string LastName { get; set; } = string.Empty;

        [JsonProperty("firstName")]
        public string FirstName { get; set; } = string.Empty;

        [JsonProperty("middleName")]
        public string MiddleName { get; set; } = string.Empty;

        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        [JsonProperty("snils")]
        public string SNILS { get; set; } = string.Empty;

        [JsonProperty("notificationReachAge")]
        public NotificationReachAge NotificationReachAge { get; set; } = NotificationReachAge.NoNotify;

        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();

        [JsonProperty("address")]
        public Address Address { get; set; } = new Address();

        [JsonProperty("sex")]
        public bool Sex { get; set; }

        [JsonProperty("relationship")]
        public RelationshipType Relationship { get; set; } = RelationshipType.None;

        /// <summary>
        /// Read and written through DateConverter instead of Newtonsoft's default date handling. It
        /// is null by default.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("birthDate")]
        public DateTime? BirthDate { get; set; }

        [JsonProperty("certificate")]
        public CertificateInfo Certificate { get; set; } = new CertificateInfo();

        /// <summary>
        /// Defaults to true, so a new relative counts as dependent unless the flag is cleared.
        /// </summary>
        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; } = true;

        /// <summary>
        /// Has no initializer, so it starts at the enum's zero value.
        /// </summary>
        [JsonProperty("livingWageType")]
        public LivingWageTypes LivingWageType { get; set; }

        [JsonProperty("requestFoundation")]
        public RequestFoundationInfo RequestFoundation { get; set; } = new RequestFoundationInfo();

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; } = string.Empty;
    }
}
