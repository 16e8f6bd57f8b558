using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Two private enum fields hold the payment and notification settings, and JSON sees them only
    /// through string properties that fall back to defaults on unknown input.
    /// </summary>
    public class Dependent
    {
        /// <summary>
        ///     тип родствоенной связи
        /// </summary>
        public enum RelationshipType
        {
            None,
            Child
        }

        /// <summary>
        ///     Вид выплаты прожиточного минимума детям.
        /// </summary>
        public enum LivingWageTypes
        {
            полный,
            половина,
            не_выплачивается
        }
        /// <summary>
        ///     Возраст в связи с наступлением которого должно быть отправлено уведомление
        /// </summary>
        public enum NotificationReachAges
        {
            noNotify,
            age18,
            age23
        }

        private LivingWageTypes livingWageType;

        private NotificationReachAges notificationReachAge;

        #region Свойства, передаваемые в AMA

        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; } = true;

        /// <summary>
        ///     Фамилия.
        /// </summary>
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        /// <summary>
        ///     Имя.
        /// </summary>
        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        /// <summary>
        ///     Отчество.
        /// </summary>
        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        ///     true - male
        ///     false - female
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex { get; set; }

        /// <summary>
        ///     ИНН.
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        /// <summary>
        ///     СНИЛС.
        /// </summary>
        [JsonProperty("snils")]
        public string SNILS { get; set; } = string.Empty;

        /// <summary>
        ///     Дата рождения.
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        /// <summary>
        ///     Вид выплаты прожиточного минимума детям.
        /// </summary>
        [JsonProperty("livingWageType")]
        public string LivingWageType
        {
            get => livingWageType.ToString();
            // An unrecognized or null value quietly becomes "полный" instead of failing
            // deserialization; matching ignores case.
            set => livingWageType = EnumParseDefault(value, LivingWageTypes.полный);
        }

        public LivingWageTypes GetLivingWageTypeVal()
        {
            return livingWageType;
        }

        /// <summary>
        ///     Паспортные данные.
        /// </summary>
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();

        /// <summary>
        ///     Адрес регистрации.
        /// </summary>
        [JsonProperty("address")]
        public Address.Address Address { get; set; } = new Address.Address();

        [JsonProperty("relationship")]
        public RelationshipType Relationship { get; set; } = RelationshipType.Child;

        /// <summary>
        ///     Информация о свидетельстве о рождении
        /// </summary>
        [JsonProperty("certificate")]
        public CertificateInfo Certificate { get; set; } = new CertificateInfo();

        /// <summary>
        ///     Информация об основании обращения
        /// </summary>
        [JsonProperty("requestFoundation")]
        public RequestFoundationInfo RequestFoundation { get; set; } = new RequestFoundationInfo();

        /// <summary>
        ///     Информация об основании обращения
        /// </summary>
        public class RequestFoundationInfo
        {
            /// <summary>
            ///     Тип основания
            /// </summary>
            [JsonProperty("foundationType")]
            public DocumentOnInproductionProcedure? FoundationType { get; set; }

            /// <summary>
            ///     Дата основания
            /// </summary>
            [JsonProperty("foundationDate")]
            [JsonConverter(typeof(DateConverter))]
            public DateTime? FoundationDate { get; set; }
        }

        /// <summary>
        ///     Причина отсутствия выплат прожиточного минимума.
        /// </summary>
        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; } = string.Empty;

        /// <summary>
        ///     Возраст в связи с наступлением которого должно быть отправлено уведомление
        /// </summary>
        [JsonProperty("notificationReachAge")]
        public string NotificationReachAge
        {
            get => notificationReachAge.ToString();
            // An unrecognized or null value quietly becomes "noNotify"; matching ignores case.
            set => notificationReachAge = EnumParseDefault(value, NotificationReachAges.noNotify);
        }

        public NotificationReachAges GetNotificationReachAgeVal()
        {
            return notificationReachAge;
        }
        #endregion

        #region Вспомогательные методы

        /// <summary>
        ///     Метод проверяет равен ли объект другому объекту
        /// </summary>
        /// <param name="dependent"></param>
        /// <returns></returns>
        public bool Equals(Dependent dependent)
        {
            try
            {
                // Only the name, birth date, payment and notification fields are compared;
                // passport, address, certificate, INN, SNILS, sex and relationship changes are not
                // detected.
                return LastName == dependent.LastName
                       && FirstName == dependent.FirstName
                       && MiddleName == dependent.MiddleName
                       && BirthDate == dependent.BirthDate
                       && LivingWageType == dependent.LivingWageType
                       && NoPayReason == dependent.NoPayReason
                       && NotificationReachAge == dependent.NotificationReachAge;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// This tests the parsed enum value, so an unrecognized string that fell back to "полный"
        /// counts as paying.
        /// </summary>
        public bool IsNoPaying()
        {
            return livingWageType == LivingWageTypes.не_выплачивается;
        }

        /// <summary>
        /// TryParse sets its out value to default(T) on failure, so the result is that default, the
        /// first enum member, and not necessarily d; for both enums here that first member equals
        /// the passed default.
        /// </summary>
        private T EnumParseDefault<T>(string EfrsbPublishDate, T d) where T : struct
        {
            var value = d;
            Enum.TryParse(EfrsbPublishDate, true, out value);
            return value;
        }

        #endregion
    }


}
