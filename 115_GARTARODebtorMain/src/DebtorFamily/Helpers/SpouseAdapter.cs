/*
 * Converts spouse records between the Spouse domain shape and DebtorFamilyModel, in both
 * directions. MapFromSpouse merges a Spouse onto a clone of an existing model, or onto a new model
 * bound to the debtor id given at construction. Marriage, divorce and death certificates are kept
 * in a dictionary keyed by CertificateType: each one is added or updated when the spouse has it
 * and removed when it does not. MapFromSpouseList loads the existing model for each spouse by ID
 * from the database before merging. MapToSpouse and MapToSpouseList go the other way and skip
 * non-spouse relatives.
 */
using log4net;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using GARTARO.Debtor.Main.DebtorFamily.Data;

namespace GARTARO.Debtor.Main.DebtorFamily.Helpers
{
    public class SpouseAdapter
    {
        private ILog _log = LogManager.GetLogger(typeof(SpouseAdapter));
        /// <summary>
        /// Used only when MapFromSpouse has to create a new model.
        /// </summary>
        private Guid _debtorId = Guid.Empty;

        public SpouseAdapter(Guid debtorId)
        {
            _debtorId = debtorId;
        }


        /// <summary>
        /// Throws ArgumentException when oldModel is not a spouse or its Id differs from the parsed
        /// spouse ID. Writes every change to the clone and returns it, with Relationship set to
        /// Spouse.
        /// </summary>
        public DebtorFamilyModel MapFromSpouse(Spouse spouse, DebtorFamilyModel oldModel = null)
        {
            if (oldModel != null && oldModel.Relationship != RelationshipType.Spouse)
                throw new ArgumentException("Заданный объект лица связанного с должником не является супругом.");

            // An ID that is not a valid GUID is logged and treated as absent, so the result keeps
            // the old or newly generated Id.
            Guid? id = null;
            if (!string.IsNullOrEmpty(spouse.ID))
            {
                try
                {
                    id = new Guid(spouse.ID);
                }
                catch (FormatException exception)
                {
                    _log.Error("Произошла ошибка при конвертации идентификатора супруга к типу GUID.", exception);
                }
            }

            if (id != null && oldModel != null && id.Value != oldModel.Id)
                throw new ArgumentException("Заданный объект лица связанного с должником и заданный объект супруга имеют разные идентификаторы.");

            // Sex is derived from the middle name only here, for a new model; an existing model
            // keeps its stored value.
            if (oldModel == null)
            {
                oldModel = new DebtorFamilyModel { Id = Guid.NewGuid(), DebtorId = _debtorId };
                oldModel.Sex = GetGenderByMiddlename(spouse.MiddleName);
            }

            DebtorFamilyModel result = oldModel.Clone();

            if (id != null) result.Id = id.Value;
            result.Lastname = spouse.LastName;
            result.Firstname = spouse.FirstName;
            result.Middlename = spouse.MiddleName;
            result.INN = spouse.INN;
            // Keeps digits only, so "123-456-789 01" becomes "12345678901"; null stays null.
            result.SNILS = UnMaskSnils(spouse.SNILS);

            // A null Address or Passport leaves those fields as they were in the old model.
            // BirthDate and BirthPlace are copied only inside the passport block.
            if (spouse.Address != null)
            {
                result.PostIndex = spouse.Address.PostIndex;
                result.Region = spouse.Address.Region;
                result.RegionId = spouse.Address.RegionCode;
                result.City = spouse.Address.City;
                result.AAddress = spouse.Address.AAddress;
            }

            if (spouse.Passport != null)
            {
                result.Passport.Serial = spouse.Passport.Series;
                result.Passport.Number = spouse.Passport.Number;
                result.Passport.GivenBy = spouse.Passport.Given;
                result.Passport.GivenCode = spouse.Passport.Code;
                // Only "dd.MM.yyyy" text parses; any other text, or blank text, gives null.
                result.Passport.BirthDate = GetDateFromString(spouse.BirthDate);
                result.Passport.BirthPlace = spouse.BirthPlace;
                result.Passport.GivenDate = GetDateFromString(spouse.Passport.Date);
            }

            if (spouse.MarriageCert != null)
            {
                // Modifies the existing dictionary entry in place when there is one. Otherwise it
                // fills a new CertificateInfo, which the next call adds.
                CertificateInfo cert = GetExistCertificateOrNew(result.Certificates, CertificateType.Marriage);
                cert.Serial = spouse.MarriageCert.Serial;
                cert.Number = spouse.MarriageCert.Number;
                cert.Name = spouse.MarriageCert.Name;
                cert.Date = spouse.MarriageCert.Date;
                cert.GivenBy = spouse.MarriageCert.GivenBy;
                cert.DocFilePath = spouse.MarriageCert.DocFilePath;

                AddCertificateIfNotExist(result.Certificates, cert);

            }
            else if (result.Certificates.ContainsKey(CertificateType.Marriage))
            {
                result.Certificates.Remove(CertificateType.Marriage);
            }

            if (spouse.DivorceCert != null)
            {
                CertificateInfo cert = GetExistCertificateOrNew(result.Certificates, CertificateType.Divorce);
                cert.Serial = spouse.DivorceCert.Serial;
                cert.Number = spouse.DivorceCert.Number;
                cert.Name = spouse.DivorceCert.Name;
                cert.Date = spouse.DivorceCert.Date;
                cert.GivenBy = spouse.DivorceCert.GivenBy;
                cert.DocFilePath = spouse.DivorceCert.DocFilePath;

                AddCertificateIfNotExist(result.Certificates, cert);
            }
            else if (result.Certificates.ContainsKey(CertificateType.Divorce))
            {
                result.Certificates.Remove(CertificateType.Divorce);
            }

            // Contracts are replaced as a whole: one entry when the spouse has a contract,
            // otherwise an empty list.
            if (spouse.MarriageContract != null)
            {
                MarriageContract marrContr = new MarriageContract();
                marrContr.Name = spouse.MarriageContract.Name;
                marrContr.Number = spouse.MarriageContract.Number;
                marrContr.Date = spouse.MarriageContract.Date;
                marrContr.DocFilePath = spouse.MarriageContract.DocFilePath;
                var list = new List<MarriageContract>();
                list.Add(marrContr);
                result.MarriageContracts = list;
            }
            else
            {
                result.MarriageContracts = new List<MarriageContract>();
            }

            // Rebuilt from the spouse on every call. Only names are carried over, and each entry
            // gets an empty PassportInfo.
            result.PreviousData = MapFromSpousePreviousFioList(spouse.PreviousFio);

            if (spouse.DeathDataEntry != null)
            {
                // The death data is stored as a DeathSpouse certificate: DeathDate goes to Date
                // and Document goes to Name.
                CertificateInfo certificate = GetExistCertificateOrNew(result.Certificates, CertificateType.DeathSpouse);
                certificate.Date = spouse.DeathDataEntry.DeathDate;
                certificate.Name = spouse.DeathDataEntry.Document;
                certificate.Serial = spouse.DeathDataEntry.Series;
                certificate.Number = spouse.DeathDataEntry.Number;
                certificate.GivenBy = spouse.DeathDataEntry.Given;
                certificate.DocFilePath = spouse.DeathDataEntry.DocFilePath;

                AddCertificateIfNotExist(result.Certificates, certificate);
            }
            else if (result.Certificates.ContainsKey(CertificateType.DeathSpouse))
            {
                result.Certificates.Remove(CertificateType.DeathSpouse);
            }

            result.Relationship = RelationshipType.Spouse;


            return result;
        }


