/*
 * Converts spouse domain records into SpouseInfo models for packet requests, and copies one
 * Spouse's data onto another. MapToSpouseInfo does most of the work. It builds the full name,
 * normalises certificate and contract text through StringOrEmpty, and parses passport and birth
 * dates through GetDateFromStr. It then declines the name into full and short forms with the
 * supplied decliner and builds a previous-name phrase through GetPrevFIOFormulation. The genitive
 * death-document text is filled in only after the object exists, because it depends on the
 * DeathInfo default set during construction. Fill stands apart and copies property by property
 * onto an existing instance.
 */
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PassportDocument;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace GARTARO.PacketRequest.Data
{
    internal static class SpousesDBOHelper
    {
        internal static SpouseInfo MapToSpouseInfo(this Spouse spouse, bool sex, NameDeclension.Core.Interfaces.IDecliner<OBVEVO.Domain.Declension.Declension<string>> decliner, SpouseInfo toModel = null)
        {
            if (toModel == null)
                toModel = new SpouseInfo();
            // Joins the trimmed parts with single spaces and skips a blank first or middle name,
            // so last "A ", first " B" and middle null give "A B".
            string spouseFIO = spouse.LastName.Trim();
            if (!string.IsNullOrWhiteSpace(spouse.FirstName))
                spouseFIO += $" {spouse.FirstName.Trim()}";
            if (!string.IsNullOrWhiteSpace(spouse.MiddleName))
                spouseFIO += $" {spouse.MiddleName.Trim()}";

            // Both certificate models are created even when the source certificate is absent, so
            // the result always holds non-null objects whose fields stay default; GetDebtorSpouses
            // looks only at their Date.
            MarriageCertificateModel marriageCertificateModel = new MarriageCertificateModel();
            if (spouse.MarriageCert != null)
            {
                marriageCertificateModel.Date = spouse.MarriageCert.Date;
                marriageCertificateModel.Serial = StringOrEmpty(spouse.MarriageCert.Serial);
                marriageCertificateModel.Number = StringOrEmpty(spouse.MarriageCert.Number);
                marriageCertificateModel.GivenBy = StringOrEmpty(spouse.MarriageCert.GivenBy);
                marriageCertificateModel.DocFileName = StringOrEmpty(spouse.MarriageCert.DocFilePath);
            }
            MarriageCertificateModel divorceCertificateModel = new MarriageCertificateModel();
            if (spouse.DivorceCert != null)
            {
                divorceCertificateModel.Date = spouse.DivorceCert.Date;
                divorceCertificateModel.Serial = StringOrEmpty(spouse.DivorceCert.Serial);
                divorceCertificateModel.Number = StringOrEmpty(spouse.DivorceCert.Number);
                divorceCertificateModel.GivenBy = StringOrEmpty(spouse.DivorceCert.GivenBy);
                divorceCertificateModel.DocFileName = StringOrEmpty(spouse.DivorceCert.DocFilePath);
            }
            // Both name forms pass the negated sex flag to the decliner and differ only in the
            // second argument. Dates become null when blank or malformed. The null-conditional
            // address access turns a missing address into null fields. A missing contract gives a
            // null date with an empty name and number.
            var m = new SpouseInfo
            {
                PersonId = spouse.ID,
                FullNames = decliner.GetDeclension(spouseFIO, false, true, !sex),
                ShortNames = decliner.GetDeclension(spouseFIO, true, true, !sex),
                SNILS = spouse.SNILS,
                INN = spouse.INN,
                Sex = sex,
                Passport = new OBVEVO.Domain.PassportDocument.PassportInfo
                {
                    Serial = spouse.Passport.Series,
                    Number = spouse.Passport.Number,
                    GivenBy = spouse.Passport.Given,
                    GivenCode = spouse.Passport.Code,
                    GivenDate = GetDateFromStr(spouse.Passport.Date),
                    BirthDate = GetDateFromStr(spouse.BirthDate),
                    BirthPlace = spouse.BirthPlace
                },
                Address = new AddressModel
                {
                    индекс = spouse.Address?.PostIndex,
                    субъект = new AddressField{id=spouse.Address?.RegionCode.ToString(),text = spouse.Address?.Region},
                    город = new AddressField
                    {
                        text = spouse.Address?.City
                    },
                    улица = new AddressField
                    {
                        text = spouse.Address?.AAddress
                    },
                    полныйАдрес = spouse.Address?.FullAddress                    
                },
                MarriageCertificate = marriageCertificateModel,
                DivorceCertificate = divorceCertificateModel,
                Contract = new ContractModel
                {
                    ContractDate = spouse.MarriageContract?.Date,
                    Name = spouse.MarriageContract != null ? StringOrEmpty(spouse.MarriageContract.Name) : string.Empty,
                    Number = spouse.MarriageContract != null ? StringOrEmpty(spouse.MarriageContract.Number) : string.Empty,
                },
                DeathInfo = spouse.DeathDataEntry ?? new SpouseDeathDataEntryModel(),
                PrevFioFormulation = GetPrevFIOFormulation(spouse),
                ShortPrevFioFormulation = GetPrevFIOFormulation(spouse, true)
            };
            // DeathInfo cannot be null here because of the ?? default above; only the first word
            // of its document text is changed.
            m.DeathInfo.DocumentGenitive = GetDocumentGenitiveText(m.DeathInfo.Document);
            return m;
        }

        /// <summary>
        /// Trims non-blank input, while null, empty or whitespace-only input all become
        /// string.Empty, e.g. "  12 " gives "12" and "   " gives "".
        /// </summary>
        private static string StringOrEmpty(string str)
        {
            if (!string.IsNullOrWhiteSpace(str))
                return str.Trim();
            else
                return string.Empty;
        }

        /// <summary>
        /// Returns null or empty text unchanged. Otherwise it splits on spaces, declines only the
        /// first word to the genitive and rejoins with single spaces, so runs of spaces collapse;
        /// text made only of spaces has no words and is returned as is.
        /// </summary>
        private static string GetDocumentGenitiveText(string text)
        {
            if (string.IsNullOrEmpty(text)) return text;
            var splitStr = text.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
            if (splitStr.Length < 1) return text;
            splitStr[0] = NameDeclension.Core.DeclensionUtils.GetTextToPadezh(splitStr[0],  OBVEVO.Domain.Declension.Padezh.Genitive);
            return string.Join(" ", splitStr);
        }

        /// <summary>
        /// Overwrites each listed property of the target with the source value, ID included, and
        /// returns the same target so calls can be chained.
        /// </summary>
        internal static Spouse Fill(this Spouse spouse, Spouse fromModel)
        {

            spouse.LastName = fromModel.LastName;
            spouse.FirstName = fromModel.FirstName;
            spouse.MiddleName = fromModel.MiddleName;
            spouse.PreviousFio = fromModel.PreviousFio;
            spouse.MarriageCert = fromModel.MarriageCert;
            spouse.DivorceCert = fromModel.DivorceCert;
            spouse.MarriageContract = fromModel.MarriageContract;
            spouse.Passport = fromModel.Passport;
            spouse.BirthDate = fromModel.BirthDate;
            spouse.BirthPlace = fromModel.BirthPlace;
            spouse.INN = fromModel.INN;
            spouse.SNILS = fromModel.SNILS;
            spouse.Address = fromModel.Address;
            spouse.ID = fromModel.ID;
            spouse.DeathDataEntry = fromModel.DeathDataEntry;
            return spouse;
        }

        /// <summary>
        /// Keeps PreviousFio entries that differ from the current name in any part, using exact
        /// string comparison, so case or extra spaces count as a difference. If any entry differs
        /// in first or middle name, every kept entry is written as its non-empty parts; otherwise
        /// only surnames are listed. Duplicates are removed, and no kept entries gives an empty
        /// string.
        /// </summary>
        private static string GetPrevFIOFormulation(Spouse spouse, bool isShort = false)
        {
            var hasOnlyLastnameDifferences = spouse.PreviousFio.Any(t => t.FirstName != spouse.FirstName || t.MiddleName != spouse.MiddleName);
            var selectedPreviousFio = spouse.PreviousFio.Where(t => t.LastName != spouse.LastName || t.FirstName != spouse.FirstName || t.MiddleName != spouse.MiddleName);
            IEnumerable<string> previousFioMarriage = null;
            if (hasOnlyLastnameDifferences)
                previousFioMarriage = selectedPreviousFio.Select(t => {
                    var _parts = new List<string>();
                    if (!string.IsNullOrEmpty(t.LastName)) _parts.Add(t.LastName);
                    if (!string.IsNullOrEmpty(t.FirstName)) _parts.Add(t.FirstName);
                    if (!string.IsNullOrEmpty(t.MiddleName)) _parts.Add(t.MiddleName);
                    return string.Join(" ", _parts);
                });
            else
                previousFioMarriage = selectedPreviousFio.Select(t => t.LastName);
            var previousFios = previousFioMarriage.Distinct().ToArray();
            if (previousFios.Length == 0)
                return string.Empty;
            if (isShort)
                return string.Join(", ", previousFios);
            // Example: current surname X, and two entries with surnames Y and Z and the same first
            // and middle names, give "ранее присвоенные фамилии - Y, Z", while the short form
            // gives "Y, Z". A single entry switches to the singular wording.
            var procPrv_Type = previousFios.Length > 1 ? "присвоенные" : "присвоенное";
            var entityType = $"ФИО";
            if (!hasOnlyLastnameDifferences)
                entityType = previousFios.Length > 1 ? "фамилии" : "фамилия";
            var procPrv = $"ранее {procPrv_Type} {entityType}";
            return $"{procPrv} - {string.Join(", ", previousFios)}";
        }

        /// <summary>
        /// Needs exactly two-digit day, two-digit month and four-digit year separated by dots under
        /// ru-RU. A one-digit day or month, an empty string or any other shape yields null rather
        /// than DateTime.MinValue.
        /// </summary>
        private static DateTime? GetDateFromStr(string str)
        {
            DateTime dt = DateTime.MinValue;
            if (!string.IsNullOrEmpty(str))
            {
                if (DateTime.TryParseExact(str,
                                                "dd.MM.yyyy",
                                                new CultureInfo("ru-RU"),
                                                DateTimeStyles.None,
                                                out dt))
                {
                    return dt;
                }
            }
            return null;
        }
    }
}
