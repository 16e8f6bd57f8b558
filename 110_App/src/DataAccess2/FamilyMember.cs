/*
 * Serializable description of one family member for JSON, with a camelCase property name fixed for
 * each member. Each field starts with a usable value, so a new instance or a partial JSON payload
 * still has non-null strings and nested objects. Setters assign without checks, so a JSON null or
 * a caller can still replace any default with null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.PassportDocument;
using System;

namespace DataAccess2
{
    public class FamilyMember
    {
        private Guid? id;
        /// <summary>
        /// New members count as dependents unless the input says otherwise.
        /// </summary>
        private bool isDependent = true;
        /// <summary>
        /// Text fields start empty rather than null.
        /// </summary>
        private string lastName = string.Empty;
        private string firstName = string.Empty;
        private string middleName = string.Empty;
        private string inn = string.Empty;
        private string snils = string.Empty;
        private bool isMale;
        /// <summary>
        /// Age18 is the reminder setting used when the input gives none.
        /// </summary>
        private OBVEVO.Domain.DebtorFamily.NotificationReachAge notificationReachAge = OBVEVO.Domain.DebtorFamily.NotificationReachAge.Age18;
        /// <summary>
        /// Passport, address, certificate and request-foundation objects are created up front, so
        /// reading their members after construction does not hit null.
        /// </summary>
        private OBVEVO.Domain.PassportDocument.PassportInfo passport = new OBVEVO.Domain.PassportDocument.PassportInfo();
        private OBVEVO.Domain.Address.Address address = new OBVEVO.Domain.Address.Address();
        /// <summary>
        /// Null means the birth date is unknown.
        /// </summary>
        private DateTime? birthDate = null;
        /// <summary>
        /// No initializer, so this starts at the enum's zero value.
        /// </summary>
        private OBVEVO.Domain.DebtorFamily.LivingWageTypes livingWageType;
        /// <summary>
        /// Relationship is Child unless the input sets it.
        /// </summary>
        private OBVEVO.Domain.DebtorFamily.RelationshipType relationship = OBVEVO.Domain.DebtorFamily.RelationshipType.Child;
        private OBVEVO.Domain.PassportDocument.CertificateInfo certificate = new OBVEVO.Domain.PassportDocument.CertificateInfo();
        private OBVEVO.Domain.DebtorFamily.RequestFoundationInfo requestFoundation = new OBVEVO.Domain.DebtorFamily.RequestFoundationInfo();
        private string noPayReason = string.Empty;

        [JsonProperty("id")] public Guid? Id { get => id; set => id = value; }

        [JsonProperty("isDependent")] public bool IsDependent { get => isDependent; set => isDependent = value; }

        [JsonProperty("lastName")] public string LastName { get => lastName; set => lastName = value; }

        [JsonProperty("firstName")] public string FirstName { get => firstName; set => firstName = value; }

        [JsonProperty("middleName")] public string MiddleName { get => middleName; set => middleName = value; }

        /// <summary>
        /// Serialized under the key "sex" as a boolean: true means male.
        /// </summary>
        [JsonProperty("sex")] public bool IsMale { get => isMale; set => isMale = value; }

        [JsonProperty("inn")] public string Inn { get => inn; set => inn = value; }

        [JsonProperty("snils")] public string Snils { get => snils; set => snils = value; }

        /// <summary>
        /// DateConverter handles this field's date format in JSON instead of the serializer's
        /// default date handling.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("birthDate")]
        public DateTime? BirthDate { get => birthDate; set => birthDate = value; }

        [JsonProperty("livingWageType")] public OBVEVO.Domain.DebtorFamily.LivingWageTypes LivingWageType { get => livingWageType; set => livingWageType = value; }

        [JsonProperty("notificationReachAge")] public OBVEVO.Domain.DebtorFamily.NotificationReachAge NotificationReachAge { get => notificationReachAge; set => notificationReachAge = value; }

        [JsonProperty("passport")] public OBVEVO.Domain.PassportDocument.PassportInfo Passport { get => passport; set => passport = value; }

        [JsonProperty("address")] public OBVEVO.Domain.Address.Address Address { get => address; set => address = value; }

        [JsonProperty("relationship")] public OBVEVO.Domain.DebtorFamily.RelationshipType Relationship { get => relationship; set => relationship = value; }

        [JsonProperty("certificate")] public OBVEVO.Domain.PassportDocument.CertificateInfo Certificate { get => certificate; set => certificate = value; }

        [JsonProperty("requestFoundation")] public OBVEVO.Domain.DebtorFamily.RequestFoundationInfo RequestFoundation { get => requestFoundation; set => requestFoundation = value; }

        [JsonProperty("noPayReason")] public string NoPayReason { get => noPayReason; set => noPayReason = value; }
    }
}
