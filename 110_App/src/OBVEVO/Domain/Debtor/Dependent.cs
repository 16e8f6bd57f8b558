/*
 * Json.NET model of a person dependent on the debtor. Two fields, the living wage share and the
 * age-notification setting, are stored as enums but exchanged as strings: the setters parse text
 * through StringToEnum and the getters return the enum member name, while GetLivingWageTypeVal,
 * GetNotificationReachAgeVal and IsNoPaying expose the typed value. Reference-type members start
 * as empty strings or new objects, and Relationship starts as Child.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;
using System;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Данные о нахождении на иждивении
    /// </summary>
    public class Dependent
    {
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

        /// <summary>
        /// Holds полный, the zero member, until the setter runs.
        /// </summary>
        private LivingWageTypes _livingWageType;

        [JsonProperty("livingWageType")]
        public string LivingWageType 
        {
            get
            {
                // Returns the member name, such as "не_выплачивается", so the value round-trips
                // through JSON as text; Equals also compares this text.
                return _livingWageType.ToString();
            }
            
            set
            {
                _livingWageType = StringToEnum(value, LivingWageTypes.полный);
            }
        }

        public LivingWageTypes GetLivingWageTypeVal()
        { 
            return _livingWageType;
        }

        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; } = true;
        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        [JsonProperty("snils")]
        public string SNILS { get; set; } = string.Empty;

        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();

        [JsonProperty("address")]
        public Address.Address Address { get; set; } = new Address.Address();

        [JsonProperty("relationship")]
        public RelationshipType Relationship { get; set; } = RelationshipType.Child;

        [JsonProperty("certificate")]
        public CertificateInfo Certificate { get; set; } = new CertificateInfo();

        [JsonProperty("requestFoundation")]
        public RequestFoundationInfo RequestFoundation { get; set; } = new RequestFoundationInfo();

        private NotificationReachAges _notificationReachAge;

        [JsonProperty("notificationReachAge")]
        public string NotificationReachAge 
        {
            get
            {
                return _notificationReachAge.ToString();
            }
            
            set
            {
                _notificationReachAge = StringToEnum(value, NotificationReachAges.noNotify);
            }
        }

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; } = string.Empty;

        public NotificationReachAges GetNotificationReachAgeVal()
        {
            return _notificationReachAge;
        }

        /// <summary>
        /// Compares only the names, the birth date and the three payment-related fields; Sex, INN,
        /// SNILS, passport, address and the other nested objects are ignored. A null argument
        /// throws inside the try and yields false.
        /// </summary>
        public bool Equals(Dependent dependent)
        {
            try
            {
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

        /// <summary>
        /// Reads the backing field directly instead of parsing the string property.
        /// </summary>
        public bool IsNoPaying() => _livingWageType == LivingWageTypes.не_выплачивается;
        public enum LivingWageTypes
        {
            полный,
            половина,
            не_выплачивается
        }
        
        /// <summary>
        /// Parsing ignores case and also accepts numeric text, so "Половина" and "1" both give
        /// половина; a number outside the enum, such as "7", still succeeds and yields an unnamed
        /// value whose name prints as "7".
        /// </summary>
        private T StringToEnum<T>(string valueForSet, T defaultValue) where T : struct
        {
            // TryParse always writes its out argument, and on failure (null, empty or unknown
            // text) it writes default(T), the zero member; for both enums used here that is the
            // same member passed as defaultValue.
            T field = defaultValue;
            // Сравнение без учёта регистра
            Enum.TryParse(valueForSet, true, out field);
            return field;
        }

        /// <summary>
        /// Информация о причинах запроса основания исключения
        /// </summary>
        public class RequestFoundationInfo
        {
            [JsonProperty("foundationType")]
            public ManagerProcedure.DocumentOnInproductionProcedure? FoundationType { get; set; }

            [JsonProperty("foundationDate"), JsonConverter(typeof(Converters.JsonConverters.DateConverter))]
            public DateTime? FoundationDate { get; set; }
        }

        public enum NotificationReachAges
        {
            noNotify,
            age18,
            age23
        }

        public enum RelationshipType
        {
            None,
            Child
        }
    }
}