        /// <summary>
        /// Throws ArgumentException unless Relationship is Spouse. Passport and Address are always
        /// created, even when their fields are empty. Certificates appear only when their key
        /// exists, and null dates become empty strings through ToDateString.
        /// </summary>
        public Spouse MapToSpouse(DebtorFamilyModel debtorFamilyModel)
        {
            if (debtorFamilyModel.Relationship != RelationshipType.Spouse)
                throw new ArgumentException("Заданный объект лица связанного с должником не является супругом.");

            Spouse spouse = new Spouse();
            spouse.LastName = debtorFamilyModel.Lastname;
            spouse.FirstName = debtorFamilyModel.Firstname;
            spouse.MiddleName = debtorFamilyModel.Middlename;

            spouse.PreviousFio = MapToSpousePreviousFioList(debtorFamilyModel.PreviousData);

            if (debtorFamilyModel.Certificates.ContainsKey(CertificateType.Marriage))
            {
                CertificateInfo cert = debtorFamilyModel.Certificates[CertificateType.Marriage];
                spouse.MarriageCert = new CertificateInfo(CertificateType.Marriage);
                spouse.MarriageCert.Serial = cert.Serial;
                spouse.MarriageCert.Number = cert.Number;
                spouse.MarriageCert.GivenBy = cert.GivenBy;
                spouse.MarriageCert.Date = cert.Date;
                spouse.MarriageCert.Name = cert.Name;
                spouse.MarriageCert.DocFilePath = cert.DocFilePath;
            }

            if (debtorFamilyModel.Certificates.ContainsKey(CertificateType.Divorce))
            {
                CertificateInfo cert = debtorFamilyModel.Certificates[CertificateType.Divorce];
                spouse.DivorceCert = new CertificateInfo(CertificateType.Divorce);
                spouse.DivorceCert.Serial = cert.Serial;
                spouse.DivorceCert.Number = cert.Number;
                spouse.DivorceCert.GivenBy = cert.GivenBy;
                spouse.DivorceCert.Date = cert.Date;
                spouse.DivorceCert.Name = cert.Name;

                spouse.DivorceCert.DocFilePath = cert.DocFilePath;

            }

            // Only the first contract is mapped; any others are ignored.
            if (debtorFamilyModel.MarriageContracts != null && debtorFamilyModel.MarriageContracts.Count > 0)
            {
                var contract = debtorFamilyModel.MarriageContracts.First();
                spouse.MarriageContract = new MarriageContract();
                spouse.MarriageContract.Name = contract.Name;
                spouse.MarriageContract.Number = contract.Number;
                spouse.MarriageContract.DocFilePath = contract.DocFilePath;
                spouse.MarriageContract.Date = contract.Date;

                spouse.MarriageContract.DocFilePath = contract.DocFilePath;
            }

            spouse.Passport = new SpousePassport();
            spouse.Passport.Series = debtorFamilyModel.Passport.Serial;
            spouse.Passport.Number = debtorFamilyModel.Passport.Number;
            spouse.Passport.Date = ToDateString(debtorFamilyModel.Passport.GivenDate);
            spouse.Passport.Given = debtorFamilyModel.Passport.GivenBy;
            spouse.Passport.Code = debtorFamilyModel.Passport.GivenCode;
            spouse.BirthDate = ToDateString(debtorFamilyModel.Passport.BirthDate);
            spouse.BirthPlace = debtorFamilyModel.Passport.BirthPlace;

            spouse.INN = debtorFamilyModel.INN;
            spouse.SNILS = debtorFamilyModel.SNILS;

            spouse.Address = new SpouseAddress();
            spouse.Address.PostIndex = debtorFamilyModel.PostIndex;
            spouse.Address.Region = debtorFamilyModel.Region;
            spouse.Address.RegionCode = debtorFamilyModel.RegionId;
            spouse.Address.City = debtorFamilyModel.City;
            spouse.Address.AAddress = debtorFamilyModel.AAddress;
            spouse.ID = debtorFamilyModel.Id.ToString();

            if (debtorFamilyModel.Certificates.ContainsKey(CertificateType.DeathSpouse))
            {
                CertificateInfo cert = debtorFamilyModel.Certificates[CertificateType.DeathSpouse];
                spouse.DeathDataEntry = new SpouseDeathDataEntryModel();
                spouse.DeathDataEntry.Series = cert.Serial;
                spouse.DeathDataEntry.Number = cert.Number;
                spouse.DeathDataEntry.Given = cert.GivenBy;
                spouse.DeathDataEntry.DeathDate = cert.Date;
                spouse.DeathDataEntry.Document = cert.Name;
                spouse.DeathDataEntry.DocFilePath = cert.DocFilePath;

            }

            return spouse;
        }


