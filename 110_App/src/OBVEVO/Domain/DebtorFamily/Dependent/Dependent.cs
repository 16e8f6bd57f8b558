/*
 * Represents one person linked to the debtor as a dependent, serialized under camelCase JSON keys.
 * The nested passport, address, certificate and request-foundation objects and the INN, SNILS and
 * NoPayReason strings start initialized, so they are non-null unless the JSON sets them to null
 * explicitly. Relationship defaults to Child and IsDependent to true.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;
using System;

namespace OBVEVO.Domain.DebtorFamily.Dependent
{
    public class Dependent
    {
        [JsonProperty("id")]
        public Guid Id { get; set; }
        [JsonProperty("lastName")]
        public string LastName { get; set; }
        [JsonProperty("firstName")]
        public string FirstName { get; set; }
        [JsonProperty("middleName")]
        public string MiddleName { get; set; }
        [JsonProperty("sex")]
        public bool Sex { get; set; }
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }
        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; } = true;
        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;
        [JsonProperty("snils")]
        public string SNILS { get; set; } = string.Empty;
        [JsonProperty("livingWageType")]
        public LivingWageTypes LivingWageType { get; set; }
        [JsonProperty("notificationReachAge")]
        public NotificationReachAge NotificationReachAge { get; set; }
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();
        [JsonProperty("address")]
        public OBVEVO.Domain.Address.Address Address { get; set; } = new OBVEVO.Domain.Address.Address();
        [JsonProperty("relationship")]
        /// <summary>
        /// Степень родства, как он должнику
        /// </summary>
        public RelationshipType Relationship { get; set; } = RelationshipType.Child;
        [JsonProperty("certificate")]
        /// <summary>
        /// Сведения о свидетельстве о груднике
        /// </summary>
        public CertificateInfo Certificate { get; set; } = new CertificateInfo();
        [JsonProperty("requestFoundation")]
        /// <summary>
        /// Сведения о документе являющимся необходимым для направления нотариусом в ЗАГС для внесения 
        /// сведений об установлении отцовстве , об усыновлении или иное законное основание для публикации и обновления.
        /// </summary>
        public RequestFoundationInfo RequestFoundation { get; set; } = new RequestFoundationInfo();
        [JsonProperty("noPayReason")]
        /// <summary>
        /// Краткое описание , причины неполучения данного лица прожиточного минимума
        /// </summary>
        public string NoPayReason { get; set; } = string.Empty;

        /// <summary>
        /// Compares only the name parts, birth date, LivingWageType, NoPayReason and
        /// NotificationReachAge. Id, Sex, INN, SNILS, passport, address, relationship and the
        /// documents are ignored, so records that differ only there count as equal. A null argument
        /// throws inside the try and comes back as false. This method overloads object.Equals
        /// rather than overriding it, so == and collection lookups still use reference equality.
        /// </summary>
        public bool Equals(Dependent dependent)
        {
            try
            {
                return this.LastName == dependent.LastName && this.FirstName == dependent.FirstName &&
                    this.MiddleName == dependent.MiddleName && this.BirthDate == dependent.BirthDate &&
                    this.LivingWageType == dependent.LivingWageType && this.NoPayReason == dependent.NoPayReason &&
                    this.NotificationReachAge == dependent.NotificationReachAge;
            }
            catch { return false; }
        }
    }
}
