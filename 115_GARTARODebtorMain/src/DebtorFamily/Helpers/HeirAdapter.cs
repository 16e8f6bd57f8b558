/*
 * Converts between DebtorFamilyModel records and DebtorHeir objects, whose ids travel as text and
 * whose dates are "dd.MM.yyyy" strings. MapToHeir flattens a record into a new heir with nested
 * address, passport and certificate objects, filling missing passport texts with empty strings;
 * MapToHeirsList does this for every record in a sequence without filtering. MapFromHeir validates
 * the text id, then builds on a clone of a previous heir record or of a fresh UnknownHeir record,
 * rebuilds the passport and adds, updates or removes the Legacy certificate. FromDateString and
 * ToDateString make the date round trip with the same pattern.
 */
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Heirs;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace GARTARO.Debtor.Main.DebtorFamily.Helpers
{
    /// <summary>
    ///     Адаптер для HeirMapper
    /// </summary>
    public class HeirAdapter
    {
        /// <summary>
        /// Used as DebtorId only for records seeded when MapFromHeir gets no previous record;
        /// MapFromHeir does not overwrite DebtorId on a supplied one.
        /// </summary>
        private Guid _debtorId;

        /// <summary>
        ///     Сгенерировать адаптер
        /// </summary>
        /// <param name="debtorId">интификатор должника</param>
        public HeirAdapter(Guid debtorId)
        {
            _debtorId = debtorId;
        }

        /// <summary>
        ///     Перенести данные из DebtorFamilyModel в DebtorHeir
        /// </summary>
        /// <param name="debtorFamilyModel">данные</param>
        /// <returns></returns>
        public DebtorHeir MapToHeir(DebtorFamilyModel debtorFamilyModel)
        {
            var debtorHeir = new DebtorHeir();
            // The Guid id is sent as text, the form MapFromHeir parses back.
            debtorHeir.Id = debtorFamilyModel.Id.ToString();
            debtorHeir.LastName = debtorFamilyModel.Lastname;
            debtorHeir.FirstName = debtorFamilyModel.Firstname;
            debtorHeir.MiddleName = debtorFamilyModel.Middlename;
            debtorHeir.IsMale = debtorFamilyModel.Sex;
            // Birth date and place come from the passport; a missing passport or date gives empty
            // text, and 5 March 2010 becomes "05.03.2010".
            debtorHeir.BirthDate = ToDateString(debtorFamilyModel?.Passport?.BirthDate, "dd.MM.yyyy") ?? string.Empty;
            debtorHeir.BirthPlace = debtorFamilyModel?.Passport?.BirthPlace ?? string.Empty;
            debtorHeir.Address = new HeirAddress();
            debtorHeir.Address.PostIndex = debtorFamilyModel.PostIndex;
            debtorHeir.Address.Region = debtorFamilyModel.Region;
            // RegionId is passed as the number itself, not converted to text as DependentAdapter
            // does.
            debtorHeir.Address.RegionCode = debtorFamilyModel.RegionId;
            debtorHeir.Address.City = debtorFamilyModel.City;
            debtorHeir.Address.AAddress = debtorFamilyModel.AAddress;
            debtorHeir.Passport = new HeirPassport();
            debtorHeir.Passport.Serial = debtorFamilyModel.Passport?.Serial ?? string.Empty;
            debtorHeir.Passport.Number = debtorFamilyModel.Passport?.Number ?? string.Empty;
            debtorHeir.Passport.GivenBy = debtorFamilyModel.Passport?.GivenBy ?? string.Empty;
            debtorHeir.Passport.GivenCode = debtorFamilyModel.Passport?.GivenCode ?? string.Empty;
            debtorHeir.Passport.GivenDate = ToDateString(debtorFamilyModel.Passport?.GivenDate, "dd.MM.yyyy") ?? string.Empty;
            // The certificate object always exists; only a Legacy entry fills its series, number
            // and date, so other certificate types are never sent.
            debtorHeir.Certificate = new HeirCert();
            if (debtorFamilyModel.Certificates != null && debtorFamilyModel.Certificates.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.Legacy))
            {
                var cert = debtorFamilyModel.Certificates[OBVEVO.Domain.PassportDocument.CertificateType.Legacy];
                debtorHeir.Certificate.Series = cert.Serial;
                debtorHeir.Certificate.Num = cert.Number;
                debtorHeir.Certificate.GivenDate = ToDateString(cert.Date, "dd.MM.yyyy") ?? string.Empty;
            }
            debtorHeir.Inn = debtorFamilyModel.INN;
            debtorHeir.Snils = debtorFamilyModel.SNILS;
            return debtorHeir;
        }

        /// <summary>
        ///     Перенести данные из DebtorHeir в DebtorFamilyModel
        /// </summary>
        /// <param name="heir">данные</param>
        /// <param name="old">Предыдущие данные</param>
        /// <returns></returns>
        public DebtorFamilyModel MapFromHeir(DebtorHeir heir, DebtorFamilyModel old = null)
        {
            /*
                Идентификаторы наследников мы получаем от внешней системы в формате string
                - если указанный в heir.Id не парсится как Guid, то указанные данные нам не подходят, требуем переделать
                - если старая запись указана и Guid.Parse(heir.Id) не совпадает с её Id, то не удасться соответствия данных с записью, бросаем ошибку
             */
            if (heir == null) throw new ArgumentNullException("Объект наследника не инициализирован.");
            // The id must be non-empty text that parses as a Guid, otherwise no record can be
            // matched and the call fails with ArgumentException.
            if (string.IsNullOrEmpty(heir.Id)) throw new ArgumentException("Идентификатор наследника не инициализирован.");
            var id = Guid.Empty;
            if (!Guid.TryParse(heir.Id, out id)) throw new ArgumentException("Идентификатор наследника не инициализирован.");
            // A previous record must be flagged IsHeir and carry the same id; without one, a
            // record is seeded with this adapter's debtor id and the UnknownHeir relationship.
            if (old != null)
            {
                if (!old.IsHeir) throw new ArgumentException("Переданный объект не содержит данные наследника.");
                if (id != old.Id) throw new ArgumentException("Идентификатор записи с предыдущими данными о наследнике не соответствует идентификатору переданного наследника.");
                if (!old.IsHeir) throw new ArgumentException("Объект с предыдущими данными не содержит информации о наследнике.");
            }
            else
            {
                old = new DebtorFamilyModel { Id = Guid.NewGuid(), DebtorId = _debtorId, IsHeir = true, Relationship = RelationshipType.UnknownHeir };
            }
            // Fields not assigned below, including DebtorId and Relationship, keep the values the
            // clone carries over.
            var debtorFamilyModel = old.Clone();
            debtorFamilyModel.Id = id;
            debtorFamilyModel.Lastname = heir.LastName;
            debtorFamilyModel.Firstname = heir.FirstName;
            debtorFamilyModel.Middlename = heir.MiddleName;
            debtorFamilyModel.Sex = heir.IsMale;
            // The passport is rebuilt from scratch, so passport fields the heir does not supply
            // are not kept from the previous record.
            debtorFamilyModel.Passport = new OBVEVO.Domain.PassportDocument.PassportInfo();
            debtorFamilyModel.Passport.BirthDate = FromDateString(heir.BirthDate, "dd.MM.yyyy");
            debtorFamilyModel.Passport.BirthPlace = heir.BirthPlace;
            // A missing heir address leaves the previous address fields as they were rather than
            // clearing them.
            if (heir.Address != null)
            {
                debtorFamilyModel.PostIndex = heir.Address.PostIndex;
                debtorFamilyModel.Region = heir.Address.Region;
                debtorFamilyModel.RegionId = heir.Address.RegionCode;
                debtorFamilyModel.City = heir.Address.City;
                debtorFamilyModel.AAddress = heir.Address.AAddress;
            }
            if (heir.Passport != null)
            {
                debtorFamilyModel.Passport.Serial = heir.Passport.Serial;
                debtorFamilyModel.Passport.Number = heir.Passport.Number;
                debtorFamilyModel.Passport.GivenBy = heir.Passport.GivenBy;
                debtorFamilyModel.Passport.GivenCode = heir.Passport.GivenCode;
                debtorFamilyModel.Passport.GivenDate = FromDateString(heir.Passport.GivenDate, "dd.MM.yyyy");
            }
            if (heir.Certificate != null)
            {
                var cert = heir.Certificate;
                // A Legacy certificate is written when any of series, number or date is non-empty;
                // the date goes through FromDateString, so unparseable text stores null.
                if (!string.IsNullOrEmpty(cert.Series) || !string.IsNullOrEmpty(cert.Num) || !string.IsNullOrEmpty(cert.GivenDate))
                {
                    OBVEVO.Domain.PassportDocument.CertificateInfo docCert = null;
                    debtorFamilyModel.Certificates.TryGetValue(OBVEVO.Domain.PassportDocument.CertificateType.Legacy, out docCert);
                    // An existing Legacy entry is updated in place; otherwise a new one is created
                    // and added.
                    if (docCert == null)
                    {
                        docCert = new OBVEVO.Domain.PassportDocument.CertificateInfo(OBVEVO.Domain.PassportDocument.CertificateType.Legacy);
                        debtorFamilyModel.Certificates.Add(OBVEVO.Domain.PassportDocument.CertificateType.Legacy, docCert);
                    }
                    docCert.Serial = cert.Series;
                    docCert.Number = cert.Num;
                    docCert.Date = FromDateString(cert.GivenDate, "dd.MM.yyyy");
                }
                else
                {
                    // All three parts empty counts as no certificate, so a stored Legacy entry is
                    // removed, just as when the heir has no certificate at all.
                    if (debtorFamilyModel.Certificates != null)
                    {
                        if (debtorFamilyModel.Certificates.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.Legacy))
                        {
                            debtorFamilyModel.Certificates.Remove(OBVEVO.Domain.PassportDocument.CertificateType.Legacy);
                        }
                    }
                }
            }
            else
            {
                if (debtorFamilyModel.Certificates != null)
                {
                    if (debtorFamilyModel.Certificates.ContainsKey(OBVEVO.Domain.PassportDocument.CertificateType.Legacy))
                    {
                        debtorFamilyModel.Certificates.Remove(OBVEVO.Domain.PassportDocument.CertificateType.Legacy);
                    }
                }
            }
            debtorFamilyModel.INN = heir.Inn;
            debtorFamilyModel.SNILS = heir.Snils;
            // IsHeir is forced on, and an unset relationship becomes UnknownHeir while any other
            // relationship from the previous record is kept.
            debtorFamilyModel.IsHeir = true;
            if (debtorFamilyModel.Relationship == RelationshipType.None)
                debtorFamilyModel.Relationship = RelationshipType.UnknownHeir;
            return debtorFamilyModel;
        }

        /// <summary>
        ///     Перенести данные из списка DebtorFamilyModel в список DebtorHeir
        /// </summary>
        /// <param name="debtorFamilyModelList">данные</param>
        /// <returns></returns>
        public IList<DebtorHeir> MapToHeirsList(IEnumerable<DebtorFamilyModel> debtorFamilyModelList)
        {
            // A null sequence yields an empty list; every record is mapped, with no IsHeir filter.
            if (debtorFamilyModelList == null)
            {
                return new List<DebtorHeir>();
            }

            var heirList = new List<DebtorHeir>();

            foreach (var debtorFamilyModel in debtorFamilyModelList)
            {
                var heir = MapToHeir(debtorFamilyModel);
                heirList.Add(heir);
            }

            return heirList;
        }

        /// <summary>
        /// Exact parse with the invariant culture: "05.03.2010" gives 5 March 2010, while
        /// "2010-03-05", empty or null text gives null.
        /// </summary>
        private DateTime? FromDateString(string dateStr, string format = "dd.MM.yyyy")
        {
            var result = new DateTime();
            if (DateTime.TryParseExact(dateStr, format, CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
            {
                return result;
            }
            return null;
        }

        /// <summary>
        /// Counterpart of FromDateString; a missing date gives empty text, never null.
        /// </summary>
        private string ToDateString(DateTime? date, string format = "dd.MM.yyyy")
        {
            if (date.HasValue)
                return date.Value.ToString(format);
            return string.Empty;
        }
    }
}