        #region private methods

            #region fill of Spouse

            /// <summary>
            /// Copies names only; the passport of each previous-name entry starts empty.
            /// </summary>
            private IList<PrevPersonData> MapFromSpousePreviousFioList(IEnumerable<SpousePreviousFio> spousePrevFIOList)
            {
                var result = new List<PrevPersonData>();

                foreach (SpousePreviousFio prevFIO in spousePrevFIOList)
                {
                    PrevPersonData data = new PrevPersonData();
                    data.LastName = prevFIO.LastName;
                    data.FirstName = prevFIO.FirstName;
                    data.MiddleName = prevFIO.MiddleName;
                    data.Passport = new PassportInfo();

                    result.Add(data);
                }

                return result;
            }

            #endregion


            #region fill of DebtorFamilyModel

            /// <summary>
            /// The reverse of MapFromSpousePreviousFioList; only the three name parts are copied.
            /// </summary>
            private IList<SpousePreviousFio> MapToSpousePreviousFioList(IEnumerable<PrevPersonData> prevPersonData)
            {
                var result = new List<SpousePreviousFio>();

                foreach (PrevPersonData data in prevPersonData)
                {
                    SpousePreviousFio prevFIO = new SpousePreviousFio();
                    prevFIO.LastName = data.LastName;
                    prevFIO.FirstName = data.FirstName;
                    prevFIO.MiddleName = data.MiddleName;

                    result.Add(prevFIO);
                }

                return result;
            }

