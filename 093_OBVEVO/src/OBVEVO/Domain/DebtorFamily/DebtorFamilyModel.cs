using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.DebtorFamily
{
    /// <summary>
    /// Идентификационные и контактные данные члена семьи должника
    /// </summary>
    public class DebtorFamilyModel
    {
        /// <summary>
        /// Идентификационный номер ЗЛ должника
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }

        /// <summary>
        /// Идентификационный номер должника
        /// </summary>
        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }

        /// <summary>
        /// Идентификационный номер контакта связанного с ЗЛ
        /// </summary>
        [JsonProperty("contactId")]
        public Guid? ContactId { get; set; }

        /// <summary>
        /// Фамилия члена семьи
        /// </summary>
        [JsonProperty("lastname")]
        public string Lastname { get; set; }

        /// <summary>
        /// Имя члена семьи
        /// </summary>
        [JsonProperty("firstname")]
        public string Firstname { get; set; }

        /// <summary>
        /// Отчество члена семьи
        /// </summary>
        [JsonProperty("middlename")]
        public string Middlename { get; set; }

        /// <summary>
        /// Пол члена семьи (true - мужской; false - женский)
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex { get; set; }

        /// <summary>
        /// ИНН члена семьи
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// СНИЛС члена семьи
        /// </summary>
        [JsonProperty("snils")]
        public string SNILS { get; set; }

        /// <summary>
        /// Паспортные данные члена семьи
        /// </summary>
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();

        /// <summary>
        /// Информация о свидетельствах
        /// </summary>
        [JsonProperty("certificates")]
        public Dictionary<CertificateType, CertificateInfo> Certificates { get; set; } = new Dictionary<CertificateType, CertificateInfo>();

        /// <summary>
        /// Почтовый индекс
        /// </summary>
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        /// <summary>
        /// Регион
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }

        /// <summary>
        /// Идентификационный номер региона
        /// </summary>
        [JsonProperty("regionId")]
        public int? RegionId { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        [JsonProperty("city")]
        public string City { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        /// <summary>
        /// Набор договоров о заключении или прекращения брака для данного члена семьи
        /// </summary>
        [JsonProperty("marriageContracts")]
        public IList<MarriageContract> MarriageContracts { get; set; } = new List<MarriageContract>();

        /// <summary>
        /// Информация о данных, используемых до смены ФИО
        /// </summary>
        [JsonProperty("previousData")]
        public IList<PrevPersonData> PreviousData { get; set; } = new List<PrevPersonData>();

        /// <summary>
        /// Признак родственной связи (иждивенца) с должником
        /// </summary>
        [JsonProperty("relationship")]
        public RelationshipType Relationship { get; set; }

        /// <summary>
        /// Признак иждивенца должника
        /// </summary>
        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; }

        /// <summary>
        /// Признак наследника должника
        /// </summary>
        [JsonProperty("isHeir")]
        public bool IsHeir { get; set; }

        /// <summary>
        /// Информация о типе получаемых доходов
        /// </summary>
        [JsonProperty("livingWageType")]
        public LivingWageTypes LivingWageType { get; set; }

        /// <summary>
        /// Причина отсутвия доходов
        /// </summary>
        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; }

        /// <summary>
        /// Уведомление о достижении совершеннолетия
        /// </summary>
        [JsonProperty("reachAgeNotify")]
        public NotificationReachAge ReachAgeNotify { get; set; }

        /// <summary>
        /// Информация об основании образования обязательств
        /// </summary>
        [JsonProperty("requestFoundation")]
        public RequestFoundationInfo RequestFoundation { get; set; } = new RequestFoundationInfo();

        /// <summary>
        /// Создание копии объекта
        /// </summary>
        /// <returns>Копию объекта</returns>
        public DebtorFamilyModel Clone()
        {
            // The passport, certificates, marriage contracts, previous data and request foundation
            // are copied into new objects. Every other property is assigned directly from the
            // source.
            DebtorFamilyModel df = new DebtorFamilyModel();

            df.Id = Id;
            df.DebtorId = DebtorId;
            df.ContactId = ContactId;
            df.Lastname = Lastname;
            df.Firstname = Firstname;
            df.Middlename = Middlename;
            df.Sex = Sex;
            df.INN = INN;
            df.SNILS = SNILS;
            df.PostIndex = PostIndex;
            df.Region = Region;
            df.RegionId = RegionId;
            df.City = City;
            df.AAddress = AAddress;

            // Only these five passport fields are copied, into the PassportInfo the new object got
            // from its initializer. The clone gets its own passport object, and a null Passport on
            // the source throws NullReferenceException here.
            df.Passport.Serial = Passport.Serial;
            df.Passport.Number = Passport.Number;
            df.Passport.GivenBy = Passport.GivenBy;
            df.Passport.GivenCode = Passport.GivenCode;
            df.Passport.GivenDate = Passport.GivenDate;

            // A null Certificates on the source leaves the clone with the empty dictionary from
            // its initializer, not null. Each value is cloned, so a null value stored under a key
            // throws.
            if (Certificates != null)
            {
                foreach (CertificateType k in Certificates.Keys)
                {
                    df.Certificates.Add(k, Certificates[k].Clone());
                }
            }

            // A fresh list is always assigned, so the clone never has a null MarriageContracts
            // even when the source does. Each contract is cloned, so edits to the copy do not
            // reach the source.
            List<MarriageContract> mcl = new List<MarriageContract>();
            if (MarriageContracts != null)
            {
                foreach (MarriageContract cMarriageContract in MarriageContracts)
                {
                    mcl.Add(cMarriageContract.Clone());
                }
            }
            df.MarriageContracts = mcl;

            // Same rule as for marriage contracts: a null source gives an empty list, and every
            // entry is cloned.
            List<PrevPersonData> ppdl = new List<PrevPersonData>();
            if (PreviousData != null)
            {
                foreach (PrevPersonData cPersonData in PreviousData)
                {
                    ppdl.Add(cPersonData.Clone());
                }
            }
            df.PreviousData = ppdl;

            df.Relationship = Relationship;
            df.IsDependent = IsDependent;
            df.IsHeir = IsHeir;
            df.LivingWageType = LivingWageType;
            df.NoPayReason = NoPayReason;
            df.ReachAgeNotify = ReachAgeNotify;

            // A new RequestFoundationInfo is built so the clone and the source never share one
            // foundation object. Only the date and type are carried over, and a null
            // RequestFoundation on the source throws here.
            RequestFoundationInfo rf = new RequestFoundationInfo();
            rf.FoundationDate = RequestFoundation.FoundationDate;
            rf.FoundationType = RequestFoundation.FoundationType;
            df.RequestFoundation = rf;

            return df;
        }

        /// <summary>
        /// Метод проверки является член семьи иждивенцем
        /// </summary>
        /// <returns>Является иждивенцем</returns>
        public bool IsDependentType()
        {
            // The instance form defers to the static check, so both forms keep one rule.
            return IsDependentType(this);
        }

        /// <summary>
        /// Метод проверки является член семьи иждивенцем
        /// </summary>
        /// <param name="df">Член семьи</param>
        /// <returns>Является иждивенцем</returns>
        public static bool IsDependentType(DebtorFamilyModel df)
        {
            // A null member is rejected with an exception rather than being treated as a
            // non-dependent.
            if (df == null)
            {
                throw new ArgumentNullException("Лицо связанное с должником не инициализировано.");
            }
            // Dependency is decided by Relationship alone. Only UnknownDependent and Child count,
            // and the IsDependent flag is not consulted, so the two can disagree.
            return df.Relationship == RelationshipType.UnknownDependent || df.Relationship == RelationshipType.Child;
        }
    }
}
