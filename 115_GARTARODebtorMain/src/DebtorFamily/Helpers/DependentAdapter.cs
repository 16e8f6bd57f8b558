/*
 * Converts between the Dependent form model and the DebtorFamilyModel record in both directions
 * for one debtor, whose id is fixed at construction and stamped on every record MapFromDependent
 * builds. MapFromDependent merges onto a clone of an existing record, or of a freshly seeded
 * UnknownDependent record, so fields a Dependent does not carry survive. MapToDependent builds a
 * new Dependent with new passport, address and request foundation objects. Address parts are
 * flattened one way only: street, house, building, housing and office are joined into AAddress,
 * and on the way back AAddress goes whole into Street. MapToDependentList runs MapToDependent on
 * the records that pass IsDependentType and drops the rest.
 */
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Dependent;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.Debtor.Main.DebtorFamily.Helpers
{
    /// <summary>
    ///     Адаптер для DependentMapper
    /// </summary>
    public class DependentAdapter
    {
        /// <summary>
        /// Owner of the records this adapter produces; MapFromDependent writes it into DebtorId
        /// even when a previous record is supplied.
        /// </summary>
        private Guid _debtorId;

        /// <summary>
        ///     Сгенерировать адаптер
        /// </summary>
        /// <param name="debtorId">интификатор должника</param>
        public DependentAdapter(Guid debtorId)
        {
            _debtorId = debtorId;
        }

        /// <summary>
        ///     Перенести данные из Dependent в DebtorFamilyModel
        /// </summary>
        /// <param name="dependent">данные</param>
        /// <param name="old">Так амы не лишаем данных родственника(иждивенца), которые отсутствуют в иждивенце(например, Родственники не сохраняют признака согласия на получение смс, а только иждивенцы)</param>
        /// <returns></returns>
        public DebtorFamilyModel MapFromDependent(Dependent dependent, DebtorFamilyModel old = null)
        {
            if (dependent == null) throw new ArgumentNullException("Объект иждивенца не инициализирован.");
            // A supplied previous record must have the same id and pass IsDependentType; otherwise
            // the form data would be merged into a different or non-dependent record.
            if (old != null)
            {
                if (old.Id != dependent.Id) throw new ArgumentException("Идентификатор записи с данными о предыдущем иждивенце не соответствует идентификатору переданного иждивенца.");
                if (!old.IsDependentType()) throw new ArgumentException("Переданный объект не содержит данные иждивенца или родственника.");
            }
            else
            {
                // Without a previous record a blank one is seeded; its random Id is replaced by
                // dependent.Id below, so it only supplies defaults for fields the Dependent lacks.
                old = new DebtorFamilyModel
                {
                    Id = Guid.NewGuid(),
                    DebtorId = _debtorId,
                    Relationship = RelationshipType.UnknownDependent
                };
            }
            // Fields not assigned below keep the values Clone carries over from the previous or
            // seeded record.
            var debtorFamilyModel = old.Clone();
            debtorFamilyModel.Id = dependent.Id;
            debtorFamilyModel.DebtorId = _debtorId;
            debtorFamilyModel.Lastname = dependent.LastName;
            debtorFamilyModel.Firstname = dependent.FirstName;
            debtorFamilyModel.Middlename = dependent.MiddleName;
            debtorFamilyModel.Sex = dependent.Sex;
            debtorFamilyModel.INN = dependent.INN;
            // SNILS is stored as digits only, e.g. a masked "123-456-789 01" becomes
            // "12345678901".
            debtorFamilyModel.SNILS = UnMaskSnils(dependent.SNILS);
            debtorFamilyModel.PostIndex = dependent.Address?.PostIndex;
            debtorFamilyModel.Region = dependent.Address?.Subject;
            // RegionCode text becomes a number only when the whole text parses as an int: "77"
            // gives 77, while "7a", empty text or a missing address give null.
            debtorFamilyModel.RegionId = GetIntFromString(dependent.Address?.RegionCode);
            debtorFamilyModel.City = dependent.Address?.City;
            debtorFamilyModel.AAddress = GetAAddress(dependent.Address);
            // A missing passport is replaced by an empty one so the birth date can be set on it
            // below.
            debtorFamilyModel.Passport = dependent.Passport ?? new OBVEVO.Domain.PassportDocument.PassportInfo();

            // The birth date text from the form takes priority and is parsed with the current
            // culture; if it is empty or unparseable the passport's birth date is used, and the
            // result is null when both are missing.
            var date = default(DateTime?);
            if (!string.IsNullOrEmpty(dependent.BirthDate))
            {//Дата рождения с формы приходит в формате строки, специально для этого человека с пустым паспортом
                var rawDate = DateTime.Now;
                if (DateTime.TryParse(dependent.BirthDate, out rawDate))
                    date = rawDate;
            }
            if (!date.HasValue)
                date = dependent.Passport?.BirthDate;

            debtorFamilyModel.Passport.BirthDate = date;
            // Ensures the dictionary exists before the certificate lookups and removals below.
            if (debtorFamilyModel.Certificates == null)
                debtorFamilyModel.Certificates = new Dictionary<OBVEVO.Domain.PassportDocument.CertificateType, OBVEVO.Domain.PassportDocument.CertificateInfo>();

            // Only a birth certificate or an untyped (None) one is merged; any other type, or no
            // certificate, removes both of those entries and leaves other certificate types in the
            // record untouched.
            if (dependent.Certificate != null && (dependent.Certificate.CertificateType == OBVEVO.Domain.PassportDocument.CertificateType.Birth ||
                dependent.Certificate.CertificateType == OBVEVO.Domain.PassportDocument.CertificateType.None))
            {
                var cert = dependent.Certificate;
                OBVEVO.Domain.PassportDocument.CertificateInfo oldCert = null;
                // An existing entry of the same type is updated in place so its unassigned fields
                // persist; otherwise a new entry is created and registered under its type.
                if (debtorFamilyModel.Certificates.ContainsKey(dependent.Certificate.CertificateType))
                {
                    oldCert = debtorFamilyModel.Certificates[dependent.Certificate.CertificateType];
                }
                else
                {
                    oldCert = new OBVEVO.Domain.PassportDocument.CertificateInfo(cert.CertificateType);
                    debtorFamilyModel.Certificates.Add(oldCert.CertificateType, oldCert);
                }
                // A non-empty incoming name wins, then a stored name is kept, and only when both
                // are empty is a default name derived from the certificate type and the
                // dependent's sex.
                if (!string.IsNullOrEmpty(cert.Name))
                    oldCert.Name = cert.Name;
                else if (string.IsNullOrEmpty(oldCert.Name))
                    oldCert.Name = OBVEVO.Domain.PassportDocument.CertificateInfo.GetDefaultDocumentName(cert.CertificateType, dependent.Sex);
                // Serial, number, date, issuer and file path are overwritten even when the
                // incoming values are empty.
                oldCert.Serial = cert.Serial;
                oldCert.Number = cert.Number;
                oldCert.Date = cert.Date;
                oldCert.GivenBy = cert.GivenBy;
                oldCert.DocFilePath = cert.DocFilePath;
            }
            else
            {
                if (debtorFamilyModel.Certificates.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.Birth))
                    debtorFamilyModel.Certificates.Remove(OBVEVO.Domain.PassportDocument.CertificateType.Birth);

                if (debtorFamilyModel.Certificates.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.None))
                    debtorFamilyModel.Certificates.Remove(OBVEVO.Domain.PassportDocument.CertificateType.None);
            }

            debtorFamilyModel.Relationship = dependent.Relationship;
            debtorFamilyModel.IsDependent = dependent.IsDependent;
            debtorFamilyModel.LivingWageType = dependent.LivingWageType;
            debtorFamilyModel.NoPayReason = dependent.NoPayReason;
            debtorFamilyModel.ReachAgeNotify = dependent.NotificationReachAge;
            debtorFamilyModel.RequestFoundation = dependent.RequestFoundation;

            return debtorFamilyModel;
        }

        /// <summary>
        ///     Перенести данные из DebtorFamilyModel в Dependent
        /// </summary>
        /// <param name="debtorFamilyModel">данные</param>
        /// <returns></returns>
        public Dependent MapToDependent(DebtorFamilyModel debtorFamilyModel)
        {
            // Both checks run before any mapping, so a null or non-dependent record never yields a
            // partial Dependent.
            if (debtorFamilyModel == null) throw new ArgumentNullException("Объект лица связанного с должником не инициализирован.");
            if (!debtorFamilyModel.IsDependentType()) throw new ArgumentException("Переданный объект не содержит данные иждивенца или родственника.");
            // The birth date goes out as day.month.year text, e.g. 5 March 2010 becomes
            // "05.03.2010", and as empty text when the passport or its date is missing.
            var dependent = new Dependent
            {
                Id = debtorFamilyModel.Id,
                IsDependent = debtorFamilyModel.IsDependent,
                LastName = debtorFamilyModel.Lastname,
                FirstName = debtorFamilyModel.Firstname,
                MiddleName = debtorFamilyModel.Middlename,
                Sex = debtorFamilyModel.Sex,
                INN = debtorFamilyModel.INN,
                SNILS = debtorFamilyModel.SNILS,
                BirthDate = ToDateString(debtorFamilyModel.Passport?.BirthDate, "dd.MM.yyyy"),
                LivingWageType = debtorFamilyModel.LivingWageType
            };
            // A new PassportInfo is always created, so the Dependent gets a passport even when the
            // record has none; fields are copied only when the record has one.
            dependent.Passport = new OBVEVO.Domain.PassportDocument.PassportInfo();
            if (debtorFamilyModel.Passport != null)
            {
                dependent.Passport.Serial = debtorFamilyModel.Passport.Serial;
                dependent.Passport.Number = debtorFamilyModel.Passport.Number;
                dependent.Passport.GivenBy = debtorFamilyModel.Passport.GivenBy;
                dependent.Passport.GivenCode = debtorFamilyModel.Passport.GivenCode;
                dependent.Passport.GivenDate = debtorFamilyModel.Passport.GivenDate;
                dependent.Passport.BirthDate = debtorFamilyModel.Passport.BirthDate;
                dependent.Passport.BirthPlace = debtorFamilyModel.Passport.BirthPlace;
            }
            // AAddress is placed whole into Street, so the house, building, housing and office
            // parts that GetAAddress joined are not split back out.
            dependent.Address = new OBVEVO.Domain.Address.Address();
            dependent.Address.PostIndex = debtorFamilyModel.PostIndex;
            dependent.Address.Subject = debtorFamilyModel.Region;
            // A missing RegionId becomes empty text rather than null; 77 becomes "77".
            dependent.Address.RegionCode = debtorFamilyModel.RegionId.HasValue ? debtorFamilyModel.RegionId.ToString() : string.Empty;
            dependent.Address.City = debtorFamilyModel.City;
            dependent.Address.Street = debtorFamilyModel.AAddress;
            dependent.Relationship = debtorFamilyModel.Relationship;
            // A birth certificate takes precedence over an untyped one; with neither, or with no
            // dictionary, Certificate is left unset.
            if (debtorFamilyModel.Certificates?.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.Birth) == true)
                dependent.Certificate = debtorFamilyModel.Certificates[OBVEVO.Domain.PassportDocument.CertificateType.Birth];
            else if (debtorFamilyModel.Certificates?.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.None) == true)
                dependent.Certificate = debtorFamilyModel.Certificates[OBVEVO.Domain.PassportDocument.CertificateType.None];
            // RequestFoundation is always created; its type and date are null when the record has
            // none.
            dependent.RequestFoundation = new OBVEVO.Domain.DebtorFamily.RequestFoundationInfo();
            dependent.RequestFoundation.FoundationType = debtorFamilyModel.RequestFoundation?.FoundationType;
            dependent.RequestFoundation.FoundationDate = debtorFamilyModel.RequestFoundation?.FoundationDate;
            dependent.NoPayReason = debtorFamilyModel.NoPayReason;
            dependent.NotificationReachAge = debtorFamilyModel.ReachAgeNotify;

            return dependent;
        }


        /// <summary>
        ///     Перенести данные из списка DebtorFamilyModel в список Dependent
        /// </summary>
        /// <param name="dfDependents">данные</param>
        /// <returns></returns>
        public IList<Dependent> MapToDependentList(IEnumerable<DebtorFamilyModel> dfDependents)
        {
            // A null source yields an empty list rather than null.
            if (dfDependents == null)
            {
                return new List<Dependent>();
            }

            var dependentList = new List<Dependent>();

            foreach (var debtorFamilyModel in dfDependents)
            {
                // Records failing IsDependentType are skipped here instead of reaching
                // MapToDependent, which throws for them.
                if (debtorFamilyModel.IsDependentType())
                {
                    var dependent = MapToDependent(debtorFamilyModel);
                    dependentList.Add(dependent);
                }
            }

            return dependentList;
        }

        /// <summary>
        /// Removes every non-digit character; null is returned as null and empty text stays empty.
        /// </summary>
        private string UnMaskSnils(string maskedSnils)
        {
            if (maskedSnils == null)
            {
                return maskedSnils;
            }
            return Regex.Replace(maskedSnils, @"[^\d]", "");
        }

        private string ToDateString(DateTime? date, string format = "dd.MM.yyyy")
        {
            if (!date.HasValue)
                return string.Empty;

            return date.Value.ToString(format);
        }

        /// <summary>
        /// Uses int.TryParse on the whole text; null, empty or non-numeric text yields null rather
        /// than 0.
        /// </summary>
        private int? GetIntFromString(string str)
        {
            if (string.IsNullOrEmpty(str))
                return null;

            var resultNum = 0;
            if (int.TryParse(str, out resultNum))
                return resultNum;

            return null;
        }

        /// <summary>
        /// Joins street, house, building, housing and office with ", " in that order, skipping null
        /// or empty parts: Street "S", House "7" and Office "12" give "S, 7, 12". A null address
        /// gives empty text.
        /// </summary>
        private string GetAAddress(OBVEVO.Domain.Address.Address address)
        {
            if (address == null)
                return string.Empty;
            var str = new List<string>();
            str.Add(address.Street);
            str.Add(address.House);
            str.Add(address.Building);
            str.Add(address.Housing);
            str.Add(address.Office);
            return string.Join(", ", str.Where(a => !string.IsNullOrEmpty(a))).Trim();
        }
    }
}
