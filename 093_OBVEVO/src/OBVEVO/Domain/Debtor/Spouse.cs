using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    ///  Представляет собой информацию о заключении брака.
    /// </summary>
    public class Marriage
    {
        /// <summary>
        ///     дата заключения брака
        /// </summary>
        [JsonProperty("dateOfMarriage")]

        public string DateOfMarriage { get; set; }

        /// <summary>
        ///     дата расторжения брака
        /// </summary>
        [JsonProperty("dateOfDivorce")]
        public string DateOfDivorce { get; set; }

        /// <summary>
        ///  Наличие брачного контракта.
        /// </summary>
        [JsonProperty("existContract")]
        public bool ExistContract { get; set; }

        /// <summary>
        /// Наименование брачного договора.
        /// </summary>
        [JsonProperty("contractName")]
        public string ContractName { get; set; }

        /// <summary>
        ///  Дата заключения брачного договора.
        /// </summary>
        [JsonProperty("contractDate")]
        public string ContractDate { get; set; }

        /// <summary>
        ///  Номер брачного договора.
        /// </summary>
        [JsonProperty("contractNumber")]
        public string ContractNumber { get; set; }

        /// <summary>
        /// Проверить равен ли объект другому объекту
        /// </summary>
        /// <param name="marriage"></param>
        /// <returns></returns>
        public bool Equals(Marriage marriage)
        {
            // Any exception while comparing, including a null argument, is treated as "not equal"
            // instead of propagating to the caller.
            try
            {
                // Every field is compared by value, including ExistContract, so a record with no
                // contract still equals another only if the contract fields match, for example
                // both null.
                return DateOfMarriage == marriage.DateOfMarriage 
                    && DateOfDivorce == marriage.DateOfDivorce 
                    && ContractName == marriage.ContractName 
                    && ContractDate == marriage.ContractDate 
                    && ContractNumber == marriage.ContractNumber 
                    && ExistContract == marriage.ExistContract;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Представляет собой информацию о супруге должника 
    /// </summary>
    public class Spouse
    {
        /// <summary>
        ///     фамилия супруга(и)
        /// </summary>
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        /// <summary>
        ///     имя супруга(и)
        /// </summary>
        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        /// <summary>
        ///     отчество супруга(и)
        /// </summary>
        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Starts as an empty list, so a newly created instance and one deserialized from JSON
        /// without "previousFio" both compare as non-null.
        /// </summary>
        [JsonProperty("previousFio")]
        public IList<SpousePreviousFio> PreviousFio { get; set; } = new List<SpousePreviousFio>();

        /// <summary>
        ///     информация о заключении брака
        /// </summary>
        [JsonProperty("marriage")]
        public Marriage Marriage { get; set; }
            
        /// <summary>
        ///     документ, удостоверяющий заключения брака
        /// </summary>
        [JsonProperty("certificate")]
        public string Certificate { get; set; }

        /// <summary>
        ///     номер свидетельства (вид документа)
        /// </summary>
        [JsonProperty("certificateNumber")]
        public string CertificateNumber { get; set; }

        /// <summary>
        ///     серия свидетельства (вид документа)
        /// </summary>
        [JsonProperty("certificateSerial")]
        public string CertificateSerial { get; set; }

        /// <summary>
        ///     кем выдано свидетельство (вид документа)
        /// </summary>
        [JsonProperty("certificateIssued")]
        public string CertificateIssued { get; set; }

        /// <summary>
        ///     паспортные данные супруга(и)
        /// </summary>
        [JsonProperty("passport")]
        public SpousePassport Passport { get; set; }

        /// <summary>
        ///     дата рождения супруга(и)
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        /// <summary>
        ///     место рождения
        /// </summary>
        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        /// <summary>
        ///     ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        ///     СНИЛС
        /// </summary>
        [JsonProperty("snils")]
        public string SNILS { get; set; }

        /// <summary>
        ///     адреса регистрации и проживания
        /// </summary>
        [JsonProperty("address")]
        public SpouseAddress Address { get; set; }

        /// <summary>
        ///     ident - поле идентификатора
        /// </summary>
        [JsonProperty("id")]
        public string ID { get; set; }

        /// <summary>
        /// Starts as a new instance, so the null checks in Equals only matter when JSON explicitly
        /// sets "deathDataEntry" to null.
        /// </summary>
        [JsonProperty("deathDataEntry")]
        public SpouseDeathDataEntryModel DeathDataEntry { get; set; } = new SpouseDeathDataEntryModel();

        /// <summary>
        /// Compares every JSON-exchanged field in declaration order and stops at the first
        /// difference, so the cheap name checks run before the nested objects.
        /// </summary>
        public bool Equals(Spouse spouse)
        {
            // A null argument throws inside the block and ends up as false rather than an
            // exception.
            try
            {
                if (LastName != spouse.LastName)
                {
                    return false;
                }

                if (FirstName != spouse.FirstName)
                {
                    return false;
                }

                if (MiddleName != spouse.MiddleName)
                {
                    return false;
                }
                // Previous names are compared position by position, so the same names in a
                // different order count as a change.
                if (PreviousFio != null && spouse.PreviousFio != null)
                {
                    if (PreviousFio.Count != spouse.PreviousFio.Count)
                    {
                        return false;
                    }
                    for (int i = 0; i < PreviousFio.Count; i++)
                    {
                        if (!PreviousFio[i].Equals(spouse.PreviousFio[i]))
                        {
                            return false;
                        }
                    }
                }
                else if (PreviousFio != null || spouse.PreviousFio != null)
                {
                    return false;
                }

                // Both null counts as equal; a null on only one side counts as a difference.
                if (Marriage != null ? !Marriage.Equals(spouse.Marriage) : spouse.Marriage != null)
                {
                    return false;
                }

                if (Certificate != spouse.Certificate)
                {
                    return false;
                }

                if (CertificateNumber != spouse.CertificateNumber)
                {
                    return false;
                }

                if (CertificateSerial != spouse.CertificateSerial)
                {
                    return false;
                }

                if (CertificateIssued != spouse.CertificateIssued)
                {
                    return false;
                }

                // Both null counts as equal; a null Passport on only the other side is handled
                // inside SpousePassport.Equals, which returns false.
                if (Passport != null ? !Passport.Equals(spouse.Passport) : spouse.Passport != null)
                {
                    return false;
                }

                if (BirthDate != spouse.BirthDate)
                {
                    return false;
                }

                if (BirthPlace != spouse.BirthPlace)
                {
                    return false;
                }

                if (INN != spouse.INN)
                {
                    return false;
                }

                if (SNILS != spouse.SNILS)
                {
                    return false;
                }

                // When either address is null they are equal only if both are null; the reference
                // check is enough here because at least one side is null.
                if ((Address == null || spouse.Address == null) && Address != spouse.Address)
                {
                    return false;
                }

                // This is reached with both addresses set or both null, so SpouseAddress.Equals
                // never receives null when this side is set.
                if (Address != null && !Address.Equals(spouse.Address))
                {
                    return false;
                }

                if (ID != spouse.ID)
                {
                    return false;
                }

                // Both null counts as equal; a null on only one side counts as a difference, the
                // same rule used for Address.
                if (DeathDataEntry != null ? !DeathDataEntry.Equals(spouse.DeathDataEntry) : spouse.DeathDataEntry != null)
                {
                    return false;
                }

                return true;
            }
            catch
            {
                return false;
            }

        }
    }

    /// <summary>
    /// Предыдущие фио супруга.
    /// </summary>
    public class SpousePreviousFio
    {
        /// <summary>
        /// Фамилия.
        /// </summary>
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        /// <summary>
        /// Имя.
        /// </summary>
        [JsonProperty("firstName")]
        public string FirstName { get; set; }
        
        /// <summary>
        /// Отчество.
        /// </summary>
        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Проверка равен ли объект другому объекту.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(SpousePreviousFio other)
        {
            // Only a null argument is handled; names are compared with ordinal, case-sensitive
            // string equality.
            if (other == null)
            {
                return false;
            }

            return string.Equals(LastName, other.LastName)
                && string.Equals(FirstName, other.FirstName)
                && string.Equals(MiddleName, other.MiddleName);
        }
    }

    public class SpousePassport
    {
        /// <summary>
        ///     серия паспорта
        /// </summary>
        [JsonProperty("series")]
        public string Series { get; set; }

        /// <summary>
        ///     номер паспорта
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }

        /// <summary>
        ///     кем выдан паспорт
        /// </summary>
        [JsonProperty("given")]
        public string Given { get; set; }

        /// <summary>
        ///     код подразделения
        /// </summary>
        [JsonProperty("code")]
        public string Code { get; set; }

        /// <summary>
        ///     дата выдачи паспорта
        /// </summary>
        [JsonProperty("date")]
        public string Date { get; set; }

        public bool Equals(SpousePassport spousePassport)
        {
            try
            {
                // A null argument makes the member access throw, and the catch turns that into
                // false.
                return Series == spousePassport.Series &&
                       Number == spousePassport.Number &&
                       Given == spousePassport.Given &&
                       Code == spousePassport.Code &&
                       Date == spousePassport.Date;
            }
            catch
            {
                return false;
            }
        }
    }

    public class SpouseAddress
    {
        /// <summary>
        ///     почтовый индекс адреса регистрации
        /// </summary>
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        /// <summary>
        ///     регион адреса регистрации
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }

        /// <summary>
        ///     район/город адреса регистрации
        /// </summary>
        [JsonProperty("city")]
        public string City { get; set; }

        /// <summary>
        ///     улица/населённый пункт/ и т.д. адреса регистрации
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        /// <summary>
        ///     код региона
        /// </summary>
        [JsonProperty("regionCode")]
        public int? RegionCode { get; set; }

        /// <summary>
        /// Полный адрес (для передачи на сервер)
        /// </summary>
        [JsonProperty("fullAddress")]
        public string FullAddress 
        {
            // Joins the non-empty parts with ", " and leaves RegionCode out, for example "123456,
            // Region, City, Street 1"; when every part is empty the result is "".
            get
            {
                var digits = new List<string>();

                if (!string.IsNullOrEmpty(PostIndex))
                {
                    digits.Add(PostIndex);
                }
                if (!string.IsNullOrEmpty(Region))
                {
                    digits.Add(Region);
                }
                if (!string.IsNullOrEmpty(City))
                {
                    digits.Add(City);
                }
                if (!string.IsNullOrEmpty(AAddress))
                {
                    digits.Add(AAddress);
                }
                
                return string.Join(", ", digits);
            } 
        }

        /// <summary>
        /// RegionCode is compared even though FullAddress leaves it out, so two addresses with the
        /// same text but different codes differ.
        /// </summary>
        public bool Equals(SpouseAddress other)
        {
            if (other == null)
            {
                return false;
            }

            return PostIndex == other.PostIndex
                && Region == other.Region
                && City == other.City
                && AAddress == other.AAddress
                && RegionCode == other.RegionCode;
        }
    }
}
