/*
 * Describes one relative of a debtor, linked by DebtorId. It covers identity, passport,
 * certificates, marriage contracts, earlier personal data, address, relationship and living-wage
 * fields, all bound to camel-case JSON keys. Collections and nested objects start as new
 * instances, so a fresh model has no null passport, certificate map or lists. Clone builds a copy
 * field by field, and IsDependentType classifies the relative by Relationship alone.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.DebtorFamily
{
    /// <summary>
    /// Модель описывающая информацию о родственнике должника
    /// </summary>
    public class DebtorFamilyModel
    {
        [JsonProperty("id")]
        public Guid Id { get; set; }

        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }

        /// <summary>
        /// ContactId and RegionId are nullable, unlike Id and DebtorId, so a missing value stays
        /// null instead of becoming an empty Guid or zero.
        /// </summary>
        [JsonProperty("contactId")]
        public Guid? ContactId { get; set; }

        [JsonProperty("lastname")]
        public string Lastname { get; set; }

        [JsonProperty("firstname")]
        public string Firstname { get; set; }

        [JsonProperty("middlename")]
        public string Middlename { get; set; }

        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();

        /// <summary>
        /// Свидетельства(детей)
        /// Ключ - тип свидетельства(рождение / смерти)
        /// Значением может быть: номер, дата выдачи, наименование органа ЗАГС, номер актовой записи
        /// </summary>
        [JsonProperty("certificates")]
        public Dictionary<CertificateType, CertificateInfo> Certificates { get; set; } = new Dictionary<CertificateType, CertificateInfo>();

        /// <summary>
        /// Информация о супруге
        /// </summary>
        [JsonProperty("marriageContracts")]
        public IList<MarriageContract> MarriageContracts { get; set; } = new List<MarriageContract>();

        [JsonProperty("sex")]
        public bool Sex { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        [JsonProperty("region")]
        public string Region { get; set; }

        [JsonProperty("regionId")]
        public int? RegionId { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        /// <summary>
        /// AAddress is bound to the key "aaddress" exactly as written, so JSON using any other
        /// spelling leaves it null.
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        [JsonProperty("previousData")]
        public IList<PrevPersonData> PreviousData { get; set; } = new List<PrevPersonData>();

        [JsonProperty("relationship")]
        public RelationshipType Relationship { get; set; }

        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; }

        [JsonProperty("isHeir")]
        public bool IsHeir { get; set; }


        [JsonProperty("livingWageType")]
        public LivingWageTypes LivingWageType { get; set; }

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; }

        [JsonProperty("reachAgeNotify")]
        public NotificationReachAge ReachAgeNotify { get; set; }

        [JsonProperty("requestFoundation")]
        public RequestFoundationInfo RequestFoundation { get; set; } = new RequestFoundationInfo();

        /// <summary>
        /// Returns a new model with its own passport, certificate map, lists and request-foundation
        /// object, so editing the copy's collections does not touch the source. It reads Passport
        /// and RequestFoundation without null checks, so both must be set; the initializers provide
        /// them.
        /// </summary>
        public DebtorFamilyModel Clone()
        {
            var df = new DebtorFamilyModel();
            df.Id = this.Id;
            df.DebtorId = this.DebtorId;
            df.ContactId = this.ContactId;
            df.Lastname = this.Lastname;
            df.Firstname = this.Firstname;
            df.Middlename = this.Middlename;
            df.Sex = this.Sex;
            df.INN = this.INN;
            df.SNILS = this.SNILS;
            df.PostIndex = this.PostIndex;
            df.Region = this.Region;
            df.RegionId = this.RegionId;
            df.City = this.City;
            df.AAddress = this.AAddress;
            // The passport fields are written into the copy's own PassportInfo, created by the
            // initializer, instead of sharing the source instance; only these five fields are
            // carried over.
            df.Passport.Serial = this.Passport.Serial;
            df.Passport.Number = this.Passport.Number;
            df.Passport.GivenBy = this.Passport.GivenBy;
            df.Passport.GivenCode = this.Passport.GivenCode;
            df.Passport.GivenDate = this.Passport.GivenDate;
            // A null source map leaves the copy with an empty one; each certificate value is
            // copied through its own Clone.
            if (Certificates != null)
            {
                foreach (var v in Certificates.Keys)
                {
                    df.Certificates.Add(v, Certificates[v].Clone());
                }
            }
            // The lists are rebuilt even when the source list is null, so the copy's lists are
            // never null; each item goes through its Clone.
            var mc = new List<MarriageContract>();
            if (MarriageContracts != null)
            {
                foreach (var c in MarriageContracts)
                {
                    mc.Add(c.Clone());
                }
            }
            df.MarriageContracts = mc;
            var prev = new List<PrevPersonData>();
            if (this.PreviousData != null)
            {
                foreach (var p in this.PreviousData)
                {
                    prev.Add(p.Clone());
                }
            }
            df.PreviousData = prev;
            df.Relationship = this.Relationship;
            df.IsDependent = this.IsDependent;
            df.IsHeir = this.IsHeir;
            df.LivingWageType = this.LivingWageType;
            df.NoPayReason = this.NoPayReason;
            // ReachAgeNotify is assigned directly rather than through a Clone call.
            df.ReachAgeNotify = this.ReachAgeNotify;

            // Only FoundationDate and FoundationType are carried into the new
            // RequestFoundationInfo.
            var rf = new RequestFoundationInfo();
            rf.FoundationDate = this.RequestFoundation.FoundationDate;
            rf.FoundationType = this.RequestFoundation.FoundationType;
            df.RequestFoundation = rf;

            return df;
        }

        /// <summary>
        /// Простой вызов статического метода DebtorFamilyModel.IsDependentType
        /// </summary>
        /// <returns></returns>
        public bool IsDependentType()
        {
            return IsDependentType(this);
        }

        /// <summary>
        /// Статический метод для определения типа родственника должника из списка должникФамилия
        /// </summary>
        /// <param name="df"></param>
        /// <returns></returns>
        public static bool IsDependentType(DebtorFamilyModel df)
        {
            // A null argument throws ArgumentNullException; the instance overload never reaches
            // this because it passes this.
            if (df == null) throw new ArgumentNullException("Лицо связанное с должником не инициализировано.");
            // Only the UnknownDependent and Child relationships count. The IsDependent flag is not
            // consulted, so a relative with another relationship that is marked IsDependent still
            // gives false.
            return df.Relationship == RelationshipType.UnknownDependent || df.Relationship == RelationshipType.Child;
        }
    }
}
