/*
 * Builds spouse records for a debtor from the debtor model held in _debtorCache, turning raw
 * spouse fields into SpouseInfo objects with declined names, parsed dates, passport, address,
 * marriage certificate and contract data. GetDebtorSpouses calls GetDebtorById when the id is not
 * yet cached, then maps each spouse, sending date strings through GetDateFromStr and earlier names
 * through GetPrevFIOFormulation. When some marriage has a date but no divorce, the result is
 * sorted newest marriage first and the first undivorced entry is marked current.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;

using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.Address;
using System.Globalization;

namespace GARTARO.PacketRequest.Data
{
    public class DebtorSpousePacketRequestDAO : PacketRequestDAO, Interfaces.ISpouseDAO<SpouseInfo>
    {
        public DebtorSpousePacketRequestDAO(IDbConnection conn) : base(conn)
        {}


        /// <summary>
        /// Accepts only the exact day.month.four-digit-year shape under the ru-RU culture, so
        /// "05.03.2010" gives 5 March 2010, while an empty string or a shape like "5.3.2010" gives
        /// null rather than a default date.
        /// </summary>
        private DateTime? GetDateFromStr(string str)
        {
            DateTime date = DateTime.MinValue;
            if (!string.IsNullOrEmpty(str)
                && DateTime.TryParseExact(str, "dd.MM.yyyy"
                                        , new CultureInfo("ru-RU")
                                        , DateTimeStyles.None
                                        , out date))
            {
                return date;
            }
            return null;
        }
        public IEnumerable<SpouseInfo> GetDebtorSpouses(Guid id)
        {
            // The lookup below expects GetDebtorById to have added the entry for this id.
            if (!_debtorCache.ContainsKey(id))
                GetDebtorById(id);
            var dInfo = _debtorCache[id];
            if (dInfo.PhysicalModel.spouses.Count == 0)
                return Enumerable.Empty<SpouseInfo>();
            // Only person debtors get spouse records; any other debtor yields an empty sequence
            // even when spouses are listed.
            if (dInfo.IsPerson)
            {
                // The projection is lazy, so every enumeration builds fresh SpouseInfo objects;
                // that is why IsCurrent is set on the materialized array below and that array is
                // what gets returned.
                var spouses = dInfo.PhysicalModel.spouses.Select(spouse => {
                    // Name parts go in last, first, middle order, each trimmed and skipped when
                    // blank, so last "X", first "Y" and a blank middle give "X Y".
                    var fullName = spouse.LastName.Trim();
                    if (!string.IsNullOrWhiteSpace(spouse.FirstName))
                        fullName += $" {spouse.FirstName.Trim()}";
                    if (!string.IsNullOrWhiteSpace(spouse.MiddleName))
                        fullName += $" {spouse.MiddleName.Trim()}";
                    // The debtor's Sex is passed as womanIfNull for declension, while the spouse's
                    // Sex is set to its inverse.
                    return new SpouseInfo
                    {
                        PersonId = spouse.ID,
                        FullNames = _decliner.GetDeclension(fullName, declined: true
                                                                    , shortEn: false
                                                                    , womanIfNull: dInfo.Sex),
                        ShortNames = _decliner.GetDeclension(fullName, declined: true
                                                                     , shortEn: true
                                                                     , womanIfNull: dInfo.Sex),
                        SNILS = spouse.SNILS,
                        INN = spouse.INN,
                        Sex = !dInfo.Sex,
                        Passport = new PassportInfo
                        {
                            Serial = spouse.Passport.Series,
                            Number = spouse.Passport.Number,
                            GivenBy = spouse.Passport.Given,
                            GivenCode = spouse.Passport.Code,
                            GivenDate = GetDateFromStr(spouse.Passport.Date),
                            BirthDate = GetDateFromStr(spouse.BirthDate),
                            BirthPlace = spouse.BirthPlace
                        },
                        Address = new AddressModel()
                        {
                            полныйАдрес = spouse.Address?.FullAddress,
                            субъект     = new AddressField() { id = spouse.Address?.RegionCode.ToString() }
                        },
                        Certificate = new CertificateModel() {
                            MarriageDate  = GetDateFromStr(spouse.Marriage.DateOfMarriage),
                            DivorceDate   = GetDateFromStr(spouse.Marriage.DateOfDivorce),
                            Serial        = spouse.CertificateSerial,
                            Number        = spouse.CertificateNumber,
                            GivenBy       = spouse.CertificateIssued
                        },
                        Contract = new ContractModel() {
                            ContractDate  = GetDateFromStr(spouse.Marriage.ContractDate),
                            Name          = spouse.Marriage.ContractName,
                            Number        = spouse.Marriage.ContractNumber
                        },
                        PrevFioFormulation      = GetPrevFIOFormulation(spouse),
                        ShortPrevFioFormulation = GetPrevFIOFormulation(spouse, true)
                    };
                });
                // Without an open marriage, spouses come back in source order and none is marked
                // current.
                if (spouses.Any(t => t.Certificate.MarriageDate.HasValue && !t.Certificate.DivorceDate.HasValue))
                {
                    // Descending order on a nullable date puts entries with no marriage date last,
                    // so a marriage from 2012 comes before one from 2005.
                    var spouseClone = spouses.OrderByDescending(t => t.Certificate.MarriageDate).ToArray();
                    // First cannot fail here, since the guard above proves an undivorced entry
                    // exists, and dated open marriages sort ahead of undated ones.
                    var lastActual = spouseClone.First(t => !t.Certificate.DivorceDate.HasValue);
                    lastActual.IsCurrent = true;
                    return spouseClone;
                }
                return spouses;
            }
            return Enumerable.Empty<SpouseInfo>();
        }
        string GetPrevFIOFormulation(Spouse spouse, bool isShort = false)
        {
            // If any earlier name differs in first or middle name, whole names are listed;
            // otherwise only surnames.
            bool hasCompletePreviousFio = spouse.PreviousFio.Any(t =>
                                          t.FirstName != spouse.FirstName
                                       || t.MiddleName != spouse.MiddleName);

            // Earlier names identical to the current one in all three parts are dropped.
            IEnumerable<SpousePreviousFio> prevFio = spouse.PreviousFio.Where(t =>
                                                     t.LastName != spouse.LastName
                                                  || t.FirstName != spouse.FirstName
                                                  || t.MiddleName != spouse.MiddleName);
            IEnumerable<string> fio = null;
            if (hasCompletePreviousFio)
                fio = prevFio.Select(t =>
                {
                    var items = new List<string>();
                    if (!string.IsNullOrEmpty(t.LastName))
                        items.Add(t.LastName);
                    if (!string.IsNullOrEmpty(t.FirstName))
                        items.Add(t.FirstName);
                    if (!string.IsNullOrEmpty(t.MiddleName))
                        items.Add(t.MiddleName);
                    return string.Join(" ", items);
                });
            else
                fio = prevFio.Select(t => t.LastName);
            // Repeats collapse, so two records with surname "X" list it once; with nothing left
            // the result is empty.
            var fios = fio.Distinct().ToArray();
            if (fios.Length == 0)
                return string.Empty;
            // The short form is only the comma-joined list, without the wording prefix.
            if (isShort)
                return string.Join(", ", fios);
            // Wording is chosen by count and kind, so one surname "X" gives "ранее присвоенное
            // фамилия - X".
            var gr = fios.Length > 1 ? "присвоенные" : "присвоенное";
            var mn = "ФИО";
            if (!hasCompletePreviousFio)
                mn = fios.Length > 1 ? "фамилии" : "фамилия";
            var format = $"ранее {gr} {mn}";
            return $"{format} - {string.Join(", ", fios)}";
        }
    }
}
