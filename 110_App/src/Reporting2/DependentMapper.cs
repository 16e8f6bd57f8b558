/*
 * Converts between the debtor family-member model and the Dependent model, in both directions.
 * MergeDependent validates the pair and clones the existing family member, or a new one bound to
 * the debtor given to the constructor. It then overwrites the clone's person, address, passport,
 * certificate and benefit fields from the dependent. ToDependent and ToDependents go the other way
 * and build new Dependent objects only for family members of a dependent type. Private helpers
 * normalise SNILS, dates, region codes and address parts along the way.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Dependent;
using OBVEVO.Domain.PassportDocument;

namespace Reporting2
{
    public class DependentMapper
    {
        /// <summary>
        /// Debtor that every merged family model is tied to; it overwrites DebtorId on each result
        /// of MergeDependent.
        /// </summary>
        private readonly Guid _debtorId;

        public DependentMapper(Guid debtorId)
        {
            _debtorId = debtorId;
        }

        /// <summary> Создает или возвращает модель члена семьи (родителя, иждивенца и тд) на основе модели иждивенца </summary>
        /// <param name="dependent">   Модель иждивенца </param>
        /// <param name="familyModel"> Модель члена семьи </param>
        /// <returns> Модель члена семьи </returns>
        public DebtorFamilyModel MergeDependent(Dependent dependent, DebtorFamilyModel familyModel = null)
        {
            // The dependent is required. An existing family model is optional, but if one is given
            // it must have the same Id and a dependent relationship type, otherwise
            // ArgumentException is thrown.
            if (dependent == null)
            {
                throw new ArgumentNullException("dependent");
            }

            if (familyModel != null)
            {
                if (familyModel.Id != dependent.Id)
                {
                    throw new ArgumentException(
                        "Невозможно изменить Id. Передаваемые модели ProcedureProcessWorksheetMeetingsDependentsAddEditV2Model.DependentV1 и DebtorFamilyModel имеют разные идентификаторы");
                }

                if (!familyModel.IsDependentType())
                {
                    throw new ArgumentException(
                        "Модель иждевенца ProcedureProcessWorksheetMeetingsDependentsAddEditV2Model.DependentV1 может быть присоединена только к модели члена семьи DebtorFamilyModel с типом члена семьи: " + string.Join(", ", DebtorFamilyModel.DependentRelationships.Select(x => x.Description())));
                }
            }
            else
            {
                // The generated Id and the UnknownDependent relationship are later replaced by the
                // dependent's Id and Relationship.
                familyModel = new DebtorFamilyModel
                {
                    Id = Guid.NewGuid(),
                    DebtorId = _debtorId,
                    Relationship = RelationshipType.UnknownDependent
                };
            }

            // Every change is written to the object returned by Clone, so the fields of
            // familyModel itself are not reassigned here.
            var result = familyModel.Clone();
            result.Id = dependent.Id;
            result.DebtorId = _debtorId;
            result.Lastname = dependent.LastName;
            result.Firstname = dependent.FirstName;
            result.Middlename = dependent.MiddleName;
            result.Sex = dependent.Sex;
            result.INN = dependent.INN;
            // Only digits and colons survive, e.g. "123-456-789 01" becomes "12345678901".
            result.SNILS = CleanSnils(dependent.SNILS);
            // With no address, the post index, region, region id and city become null, while
            // AAddress becomes an empty string from FormatAddress.
            result.PostIndex = dependent.Address?.PostIndex;
            result.Region = dependent.Address?.Subject;
            result.RegionId = ParseRegionCode(dependent.Address?.RegionCode);
            result.City = dependent.Address?.City;
            result.AAddress = FormatAddress(dependent.Address);
            // When the dependent has a passport, result.Passport holds that same PassportInfo, so
            // the birth date set below is written into the dependent's passport as well.
            result.Passport = dependent.Passport ?? new PassportInfo();

            // The dependent's text birth date wins when it parses with the current culture. An
            // empty or unparseable string falls back to the passport's birth date, which may also
            // be null.
            DateTime? passportBirthDate = null;
            if (!string.IsNullOrEmpty(dependent.BirthDate))
            {
                var dt = DateTime.Now;
                if (DateTime.TryParse(dependent.BirthDate, out dt)) passportBirthDate = dt;
            }

            if (!passportBirthDate.HasValue) passportBirthDate = dependent.Passport?.BirthDate;
            result.Passport.BirthDate = passportBirthDate;

            // Certificates can be null on the result; an empty dictionary is created so the
            // lookups below can run.
            if (result.Certificates == null)
                result.Certificates = new Dictionary<CertificateType, CertificateInfo>();

            // Only birth and adoption certificates are merged. An entry of the same type is
            // updated in place, otherwise a new one is added; an entry of the other of these two
            // types stays in the dictionary.
            if (dependent.Certificate != null
                && (dependent.Certificate.CertificateType == CertificateType.Birth
                    || dependent.Certificate.CertificateType == CertificateType.Adoption))
            {
                var dependentCert = dependent.Certificate;
                CertificateInfo resultCert = null;
                if (result.Certificates.ContainsKey(dependent.Certificate.CertificateType))
                {
                    resultCert = result.Certificates[dependent.Certificate.CertificateType];
                }
                else
                {
                    resultCert = new CertificateInfo(dependentCert.CertificateType);
                    result.Certificates.Add(resultCert.CertificateType, resultCert);
                }

                // A non-empty name from the dependent wins and an existing name comes next. A
                // default name, chosen from the certificate type and the dependent's sex, is used
                // only when both are empty.
                if (!string.IsNullOrEmpty(dependentCert.Name))
                {
                    resultCert.Name = dependentCert.Name;
                }
                else if (string.IsNullOrEmpty(resultCert.Name))
                {
                    resultCert.Name = CertificateInfo.GetDefaultDocumentName(dependentCert.CertificateType, dependent.Sex);
                }

                // Unlike the name, these fields are overwritten even with null or empty values.
                resultCert.Serial = dependentCert.Serial;
                resultCert.Number = dependentCert.Number;
                resultCert.Date = dependentCert.Date;
                resultCert.GivenBy = dependentCert.GivenBy;
                resultCert.DocFilePath = dependentCert.DocFilePath;
            }
            else
            {
                // With no certificate, or one of another type, both the birth and adoption entries
                // are removed; other certificate types stay.
                if (result.Certificates.ContainsKey(CertificateType.Adoption))
                    result.Certificates.Remove(CertificateType.Adoption);
                if (result.Certificates.ContainsKey(CertificateType.Birth))
                    result.Certificates.Remove(CertificateType.Birth);
            }


            result.Relationship = dependent.Relationship;
            result.IsDependent = dependent.IsDependent;
            result.LivingWageType = dependent.LivingWageType;
            result.NoPayReason = dependent.NoPayReason;
            result.ReachAgeNotify = dependent.NotificationReachAge;
            result.RequestFoundation = dependent.RequestFoundation;


            return result;
        }

        /// <summary> Создает или возвращает модель иждивенца на основе модели члена семьи (родителя, иждивнца и тд) </summary>
        /// <param name="familyModel"> Модель члена семьи </param>
        public Dependent ToDependent(DebtorFamilyModel familyModel)
        {
            // ToDependents filters by the same IsDependentType check, so it never reaches this
            // ArgumentException.
            if (familyModel == null)
            {
                throw new ArgumentNullException("familyModel");
            }

            if (!familyModel.IsDependentType())
            {
                throw new ArgumentException(
                    "Модель иждевенца ProcedureProcessWorksheetMeetingsDependentsAddEditV2Model.DependentV1 может быть присоединена только к модели члена семьи DebtorFamilyModel с типом члена семьи: " + string.Join(", ", DebtorFamilyModel.DependentRelationships.Select(x => x.Description())));
            }

            var dependent = new Dependent();
            dependent.Id = familyModel.Id;

            dependent.IsDependent = familyModel.IsDependent;
            dependent.LastName = familyModel.Lastname;
            dependent.FirstName = familyModel.Firstname;
            dependent.MiddleName = familyModel.Middlename;
            dependent.Sex = familyModel.Sex;
            dependent.INN = familyModel.INN;
            dependent.SNILS = familyModel.SNILS;
            // The birth date text comes from the passport, as dd.MM.yyyy, or is an empty string
            // when there is none.
            dependent.BirthDate = FormatDate(familyModel.Passport?.BirthDate);
            dependent.LivingWageType = familyModel.LivingWageType;
            // Passport, Address and RequestFoundation are always new objects, so none of them is
            // null in the result even when the family model lacks them.
            dependent.Passport = new PassportInfo();

            if (familyModel.Passport != null)
            {
                dependent.Passport.Serial = familyModel.Passport.Serial;
                dependent.Passport.Number = familyModel.Passport.Number;
                dependent.Passport.GivenBy = familyModel.Passport.GivenBy;
                dependent.Passport.GivenCode = familyModel.Passport.GivenCode;
                dependent.Passport.GivenDate = familyModel.Passport.GivenDate;
                dependent.Passport.BirthDate = familyModel.Passport.BirthDate;
                dependent.Passport.BirthPlace = familyModel.Passport.BirthPlace;
            }

            dependent.Address = new OBVEVO.Domain.Address.Address();
            dependent.Address.PostIndex = familyModel.PostIndex;
            dependent.Address.Subject = familyModel.Region;
            // RegionId 77 becomes "77" and a missing one becomes an empty string, which
            // ParseRegionCode turns back into 77 or null.
            dependent.Address.RegionCode = familyModel.RegionId.HasValue ? familyModel.RegionId.ToString() : string.Empty;
            dependent.Address.City = familyModel.City;
            // The whole stored AAddress line goes into Street and the other address parts stay
            // unset, so FormatAddress on the way back returns that line, trimmed.
            dependent.Address.Street = familyModel.AAddress;

            dependent.Relationship = familyModel.Relationship;

            // Birth takes priority when both certificates exist. The stored certificate object is
            // shared, not copied, and a null Certificates dictionary leaves no certificate.
            if (familyModel.Certificates?.ContainsKey(CertificateType.Birth) == true)
                dependent.Certificate = familyModel.Certificates[CertificateType.Birth];
            else if (familyModel.Certificates?.ContainsKey(CertificateType.Adoption) == true)
                dependent.Certificate = familyModel.Certificates[CertificateType.Adoption];

            dependent.RequestFoundation = new RequestFoundationInfo();
            dependent.RequestFoundation.FoundationType = familyModel.RequestFoundation?.FoundationType;
            dependent.RequestFoundation.FoundationDate = familyModel.RequestFoundation?.FoundationDate;

            dependent.NoPayReason = familyModel.NoPayReason;
            dependent.NotificationReachAge = familyModel.ReachAgeNotify;

            return dependent;
        }

        /// <summary> Создает или возвращает список моделей иждивенцев на основе моделей членов семьи (родителей, иждивнцев и тд) </summary>
        /// <param name="familyModels"> Список моделей членов семьи </param>
        public IList<Dependent> ToDependents(IEnumerable<DebtorFamilyModel> familyModels)
        {
            // A null list gives an empty list; family members that are not of a dependent type are
            // skipped rather than rejected.
            if (familyModels == null)
            {
                return new List<Dependent>();
            }

            var dependents = new List<Dependent>();
            foreach (var item in familyModels)
            {
                if (item.IsDependentType())
                {
                    var dependent = ToDependent(item);
                    dependents.Add(dependent);
                }
            }

            return dependents;
        }


        /// <summary>
        /// Null is returned as is, so a missing SNILS stays null rather than becoming empty.
        /// </summary>
        private string CleanSnils(string snils)
        {
            if (snils == null) return snils;
            return System.Text.RegularExpressions.Regex.Replace(snils, "[^\\d:]", String.Empty);
        }

        /// <summary>
        /// The dots in the format are literal, so 5 March 2010 gives "05.03.2010"; MergeDependent
        /// reads such text back with the culture-dependent DateTime.TryParse.
        /// </summary>
        private string FormatDate(DateTime? date, string format = "dd.MM.yyyy")
        {
            if (!date.HasValue)
                return String.Empty;

            return date.Value.ToString(format);
        }

        /// <summary>
        /// Returns null for null, empty or non-numeric text such as "7a", and the parsed number
        /// otherwise, e.g. "77" gives 77.
        /// </summary>
        private int? ParseRegionCode(string regionCode)
        {
            if (string.IsNullOrEmpty(regionCode)) return null;
            int res = 0;
            if (int.TryParse(regionCode, out res))
                return res;
            return null;
        }

        /// <summary>
        /// Joins the non-empty street, house, building, housing and office parts with commas:
        /// street "Lenina" and house "5" with no other parts give "Lenina, 5". A null address gives
        /// an empty string.
        /// </summary>
        private string FormatAddress(OBVEVO.Domain.Address.Address addr)
        {
            if (addr == null) return string.Empty;
            var items = new List<string>();
            items.Add(addr.Street);
            items.Add(addr.House);
            items.Add(addr.Building);
            items.Add(addr.Housing);
            items.Add(addr.Office);
            return string.Join(", ", items.Where(x => !string.IsNullOrEmpty(x))).Trim();
        }
    }
}