            #endregion

        private bool IsSpouseHasDeathCertificate(Spouse spouse)
        {
            if (spouse.DeathDataEntry == null)
                return false;
                
            SpouseDeathDataEntryModel cert = new SpouseDeathDataEntryModel();

            if (cert.DeathDate != spouse.DeathDataEntry.DeathDate)
                return true;

            if (cert.Document != spouse.DeathDataEntry.Document)
                return true;

            if (cert.Series != spouse.DeathDataEntry.Series)
                return true;

            if (cert.Number != spouse.DeathDataEntry.Number)
                return true;

            if (cert.Given != spouse.DeathDataEntry.Given)
                return true;

            return false;
        }

        /// <summary>
        /// Strips every non-digit character, for example mask separators, before the SNILS is
        /// stored.
        /// </summary>
        private string UnMaskSnils(string maskedSnils)
        {
            return maskedSnils == null
                ? maskedSnils
                : Regex.Replace(maskedSnils, @"[^\d]", string.Empty);
        }


        /// <summary>
        /// Returns false for a blank middle name, or when the lowercased, trimmed name ends with
        /// one of the five listed suffixes; it returns true otherwise.
        /// </summary>
        private bool GetGenderByMiddlename(string middlename)
        {
            bool male = false;
            bool female = true;

            if (string.IsNullOrWhiteSpace(middlename))
                return male; //По умолчанию мужской пол.

            string[] feminineSyffixes = { "вна", "чна", "кызы", "гызы", "кзы" };

            string middleNameLowCase = middlename.ToLower().Trim();
            foreach (string suffix in feminineSyffixes)
            {
                if (middleNameLowCase.EndsWith(suffix))
                    return male;
            }

            return female;
        }


