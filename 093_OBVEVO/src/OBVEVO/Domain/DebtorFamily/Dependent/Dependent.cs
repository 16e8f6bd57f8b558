/*
 * Describes one person as a JSON-mapped record holding names, sex, the INN and SNILS strings, a
 * birth date string, a LivingWageTypes value, a relationship and a reason string. It also nests
 * passport, address, certificate and request-foundation objects. Newtonsoft.Json attributes fix
 * the JSON names, and the nested objects are created at construction, so a new instance starts
 * with none of them null. Equals compares a chosen subset of fields to decide whether two records
 * describe the same person entry.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;
using System;

namespace OBVEVO.Domain.DebtorFamily.Dependent
{
    public class Dependent
    {
        private Guid id;
        /// <summary>
        /// Defaults to true, so a new record, or one deserialized from JSON that omits isDependent,
        /// counts as a dependent.
        /// </summary>
        private bool isDependent = true;
        private string lastName;
        private string firstName;
        private string middleName;
        /// <summary>
        /// Defaults to false; this class does not define which sex each value stands for.
        /// </summary>
        private bool sex;
        /// <summary>
        /// INN, SNILS and noPayReason start as empty strings, unlike the name and birth date
        /// fields, which start null.
        /// </summary>
        private string inn = string.Empty;
        private string snils = string.Empty;
        private string birthDate;
        private LivingWageTypes livingWageType;
        private PassportInfo passport = new PassportInfo();
        private OBVEVO.Domain.Address.Address address = new OBVEVO.Domain.Address.Address();
        /// <summary>
        /// Set to Child when the record is created or when the JSON leaves the relationship out.
        /// </summary>
        private RelationshipType _RelationshipType = RelationshipType.Child;
        private CertificateInfo certificate = new CertificateInfo();
        private RequestFoundationInfo requestFoundation = new RequestFoundationInfo();
        private string noPayReason = string.Empty;
        /// <summary>
        /// No initialiser, so it keeps its type's default until set.
        /// </summary>
        private NotificationReachAge notificationReachAge;

        [JsonProperty("id")]
        public Guid Id { get => id; set => id = value; }
        [JsonProperty("isDependent")]
        public bool IsDependent { get => isDependent; set => isDependent = value; }
        [JsonProperty("lastName")]
        public string LastName { get => lastName; set => lastName = value; }
        [JsonProperty("firstName")]
        public string FirstName { get => firstName; set => firstName = value; }
        [JsonProperty("middleName")]
        public string MiddleName { get => middleName; set => middleName = value; }
        [JsonProperty("sex")]
        public bool Sex { get => sex; set => sex = value; }
        [JsonProperty("inn")]
        public string INN { get => inn; set => inn = value; }
        [JsonProperty("snils")]
        public string SNILS { get => snils; set => snils = value; }
        [JsonProperty("birthDate")]
        public string BirthDate { get => birthDate; set => birthDate = value; }
        [JsonProperty("livingWageType")]
        public LivingWageTypes LivingWageType { get => livingWageType; set => livingWageType = value; }
        [JsonProperty("passport")]
        public PassportInfo Passport { get => passport; set => passport = value; }
        [JsonProperty("address")]
        public OBVEVO.Domain.Address.Address Address { get => address; set => address = value; }
        [JsonProperty("relationship")]
        public RelationshipType Relationship { get => _RelationshipType; set => _RelationshipType = value; }
        [JsonProperty("certificate")]
        public CertificateInfo Certificate { get => certificate; set => certificate = value; }
        [JsonProperty("requestFoundation")]
        public RequestFoundationInfo RequestFoundation { get => requestFoundation; set => requestFoundation = value; }
        [JsonProperty("noPayReason")]
        public string NoPayReason { get => noPayReason; set => noPayReason = value; }
        [JsonProperty("notificationReachAge")]
        public NotificationReachAge NotificationReachAge { get => notificationReachAge; set => notificationReachAge = value; }

        /// <summary>
        /// Compares only LastName, FirstName, MiddleName, BirthDate, LivingWageType, NoPayReason
        /// and NotificationReachAge. Id, Sex, INN, SNILS, Passport, Address, Relationship and the
        /// other nested data are ignored, so two records that differ only there count as equal.
        /// This is an overload, so object.Equals and GetHashCode stay unchanged.
        /// </summary>
        public bool Equals(Dependent dependent)
        {
            // A null argument throws when its members are read, and the catch turns that into
            // false.
            try
            {
                // String == is ordinal and case-sensitive, and two nulls compare equal, so records
                // whose middle names are both unset match.
                return this.LastName == dependent.LastName
                    && this.FirstName == dependent.FirstName
                    && this.MiddleName == dependent.MiddleName
                    && this.BirthDate == dependent.BirthDate
                    && this.LivingWageType == dependent.LivingWageType
                    && this.NoPayReason == dependent.NoPayReason
                    && this.NotificationReachAge == dependent.NotificationReachAge;
            }
            catch
            {
                return false;
            }
        }
    }
}
