/*
 * Converts spouse records between the Spouse form model and DebtorFamilyModel, in both directions.
 * ApplySpouse copies a Spouse onto a clone of an existing family record, or of a new record tied
 * to the constructor's debtor id, adding, updating or removing certificates by type. ToSpouse
 * builds the reverse view. ConvertSpouses first loads each existing record by the spouse's ID
 * through DebtorFamilyRepository on the caller's connection and transaction, then applies the
 * spouse to it. ToSpouses converts only the spouse entries of a family list. Dates travel as
 * dd.MM.yyyy strings on the Spouse side and as nullable DateTime on the model side.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.DebtorFamily.Spouse;
using System.Data;
using System.Text.RegularExpressions;
using System.Globalization;
using log4net;

namespace Reporting2
{
    public class SpouseMapper
    {
        /// <summary>
        /// Debtor this mapper works for; ApplySpouse uses it only when it creates a new record.
        /// </summary>
        private Guid debtorId;
        private ILog log = LogManager.GetLogger(typeof(SpouseMapper));
        
        public SpouseMapper(Guid debtorId)
        {
            this.debtorId = debtorId;
        }
        
        /// <summary>
        /// Returns a filled clone of spouseTarget, or of a freshly created record. spouseTarget
        /// must be a spouse. When the Spouse carries a valid ID, spouseTarget must also have that
        /// Id.
        /// </summary>
        public DebtorFamilyModel ApplySpouse(Spouse spouse, DebtorFamilyModel spouseTarget = null)
        {
            if (spouseTarget != null && spouseTarget.Relationship != RelationshipType.Spouse)
            {
                throw new ArgumentException("Родственник должен быть супругом");
            }
            
            Guid? spouseId = null;
            // A malformed ID is logged and then treated as absent, so the mismatch check is
            // skipped and the record keeps its own or new Id.
            if (!string.IsNullOrEmpty(spouse.ID))
            {
                try
                {
                    spouseId = new Guid(spouse.ID);
                }
                catch (FormatException ex)
                {
                    this.log.Error("Попытка сконвертировать в GUID ", ex);
                }
            }
            // Editing a record whose Id differs from the form's ID throws here instead of
            // overwriting a different relative.
            if (spouseId.HasValue && spouseTarget != null && spouseId.Value != spouseTarget.Id)
            {
                throw new ArgumentException("Неверно подобран родственник. Невозможно конвертировать данные");
            }
            
            // Only a new record gets Sex from IsMale on the middle name; an existing record keeps
            // its stored Sex.
            if (spouseTarget == null)
            {
                //Это создание нового родсвенника
                spouseTarget = new DebtorFamilyModel()
                {
                    Id = Guid.NewGuid(),
                    DebtorId = this.debtorId
                };
                spouseTarget.Sex = this.IsMale(spouse.MiddleName);
            }
            
            DebtorFamilyModel res = spouseTarget.Clone();
            
            //Может быть случай, когда добавление нового родственника вызвало экран редактирования.
            //И в нём создался новый супруг с постоянным ID, созданным здесь до этого
            if (spouseId.HasValue)
            {
                res.Id = spouseId.Value;
            }
            
            res.Lastname = spouse.LastName;
            res.Firstname = spouse.FirstName;
            res.Middlename = spouse.MiddleName;
            res.INN = spouse.INN;
            res.SNILS = this.CleanSnils(spouse.SNILS);
            
            // When the spouse has no address, or no passport below, the values already in the
            // clone stay unchanged.
            if (spouse.Address != null)
            {
                res.PostIndex = spouse.Address.PostIndex;
                res.Region = spouse.Address.Region;
                res.RegionId = spouse.Address.RegionCode;
                res.City = spouse.Address.City;
                res.AAddress = spouse.Address.AAddress;
            }
            
            if (spouse.Passport != null)
            {
                res.Passport.Serial = spouse.Passport.Series;
                res.Passport.Number = spouse.Passport.Number;
                res.Passport.GivenBy = spouse.Passport.Given;
                res.Passport.GivenCode = spouse.Passport.Code;
                // Birth date and place sit on the Spouse itself but are copied only when Passport
                // is present. A date not in exact dd.MM.yyyy form becomes null.
                res.Passport.BirthDate = this.ParseDate(spouse.BirthDate, "dd.MM.yyyy");
                res.Passport.BirthPlace = spouse.BirthPlace;
                res.Passport.GivenDate = this.ParseDate(spouse.Passport.Date, "dd.MM.yyyy");
            }
            
            if (spouse.MarriageCert != null)
            {
                //Добавить или отредактировать свидетельства о браке
                CertificateInfo si = this.GetOrCreateCertificate(res.Certificates, CertificateType.MarriageCertificate);
                si.Serial = spouse.MarriageCert.Serial;
                si.Number = spouse.MarriageCert.Number;
                si.Name = spouse.MarriageCert.Name;
                si.Date = spouse.MarriageCert.Date;
                si.GivenBy = spouse.MarriageCert.GivenBy;
                si.DocFilePath = spouse.MarriageCert.DocFilePath;
				
				// AddCertificate stores only a certificate that is new to the record; an existing
				// one was already edited in place through GetOrCreateCertificate.
				this.AddCertificate(res.Certificates, si);
            }
            else
            {
                // A certificate missing from the form removes that type from the record, so the
                // form alone decides which marriage, divorce and death certificates remain.
                if (res.Certificates.ContainsKey(CertificateType.MarriageCertificate))
                {
                    res.Certificates.Remove(CertificateType.MarriageCertificate);
                }
            }
            
            if (spouse.DivorceCert != null)
            {
                //Добавить или отредактировать свидетельство о расторжении брака
                CertificateInfo si = this.GetOrCreateCertificate(res.Certificates, CertificateType.DivorceCertificate);
                si.Serial = spouse.DivorceCert.Serial;
                si.Number = spouse.DivorceCert.Number;
                si.Name = spouse.DivorceCert.Name;
                si.Date = spouse.DivorceCert.Date;
                si.GivenBy = spouse.DivorceCert.GivenBy;
                si.DocFilePath = spouse.DivorceCert.DocFilePath;
				
				this.AddCertificate(res.Certificates, si);
            }
            else
            {
                if (res.Certificates.ContainsKey(CertificateType.DivorceCertificate))
                {
                    res.Certificates.Remove(CertificateType.DivorceCertificate);
                }
            }
            
            //Создание брачного контракта супругу.
            //Используется только первый контракт
            if (spouse.MarriageContract != null)
            {
                // The record's contract list is always rebuilt: one entry when the form has a
                // contract, an empty list when it has none.
                MarriageContract n = new MarriageContract();
                n.Name = spouse.MarriageContract.Name;
                n.Number = spouse.MarriageContract.Number;
                n.Date = spouse.MarriageContract.Date;
                n.DocFilePath = spouse.MarriageContract.DocFilePath;
                List<MarriageContract> marriageContractList = new List<MarriageContract>();
                marriageContractList.Add(n);
                res.MarriageContracts = marriageContractList;
            }
            else
            {
                res.MarriageContracts = new List<MarriageContract>();
            }
            
            //При редактировании ФИО->Справка о перемене фамилии. 
            res.PreviousData = this.ToPreviousData(spouse.PreviousFio);
            
            if (spouse.DeathDataEntry != null)
            {
                //Добавить или отредактировать свидетельство о смерти
                CertificateInfo si = this.GetOrCreateCertificate(res.Certificates, CertificateType.DeathCertificate);
                si.Date = spouse.DeathDataEntry.DeathDate;
                si.Name = spouse.DeathDataEntry.Document;
                si.Serial = spouse.DeathDataEntry.Series;
                si.Number = spouse.DeathDataEntry.Number;
                si.GivenBy = spouse.DeathDataEntry.Given;
                si.DocFilePath = spouse.DeathDataEntry.DocFilePath;
				
				this.AddCertificate(res.Certificates, si);
            }
            else
            {
                if (res.Certificates.ContainsKey(CertificateType.DeathCertificate))
                {
                    res.Certificates.Remove(CertificateType.DeathCertificate);
                }
            }
            
            //«Степень родства» всегда присваивается как «Супруг» (еще есть вариант «Несовершеннолетний ребенок»)
            res.Relationship = RelationshipType.Spouse;
            
            return res;
        }
        
        /// <summary>
        /// Builds the form view of a spouse record and throws for any other relationship.
        /// Certificates and the first marriage contract are copied into new objects. Passport dates
        /// become dd.MM.yyyy text, or empty when unset.
        /// </summary>
        public Spouse ToSpouse(DebtorFamilyModel model)
        {
            if (model.Relationship != RelationshipType.Spouse)
            {
                throw new ArgumentException("Родственник должен быть супругом");
            }
            
            Spouse res = new Spouse();
            
            res.LastName = model.Lastname;
            res.FirstName = model.Firstname;
            res.MiddleName = model.Middlename;
            
            res.PreviousFio = this.ToPreviousFio(model.PreviousData);
            if (model.Certificates.ContainsKey(CertificateType.MarriageCertificate))
            {
                CertificateInfo si = model.Certificates[CertificateType.MarriageCertificate];
                res.MarriageCert = new CertificateInfo(CertificateType.MarriageCertificate);
                res.MarriageCert.Serial = si.Serial;
                res.MarriageCert.Number = si.Number;
                res.MarriageCert.GivenBy = si.GivenBy;
                res.MarriageCert.Date = si.Date;
                res.MarriageCert.Name = si.Name;
                res.MarriageCert.DocFilePath = si.DocFilePath;
            }
            
            if (model.Certificates.ContainsKey(CertificateType.DivorceCertificate))
            {
                CertificateInfo si = model.Certificates[CertificateType.DivorceCertificate];
                res.DivorceCert = new CertificateInfo(CertificateType.DivorceCertificate);
                res.DivorceCert.Serial = si.Serial;
                res.DivorceCert.Number = si.Number;
                res.DivorceCert.GivenBy = si.GivenBy;
                res.DivorceCert.Date = si.Date;
                res.DivorceCert.Name = si.Name;
                res.DivorceCert.DocFilePath = si.DocFilePath;
            }
            
            if (model.MarriageContracts != null && model.MarriageContracts.Count > 0)
            {
                // Only the first contract is mapped, which matches ApplySpouse storing at most
                // one.
                MarriageContract co = model.MarriageContracts.First();
                res.MarriageContract = new MarriageContract();
                res.MarriageContract.Name = co.Name;
                res.MarriageContract.Number = co.Number;
                res.MarriageContract.DocFilePath = co.DocFilePath;
                res.MarriageContract.Date = co.Date;
                res.MarriageContract.DocFilePath = co.DocFilePath;
            }
            
            //Разные объекты и свойства для паспортных данных
            res.Passport = new SpousePassport();
            // model.Passport and model.Certificates are read without null checks, so a spouse
            // record must carry both.
            res.Passport.Series = model.Passport.Serial;
            res.Passport.Number = model.Passport.Number;
            res.Passport.Date = this.FormatDate(model.Passport.GivenDate, "dd.MM.yyyy");
            res.Passport.Given = model.Passport.GivenBy;
            res.Passport.Code = model.Passport.GivenCode;
            res.BirthDate = this.FormatDate(model.Passport.BirthDate, "dd.MM.yyyy");
            res.BirthPlace = model.Passport.BirthPlace;
            res.INN = model.INN;
            res.SNILS = model.SNILS;
            res.Address = new SpouseAddress();
            res.Address.PostIndex = model.PostIndex;
            res.Address.Region = model.Region;
            res.Address.RegionCode = model.RegionId;
            res.Address.City = model.City;
            res.Address.AAddress = model.AAddress;
            
            // The Id goes out as text so that a later ApplySpouse or ConvertSpouses can match the
            // form back to this stored record.
            res.ID = model.Id.ToString();
            
            if (model.Certificates.ContainsKey(CertificateType.DeathCertificate))
            {
                CertificateInfo si = model.Certificates[CertificateType.DeathCertificate];
                res.DeathDataEntry = new SpouseDeathDataEntryModel();
                res.DeathDataEntry.Series = si.Serial;
                res.DeathDataEntry.Number = si.Number;
                res.DeathDataEntry.Given = si.GivenBy;
                res.DeathDataEntry.DeathDate = si.Date;
                res.DeathDataEntry.Document = si.Name;
                res.DeathDataEntry.DocFilePath = si.DocFilePath;
            }
            
            return res;
        }
        
        /// <summary>
        /// Maps previous names one to one, copying only the three name parts, with a new empty
        /// PassportInfo on each entry. fios must not be null, because foreach over null throws.
        /// </summary>
        private IList<PrevPersonData> ToPreviousData(IEnumerable<SpousePreviousFio> fios)
        {
            List<PrevPersonData> res = new List<PrevPersonData>();
            
            foreach (SpousePreviousFio fio in fios)
            {
                PrevPersonData data = new PrevPersonData();
                data.LastName = fio.LastName;
                data.FirstName = fio.FirstName;
                data.MiddleName = fio.MiddleName;
                data.Passport = new PassportInfo();
                
                res.Add(data);
            }
            
            return res;
        }
        
        private IList<SpousePreviousFio> ToPreviousFio(IEnumerable<PrevPersonData> fios)
        {
            List<SpousePreviousFio> res = new List<SpousePreviousFio>();
            
            foreach (PrevPersonData fio in fios)
            {
                SpousePreviousFio spouseFio = new SpousePreviousFio();
                spouseFio.LastName = fio.LastName;
                spouseFio.FirstName = fio.FirstName;
                spouseFio.MiddleName = fio.MiddleName;
                
                res.Add(spouseFio);
            }
            
            return res;
        }
        
        /// <summary>
        /// Keeps digits only; for example "123-456-789 01" becomes "12345678901". Null is returned
        /// unchanged.
        /// </summary>
        private string CleanSnils(string snils)
        {
            if (snils == null)
            {
                return snils;
            }
            
            return Regex.Replace(snils, "[^\\d]", string.Empty);
        }
        
        /// <summary>
        /// Returns false when the middle name is blank, or when it ends with one of the listed
        /// endings after lowercasing and trimming; otherwise returns true. For example, " Петровна"
        /// ends with "вна" and gives false, while "Петрович" gives true.
        /// </summary>
        private bool IsMale(string middleName)
        {
            bool female = false;
            bool male = true;
            if (string.IsNullOrWhiteSpace(middleName))
            {
                return female;
            }
            
            string[] femaleEndings = new string[]{"вна", "чна", "ична", "евна", "овна"};
            
            string normalized = middleName.ToLower().Trim();
            foreach (string str in femaleEndings)
            {
                if (normalized.EndsWith(str))
                {
                    return female;
                }
            }
            
            return male;
        }
        
        /// <summary>
        /// Returns either the record's own instance, to be edited in place, or a new one not yet in
        /// the dictionary. A new one is stored only after it is passed to AddCertificate.
        /// </summary>
        private CertificateInfo GetOrCreateCertificate(Dictionary<CertificateType, CertificateInfo> c, CertificateType type)
        {
            if (c.ContainsKey(type))
            {
                return c[type];
            }
            
            return new CertificateInfo(type);
        }
        
        private void AddCertificate(Dictionary<CertificateType, CertificateInfo> c, CertificateInfo si)
        {
            if (!c.ContainsKey(si.CertificateType))
            {
                c.Add(si.CertificateType, si);
            }
        }
        
        /// <summary>
        /// Checks that a given transaction belongs to connection. Then, for each spouse whose ID
        /// parses as a GUID, loads the stored record within that transaction. Whatever GetById
        /// returns goes to ApplySpouse, where null means a new record is created. Nothing is
        /// written back, and results keep the input order.
        /// </summary>
        public IList<DebtorFamilyModel> ConvertSpouses(IEnumerable<Spouse> p, IDbConnection connection, IDbTransaction transaction = null)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
            if (transaction != null && transaction.Connection != connection)
            {
                throw new ArgumentException("Транзакция выполняется по другому соединению");
            }
            
            List<DebtorFamilyModel> res = new List<DebtorFamilyModel>();
            
            DebtorFamilyRepository repository = new DebtorFamilyRepository(connection);
            
            foreach (Spouse spouse in p)
            {
                DebtorFamilyModel model = null;
                Guid m;
                // TryParse guards the new Guid call, which would throw FormatException on a
                // malformed ID.
                if (Guid.TryParse(spouse.ID, out m))
                {
                    model = repository.GetById(new Guid(spouse.ID), transaction);
                }
                
                DebtorFamilyModel n = this.ApplySpouse(spouse, model);
                res.Add(n);
            }
            
            return res;
        }
        
        /// <summary>
        /// Null gives an empty list. Non-spouse members are skipped, so ToSpouse's relationship
        /// check never throws here.
        /// </summary>
        public IList<Spouse> ToSpouses(IEnumerable<DebtorFamilyModel> familyMembers)
        {
            if (familyMembers == null)
            {
                return new List<Spouse>();
            }
            
            List<Spouse> res = new List<Spouse>();
            
            foreach (DebtorFamilyModel model in familyMembers)
            {
                if (model.Relationship == RelationshipType.Spouse)
                {
                    Spouse n = this.ToSpouse(model);
                    res.Add(n);
                }
            }
            
            return res;
        }
        
        /// <summary>
        /// Parses exactly with the invariant culture: "07.03.2021" gives 7 March 2021, while
        /// "7.3.2021" or blank input gives null rather than throwing.
        /// </summary>
        private DateTime? ParseDate(string date, string format = "dd.MM.yyyy")
        {
            if (string.IsNullOrWhiteSpace(date))
            {
                return default (DateTime?);
            }
            
            DateTime res;
            if (DateTime.TryParseExact(date, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out res))
            {
                return new DateTime?(res);
            }
            
            return default (DateTime?);
        }
        
        /// <summary>
        /// Null gives an empty string, which ParseDate turns back into null, so an unset date
        /// survives a round trip.
        /// </summary>
        private string FormatDate(DateTime? date, string format = "dd.MM.yyyy")
        {
            if (!date.HasValue)
            {
                return string.Empty;
            }
            
            return date.Value.ToString(format);
        }
    }
}
