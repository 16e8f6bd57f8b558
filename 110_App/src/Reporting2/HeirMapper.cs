/*
 * Converts between the debtor family-member model and the heir model. ToHeir flattens a family
 * member into text fields, formats dates as dd.MM.yyyy and carries over only a death certificate;
 * ToHeirs applies it to each item. MergeHeir goes the other way: it validates the heir's Id and
 * clones either the matching family member or a new heir model bound to the constructor's debtor,
 * then overwrites the clone from the heir. The two private date helpers share one default format,
 * so dates written by ToHeir parse back in MergeHeir.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Heirs;
using OBVEVO.Domain.PassportDocument;

namespace Reporting2
{
    public class HeirMapper
    {
        /// <summary>
        /// Debtor assigned to the new family model that MergeHeir creates when no existing one is
        /// passed; an existing model keeps its own DebtorId.
        /// </summary>
        private readonly Guid _debtorId;

        public HeirMapper(Guid debtorId)
        {
            _debtorId = debtorId;
        }

        public DebtorHeir ToHeir(DebtorFamilyModel familyModel)
        {
            var heir = new DebtorHeir();
            // The Guid is written in its standard hyphenated form, which Guid.TryParse in
            // MergeHeir accepts.
            heir.Id = familyModel.Id.ToString();
            heir.LastName = familyModel.Lastname;
            heir.FirstName = familyModel.Firstname;
            heir.MiddleName = familyModel.Middlename;
            heir.IsMale = familyModel.Sex;
            // Missing passport dates and strings become empty strings rather than null.
            heir.BirthDate = FormatDate(familyModel?.Passport?.BirthDate) ?? string.Empty;
            heir.BirthPlace = familyModel?.Passport?.BirthPlace ?? string.Empty;

            heir.Address = new HeirAddress();
            heir.Address.PostIndex = familyModel.PostIndex;
            heir.Address.Region = familyModel.Region;
            heir.Address.RegionCode = familyModel.RegionId;
            heir.Address.City = familyModel.City;
            heir.Address.AAddress = familyModel.AAddress;

            heir.Passport = new HeirPassport();
            heir.Passport.Serial = familyModel.Passport?.Serial ?? string.Empty;
            heir.Passport.Number = familyModel.Passport?.Number ?? string.Empty;
            heir.Passport.GivenBy = familyModel.Passport?.GivenBy ?? string.Empty;
            heir.Passport.GivenCode = familyModel.Passport?.GivenCode ?? string.Empty;
            heir.Passport.GivenDate = FormatDate(familyModel.Passport?.GivenDate) ?? string.Empty;

            heir.Certificate = new HeirCert();
            // Only a death certificate is carried over; without one the heir still gets an empty
            // HeirCert object.
            if (familyModel.Certificates != null && familyModel.Certificates.ContainsKey(CertificateType.Death))
            {
                var deathCert = familyModel.Certificates[CertificateType.Death];
                heir.Certificate.Series = deathCert.Serial;
                heir.Certificate.Num = deathCert.Number;
                heir.Certificate.GivenDate = FormatDate(deathCert.Date) ?? string.Empty;
            }

            heir.Inn = familyModel.INN;
            heir.Snils = familyModel.SNILS;

            return heir;
        }

        /// <summary> Создает или возвращает модель члена семьи (родителя, иждивенца и тд) на основе модели наследника </summary>
        /// <param name="heir">   Модель наследника </param>
        /// <param name="familyModel"> Модель члена семьи </param>
        /// <returns> Модель члена семьи </returns>
        public DebtorFamilyModel MergeHeir(DebtorHeir heir, DebtorFamilyModel familyModel = null)
        {
            // The heir's Id must be a parseable Guid, and an existing family model must be an heir
            // with that same Id. Any other case throws ArgumentException, and a null heir throws
            // ArgumentNullException.
            if (heir == null)
            {
                throw new ArgumentNullException("Модель наследника не может быть null");
            }

            if (string.IsNullOrEmpty(heir.Id))
            {
                throw new ArgumentException("Поле Id модели наследника не может быть пустым");
            }

            var id = Guid.Empty;
            if (!Guid.TryParse(heir.Id, out id))
            {
                throw new ArgumentException("Поле Id модели наследника не может быть пустым");
            }

            if (familyModel != null)
            {
                if (!familyModel.IsHeir)
                {
                    throw new ArgumentException("Модель члена семьи должна быть типом Наследник");
                }

                if (id != familyModel.Id)
                {
                    throw new ArgumentException(
                        "Невозможно изменить Id. Передаваемые модели DebtorHeir и DebtorFamilyModel имеют разные идентификаторы");
                }

                if (!familyModel.IsHeir)
                {
                    throw new ArgumentException(
                        "Модель наследника ProcedureProcessWorksheetMeetingsHeirAddEditModels.DebtorHeir может быть присоединена только к модели члена семьи DebtorFamilyModel с типом члена семьи: Наследник");
                }
            }
            else
            {
                // The generated Id is replaced by the heir's Id below, so a new model takes the
                // caller's Id.
                familyModel = new DebtorFamilyModel
                {
                    Id = Guid.NewGuid(),
                    DebtorId = _debtorId,
                    IsHeir = true,
                    Relationship = RelationshipType.UnknownHeir
                };
            }

            var result = familyModel.Clone();
            result.Id = id;
            result.Lastname = heir.LastName;
            result.Firstname = heir.FirstName;
            result.Middlename = heir.MiddleName;
            result.Sex = heir.IsMale;

            // The passport is rebuilt from scratch, so passport fields of the cloned model are not
            // kept. When heir.Passport is null, only the birth date and birth place are set.
            result.Passport = new PassportInfo();
            // ParseDate accepts only dd.MM.yyyy: "05.03.2010" parses, while "5.3.2010" or an empty
            // string yields null.
            result.Passport.BirthDate = ParseDate(heir.BirthDate);
            result.Passport.BirthPlace = heir.BirthPlace;

            // Without an address, the cloned model's address fields are left unchanged.
            if (heir.Address != null)
            {
                result.PostIndex = heir.Address.PostIndex;
                result.Region = heir.Address.Region;
                result.RegionId = heir.Address.RegionCode;
                result.City = heir.Address.City;
                result.AAddress = heir.Address.AAddress;
            }

            if (heir.Passport != null)
            {
                result.Passport.Serial = heir.Passport.Serial;
                result.Passport.Number = heir.Passport.Number;
                result.Passport.GivenBy = heir.Passport.GivenBy;
                result.Passport.GivenCode = heir.Passport.GivenCode;
                result.Passport.GivenDate = ParseDate(heir.Passport.GivenDate);
            }

            if (heir.Certificate != null)
            {
                var deathCert = heir.Certificate;
                // The death certificate is created or updated when any of series, number or date
                // has text. An all-empty certificate, or none at all, removes an existing death
                // entry, so an empty HeirCert from ToHeir clears it.
                if (!string.IsNullOrEmpty(deathCert.Series) || !string.IsNullOrEmpty(deathCert.Num) ||
                    !string.IsNullOrEmpty(deathCert.GivenDate))
                {
                    if (result.Certificates == null)
                        result.Certificates = new Dictionary<CertificateType, CertificateInfo>();

                    CertificateInfo certificate = null;
                    result.Certificates.TryGetValue(CertificateType.Death, out certificate);
                    if (certificate == null)
                    {
                        certificate = new CertificateInfo(CertificateType.Death);
                        result.Certificates.Add(CertificateType.Death, certificate);
                    }

                    certificate.Serial = deathCert.Series;
                    certificate.Number = deathCert.Num;
                    // An unparseable date is stored as null rather than rejected.
                    certificate.Date = ParseDate(deathCert.GivenDate);
                }
                else if (result.Certificates != null && result.Certificates.ContainsKey(CertificateType.Death))
                {
                    result.Certificates.Remove(CertificateType.Death);
                }
            }
            else if (result.Certificates != null && result.Certificates.ContainsKey(CertificateType.Death))
            {
                result.Certificates.Remove(CertificateType.Death);
            }


            result.INN = heir.Inn;
            result.SNILS = heir.Snils;
            // The result is always flagged as an heir. A relationship that was already set is
            // kept, and only Undefined becomes UnknownHeir.
            result.IsHeir = true;
            if (result.Relationship == RelationshipType.Undefined)
            {
                result.Relationship = RelationshipType.UnknownHeir;
            }

            return result;
        }

        public IList<DebtorHeir> ToHeirs(IEnumerable<DebtorFamilyModel> familyModels)
        {
            if (familyModels == null)
            {
                return new List<DebtorHeir>();
            }

            var heirs = new List<DebtorHeir>();
            // Unlike ToDependents, no filtering is done: every item is converted, heir or not.
            foreach (var item in familyModels)
            {
                var heir = ToHeir(item);
                heirs.Add(heir);
            }

            return heirs;
        }

        /// <summary>
        /// TryParseExact with the invariant culture returns false for null or for text in any other
        /// layout, and null is then returned.
        /// </summary>
        private DateTime? ParseDate(string value, string format = "dd.MM.yyyy")
        {
            var date = new DateTime();
            if (DateTime.TryParseExact(value, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
                return date;
            return null;
        }


        /// <summary>
        /// Uses the same default layout as ParseDate, so 5 March 2010 gives "05.03.2010", and a
        /// missing date gives an empty string.
        /// </summary>
        private string FormatDate(DateTime? date, string format = "dd.MM.yyyy")
        {
            if (date.HasValue) return date.Value.ToString(format);
            return string.Empty;
        }
    }
}