        /// <summary>
        /// Returns the stored instance itself, so the caller's edits change the dictionary entry
        /// directly.
        /// </summary>
        private CertificateInfo GetExistCertificateOrNew(Dictionary<CertificateType, CertificateInfo> existCertificates,
                                                        CertificateType typeOfSearchingCert)
        {
            if (existCertificates.ContainsKey(typeOfSearchingCert))
                return existCertificates[typeOfSearchingCert];
            return new CertificateInfo(typeOfSearchingCert);
        }
        
        /// <summary>
        /// A new certificate is added; an existing one is already in the dictionary and was edited
        /// in place.
        /// </summary>
        private void AddCertificateIfNotExist(Dictionary<CertificateType, CertificateInfo> existCertificates, CertificateInfo newCertificate)
        {
            //Existing certificate save to result->DebtorFamilyModel->Certificates so not need to add it
            if (!existCertificates.ContainsKey(newCertificate.CertificateType))
                existCertificates.Add(newCertificate.CertificateType, newCertificate);
        }
        #endregion

        #region List mappers
        
        /// <summary>
        /// Throws when conn is null, or when tr belongs to another connection. For each spouse with
        /// a parsable ID, the stored model is read through DebtorFamilyDAO inside tr. If no row is
        /// found, a new model is created and then given the spouse's ID. If the stored row is not a
        /// spouse, MapFromSpouse throws.
        /// </summary>
        public IList<DebtorFamilyModel> MapFromSpouseList(IEnumerable<Spouse> spouseList, IDbConnection conn, IDbTransaction tr = null)
        {
            if (conn == null)
                throw new ArgumentNullException("Объект подключения к базе данных не инициализирован.");

            if (tr != null && tr.Connection != conn)
                throw new ArgumentException("Объект подключения к базе данных связанный с транзакцией не соответствует переданному объекту подключения к базе данных.");

            var result = new List<DebtorFamilyModel>();
            var debtorFamilyDao = new DebtorFamilyDAO(conn);
            foreach (var spouse in spouseList)
            {
                DebtorFamilyModel oldData = null;

                Guid spouseId;
                if (Guid.TryParse(spouse.ID, out spouseId))
                    oldData = debtorFamilyDao.GetById(new Guid(spouse.ID), tr);

                DebtorFamilyModel debtorFamilyModel = MapFromSpouse(spouse, oldData);
                result.Add(debtorFamilyModel);
            }

            return result;
        }


        /// <summary>
        /// A null input gives an empty list. Relatives other than spouses are skipped rather than
        /// rejected, unlike in MapToSpouse.
        /// </summary>
        public IList<Spouse> MapToSpouseList(IEnumerable<DebtorFamilyModel> debtorFamilyModel)
        {
            if (debtorFamilyModel == null)
                return new List<Spouse>();

            var result = new List<Spouse>();
            foreach (var familyModel in debtorFamilyModel)
            {
                if (familyModel.Relationship != RelationshipType.Spouse)
                    continue;

                Spouse spouse = MapToSpouse(familyModel);
                result.Add(spouse);
            }

            return result;
        }

        #endregion

        #region DateTime converters

        /// <summary>
        /// Parses with the invariant culture, so "05.03.2010" becomes 5 March 2010 while
        /// "2010-03-05" gives null instead of throwing.
        /// </summary>
        private DateTime? GetDateFromString(string dateStr, string format = "dd.MM.yyyy")
        {
            if (string.IsNullOrWhiteSpace(dateStr))
                return null;

            DateTime result = new DateTime();

            if (DateTime.TryParseExact(dateStr, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
                return result;
            return null;
        }

        /// <summary>
        /// The inverse of GetDateFromString for the default format: null gives an empty string, not
        /// null.
        /// </summary>
        private string ToDateString(DateTime? date, string format = "dd.MM.yyyy")
        {
            if (date == null)
                return string.Empty;
            return date.Value.ToString(format);
        }
        #endregion
    }
}
