/*
 * Assembles a report-ready Customer record for a debtor: identifiers, former names, registration
 * and residence addresses, spouses with marriage contracts, children, bank cards and bank accounts
 * with balances. There are two entry points. BuildFromRequest loads everything through
 * repositories keyed by the procedure row. BuildFromContext reads the same data from a preloaded
 * PersonalPropertyContext. Most builders therefore come in database and context pairs that share
 * the same logic and differ only in where rows come from. An optional toDate cuts the picture to
 * that date: later marriages, births and account openings are dropped, and later divorces, deaths,
 * card closures and account arrests or closures are not shown as in effect. Account lists switch
 * to a period branch, which adds turnover, when the procedure row has both period bounds.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.DBHelpers;
using Accounting;
using AmaCore;
using App.Browser;
using App.Core;
using App.Data4;
using App.Formats2;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using BankCards;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Dialogs2;
using Newtonsoft.Json;
using PersonalPropertyReports;
using Reporting2;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace Reports2
{
    /// <summary>
    ///     Методы для подготовки данных по должнику (семья, карты, счета) для отчетов
    /// </summary>
    public class DeclarationBuilder
    {
        private const string dateMask = "__.__.____";

        /// <summary>
        ///     Подготовить данные по должнику по записи процедуры
        /// </summary>
        /// <param name="procedure">Запись процедуры</param>
        /// <param name="toDate">Дата, на которую собираются сведения</param>
        /// <returns>Данные по должнику для отчетов</returns>
        public static Customer BuildFromRequest(ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime? toDate = null)
        {
            // Looks up the debtor by the procedure's DebtorId. An empty result makes the whole
            // method return null, so callers must handle a null Customer.
            var debtorTable = PersonRecordLoader.LoadByGuid(procedure.DebtorId);

            if (!debtorTable.Debtors.Any())
            {
                return null;
            }

            // Only the first returned row is used, even if the lookup yields several.
            var debtorRow = debtorTable.Debtors[0];

            var customer = new Customer();
            // Customer properties are reused as slots for debtor fields whose names do not match
            // them, e.g. Email receives Inn and Phone receives Snils. Report templates must read
            // these slots by the same mapping.
            customer.FirstName = debtorRow.Name;
            customer.LastName = DebtorRepository.GetDebtorDisplayName(debtorRow);
            customer.Country = debtorRow.Name;
            // Each nullable column is checked with its Is...Null method first, because typed
            // DataRow getters throw on DBNull instead of returning null.
            customer.Email = !debtorRow.IsInnNull() ? debtorRow.Inn : null;
            customer.Phone = !debtorRow.IsSnilsNull() ? debtorRow.Snils : null;
            customer.Street = !debtorRow.IsOgrnNull() ? debtorRow.Ogrn : null;
            customer.Website = !debtorRow.IsBirthPlaceNull() ? debtorRow.BirthPlace : null;
            // The birth date is stored as formatted text, not as a DateTime.
            customer.Mobile = !debtorRow.IsBirthDateNull() ? DateFormatter.FormatDate(debtorRow.BirthDate) : null;
            customer.Fax = !debtorRow.IsPhoneNull() ? debtorRow.Phone : null;
            // Former names come from the row's JSON name history. The result is an empty array,
            // not null, when there is no history.
            customer.Discounts = BuildDebtorNames(debtorRow).ToArray();
            customer.BillingAddress = BuildRegistrationAddress(debtorRow);
            customer.ShippingAddress = BuildResidenceAddress(debtorRow);
            // The boolean slots carry debtor flags: IsVip holds the entrepreneur flag and
            // IsBlocked holds the female flag.
            customer.IsVip = debtorRow.IsEntrepreneur;
            customer.IsBlocked = debtorRow.IsFemale;

            // A former name counts only when it is both non-null and non-empty. Otherwise IsActive
            // and Nickname keep their defaults.
            if (!debtorRow.IsFormerNameNull() && !string.IsNullOrEmpty(debtorRow.FormerName))
            {
                customer.IsActive = true;
                customer.Nickname = debtorRow.FormerName;
            }

            // Declines the debtor's full name with no connection passed, then stores the genitive
            // form in PostalCode.
            var fioInfo = FioDeclensionFormatter.DeclineFioInfo(debtorRow, null, null);
            customer.PostalCode = DeclensionExtensions.DeclineFullName(fioInfo, Padezh.Genitive);
            // City holds a full registration-address sentence, or a fallback text when the
            // registration parts are all empty.
            customer.City = FormatRegistrationAddressText(debtorRow);

            // Spouse and child lists stay null, rather than empty arrays, when the builders return
            // null. Templates have to tolerate null collections.
            var spouses = BuildFamilyEntriesFromRecord(debtorRow, toDate);
            customer.Notes = spouses == null ? null : spouses.ToArray();

            var children = BuildChildEntries(debtorRow.Id, toDate);
            customer.Attachments = children == null ? null : children.ToArray();

            // Contacts holds bank cards and Purchases holds bank accounts, both filtered by
            // toDate.
            customer.Contacts = BuildEnforcementEntries(procedure.DebtorId, toDate);
            customer.Purchases = BuildPropertyItems(procedure, toDate);

            return customer;
        }

        /// <summary>
        ///     Подготовить данные по должнику по загруженному контексту
        /// </summary>
        /// <param name="context">Контекст с данными должника</param>
        /// <param name="toDate">Дата, на которую собираются сведения</param>
        /// <returns>Данные по должнику для отчетов</returns>
        public static Customer BuildFromContext(PersonalPropertyContext context, DateTime? toDate = null)
        {
            // The context's debtor row is required. Without it there is nothing to map and null is
            // returned.
            if (context.PortfolioLink == null)
            {
                return null;
            }

            var debtorRow = context.PortfolioLink;

            // The field mapping below repeats BuildFromRequest exactly, so a change to one mapping
            // has to be made in both methods.
            var customer = new Customer();
            customer.FirstName = debtorRow.Name;
            customer.LastName = DebtorRepository.GetDebtorDisplayName(debtorRow);
            customer.Country = debtorRow.Name;
            customer.Email = !debtorRow.IsInnNull() ? debtorRow.Inn : null;
            customer.Phone = !debtorRow.IsSnilsNull() ? debtorRow.Snils : null;
            customer.Street = !debtorRow.IsOgrnNull() ? debtorRow.Ogrn : null;
            customer.Website = !debtorRow.IsBirthPlaceNull() ? debtorRow.BirthPlace : null;
            customer.Mobile = !debtorRow.IsBirthDateNull() ? DateFormatter.FormatDate(debtorRow.BirthDate) : null;
            customer.Fax = !debtorRow.IsPhoneNull() ? debtorRow.Phone : null;
            customer.Discounts = BuildDebtorNames(debtorRow).ToArray();
            customer.BillingAddress = BuildRegistrationAddress(debtorRow);
            customer.ShippingAddress = BuildResidenceAddress(debtorRow);
            customer.IsVip = debtorRow.IsEntrepreneur;
            customer.IsBlocked = debtorRow.IsFemale;

            if (!debtorRow.IsFormerNameNull() && !string.IsNullOrEmpty(debtorRow.FormerName))
            {
                customer.IsActive = true;
                customer.Nickname = debtorRow.FormerName;
            }

            // Unlike the database path, declension here gets a freshly opened connection. The
            // using block disposes it as soon as the genitive name is built.
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                customer.PostalCode = DeclensionExtensions.DeclineFullName(
                    FioDeclensionFormatter.DeclineFioInfo(debtorRow, null, connection), Padezh.Genitive);
            }

            customer.City = FormatRegistrationAddressText(debtorRow);

            // From here on every collection comes from the context's preloaded data instead of
            // repository calls.
            var spouses = BuildFamilyEntries(context, toDate);
            customer.Notes = spouses == null ? null : spouses.ToArray();

            var children = BuildChildEntriesFromContext(context, toDate);
            customer.Attachments = children == null ? null : children.ToArray();

            customer.Contacts = BuildEnforcementEntriesFromContext(context, toDate);
            customer.Purchases = BuildPropertyItemsFromContext(context, toDate);

            return customer;
        }

        /// <summary>
        ///     Получить сведения о супругах должника из контекста
        /// </summary>
        public static IEnumerable<DateRangeFilter> BuildFamilyEntries(PersonalPropertyContext context, DateTime? toDate = null)
        {
            // The spouse filter is a deferred query, so Any and the mapper's conversion each
            // enumerate DebtorFamilyMembers.
            var spouseModels = context.DebtorFamilyMembers.Where(m => m.Relationship == RelationshipType.Spouse);

            // Null is returned when there are no spouse records, matching BuildSpouseEntries' own
            // null for an empty list.
            if (!spouseModels.Any())
            {
                return null;
            }

            // The mapper is built around the debtor id and converts family models into Spouse
            // objects with their certificates and contract.
            var mapper = new SpouseMapper(context.PortfolioLink.Id);

            // The debtor's IsFemale flag is what drives name declension for each spouse entry.
            return BuildSpouseEntries(mapper.ConvertSpouses(spouseModels), context.PortfolioLink.IsFemale, toDate);
        }

        /// <summary>
        ///     Получить сведения о супругах должника из базы данных
        /// </summary>
        public static IEnumerable<DateRangeFilter> BuildFamilyEntriesFromRecord(DebtorTable.DebtorRow debtorRow, DateTime? toDate = null)
        {
            // The database variant uses the shared DbConnectionManager connection and sends every
            // member returned by GetChildrenByDebtor to the spouse mapper.
            var mapper = new SpouseMapper(debtorRow.Id);
            var repository = new DebtorFamilyRepository(DbConnectionManager.Connection);

            IList<DebtorFamilyModel> familyMembers = repository.GetChildrenByDebtor(debtorRow.Id, null);

            // An empty member list yields null, so BuildSpouseEntries is not called at all.
            if (familyMembers.Count > 0)
            {
                return BuildSpouseEntries(mapper.ConvertSpouses((IEnumerable<DebtorFamilyModel>)familyMembers), debtorRow.IsFemale, toDate);
            }

            return null;
        }

        /// <summary>
        ///     Получить сведения о детях должника
        /// </summary>
        public static IEnumerable<DeliveryRecord> BuildChildEntries(Guid debtorId, DateTime? toDate = null)
        {
            // Loads the debtor's active family members and leaves the child filtering and the
            // birth-date cut-off to BuildChildEntriesFromModels.
            var repository = new DebtorFamilyRepository(DbConnectionManager.Connection);

            return BuildChildEntriesFromModels(repository.GetActiveByDebtor(debtorId, null), toDate);
        }

        /// <summary>
        ///     Сформировать сведения о браках с учетом брачных договоров
        /// </summary>
        public static IEnumerable<DateRangeFilter> BuildSpouseEntries(IList<Spouse> spouses, bool isFemale, DateTime? toDate = null)
        {
            // A null or empty spouse list yields null, not an empty sequence.
            if (spouses != null && spouses.Count > 0)
            {
                var entries = new List<DateRangeFilter>();

                // Spouses are split by whether their marriage contract carries a date. Ordering by
                // !Key puts the dated group first, because false sorts before true.
                var spouseGroups = spouses
                    .GroupBy(s => s.MarriageContract != null && s.MarriageContract.Date.HasValue)
                    .OrderBy(g => !g.Key);

                foreach (var spouseGroup in spouseGroups)
                {
                    if (spouseGroup.Key)
                    {
                        // Dated contracts are processed in ascending contract-date order, and
                        // their contract text is always requested.
                        foreach (var spouse in spouseGroup.OrderBy(s => s.MarriageContract.Date.Value))
                        {
                            var entry = CreateSpouseEntry(spouse, isFemale, toDate, true);
                            if (entry != null)
                            {
                                entries.Add(entry);
                            }
                        }

                        continue;
                    }

                    foreach (var spouse in spouseGroup)
                    {
                        // In the undated group, a spouse still counts as having a contract when
                        // the contract has a name or a number. Its text then shows a date
                        // placeholder.
                        bool hasContract = spouse.MarriageContract != null &&
                                           (!string.IsNullOrEmpty(spouse.MarriageContract.Name) ||
                                            !string.IsNullOrEmpty(spouse.MarriageContract.Number));

                        if (hasContract)
                        {
                            spouse.MarriageContract.Date = null;
                        }

                        // Spouses with neither a contract name nor a number get no contract fields
                        // at all, because includeContract is false.
                        var entry = CreateSpouseEntry(spouse, isFemale, toDate, hasContract);
                        if (entry != null)
                        {
                            entries.Add(entry);
                        }
                    }
                }

                // The search for a current marriage runs only when some entry has a marriage date
                // with neither a divorce nor a death date.
                if (entries.Any(e => e.EndDate.HasValue && !e.CreatedDate.HasValue && !e.UpdatedDate.HasValue))
                {
                    // Orders by marriage date, newest first, and takes the first entry with no
                    // divorce date. Null marriage dates sort last in descending order. Example:
                    // marriages in 2001 (divorced 2005) and 2010 (no divorce) mark the 2010 entry
                    // IsActive.
                    var current = entries
                        .OrderByDescending(e => e.EndDate)
                        .ToArray()
                        .FirstOrDefault(e => !e.CreatedDate.HasValue);

                    if (current != null)
                    {
                        current.IsActive = true;
                    }
                }

                // The final order puts entries with a marriage date first, ascending by that date,
                // and undated ones last. This overrides the contract-date order used while
                // building.
                return entries.OrderByDescending(e => e.EndDate.HasValue).ThenBy(e => e.EndDate);
            }

            return null;
        }

        /// <summary>
        /// Builds one spouse row for the report. It returns null when the marriage falls after
        /// toDate, and callers skip null entries.
        /// </summary>
        private static DateRangeFilter CreateSpouseEntry(Spouse spouse, bool isFemale, DateTime? toDate = null, bool includeContract = true)
        {
            // The casts write the plain name parts through the ContactRecord members, with the
            // spouse's first name going to LastName and last name to FirstName. The declined forms
            // are then assigned through DateRangeFilter's own LastName and Title.
            var entry = new DateRangeFilter();
            ((ContactRecord)entry).LastName = spouse.FirstName;
            ((ContactRecord)entry).FirstName = spouse.LastName;
            ((ContactRecord)entry).Title = spouse.MiddleName;
            // Both case forms are built from the same concatenated spouse name. The debtor's sex
            // flag is passed through unchanged.
            entry.LastName = TitleDeclensionFormatter.Decline(FormatSpouseName(spouse), Padezh.Ablative, isFemale);
            entry.Title = TitleDeclensionFormatter.Decline(FormatSpouseName(spouse), Padezh.Genitive, isFemale);
            // The date slots are reused: UpdatedDate holds the death date, EndDate the marriage
            // date, CreatedDate the divorce date and StartDate the contract date.
            entry.UpdatedDate = spouse.DeathDataEntry?.DeathDate;
            entry.EndDate = GetMarriageDate(spouse);

            // A marriage registered after toDate did not exist yet, so the entry is dropped.
            // Example: toDate 01.01.2015 and marriage 01.03.2016 returns null.
            if (toDate.HasValue && entry.EndDate.HasValue && toDate < entry.EndDate)
            {
                return null;
            }

            entry.CreatedDate = GetDivorceDate(spouse);

            // A divorce or death after toDate is cleared, so the marriage reads as still in force
            // on that date.
            if (toDate.HasValue && entry.CreatedDate.HasValue && toDate < entry.CreatedDate)
            {
                entry.CreatedDate = null;
            }

            if (toDate.HasValue && entry.UpdatedDate.HasValue && toDate < entry.UpdatedDate)
            {
                entry.UpdatedDate = null;
            }

            // Contract fields are filled only on request. DescribeMarriageContract may still
            // return null when the contract postdates toDate, while StartDate keeps the date.
            if (includeContract)
            {
                entry.StartDate = GetMarriageContractDate(spouse);
                entry.FirstName = DescribeMarriageContract(spouse, isFemale, toDate);
            }

            return entry;
        }

        private static string FormatSpouseName(Spouse spouse)
        {
            // Null or empty name parts become empty strings before formatting. The final Trim
            // removes edge spaces left by missing first or last parts.
            string lastName = string.IsNullOrEmpty(spouse.LastName) ? string.Empty : spouse.LastName;
            string firstName = string.IsNullOrEmpty(spouse.FirstName) ? string.Empty : spouse.FirstName;
            string middleName = string.IsNullOrEmpty(spouse.MiddleName) ? string.Empty : spouse.MiddleName;

            return string.Format(StringTable.CachedString710(), lastName, firstName, middleName).Trim();
        }

        private static IEnumerable<DeliveryRecord> BuildChildEntriesFromModels(IEnumerable<DebtorFamilyModel> familyMembers, DateTime? toDate = null)
        {
            // Null input gives null. No children also gives null, but a list emptied by the date
            // filter is returned as an empty list.
            if (familyMembers == null)
            {
                return null;
            }

            var children = familyMembers.Where(m => m.Relationship == RelationshipType.Child);

            if (children.Any())
            {
                var entries = new List<DeliveryRecord>();

                foreach (var child in children)
                {
                    var entry = CreateChildEntry(child);

                    // A child born after toDate is skipped. A child without a birth date is always
                    // kept.
                    if (toDate.HasValue && entry.DeliveredOn.HasValue && toDate < entry.DeliveredOn)
                    {
                        continue;
                    }

                    entries.Add(CreateChildEntry(child));
                }

                return entries;
            }

            return null;
        }

        private static IEnumerable<DeliveryRecord> BuildChildEntriesFromContext(PersonalPropertyContext context, DateTime? toDate = null)
        {
            // Same filtering as BuildChildEntriesFromModels, reading from the context's family
            // members instead of a repository result.
            var children = context.DebtorFamilyMembers.Where(m => m.Relationship == RelationshipType.Child);

            if (children.Any())
            {
                var entries = new List<DeliveryRecord>();

                foreach (var child in children)
                {
                    var entry = CreateChildEntry(child);

                    if (toDate.HasValue && entry.DeliveredOn.HasValue && toDate < entry.DeliveredOn)
                    {
                        continue;
                    }

                    entries.Add(CreateChildEntry(child));
                }

                return entries;
            }

            return null;
        }

        /// <summary>
        /// Name parts go into crossed slots: the model's first name into LastName and its last name
        /// into FirstName, the same layout used for spouses and former names.
        /// </summary>
        private static DeliveryRecord CreateChildEntry(DebtorFamilyModel model)
        {
            var entry = new DeliveryRecord();
            entry.LastName = model.Firstname;
            entry.FirstName = model.Lastname;
            entry.Title = model.Middlename;
            // DeliveredOn holds the birth date from the passport, or null when there is no
            // passport.
            entry.DeliveredOn = model.Passport?.BirthDate;

            return entry;
        }

        /// <summary>
        ///     Получить прежние ФИО должника
        /// </summary>
        public static IEnumerable<ContactRecord> BuildDebtorNames(DebtorTable.DebtorRow debtorRow)
        {
            // Returns an empty list, never null, when the history is missing, null, empty or
            // unparseable.
            var names = new List<ContactRecord>();
            var history = ReadNameHistory(debtorRow);

            if (!history.Any())
            {
                return names;
            }

            // Seeds the previous name from the debtor's current name in the crossed layout:
            // FirstName holds the last name, LastName the first name and Title the middle name.
            var previous = new ContactRecord();
            previous.FirstName = debtorRow.IsLastNameNull() ? string.Empty : debtorRow.LastName.Trim();
            previous.LastName = debtorRow.IsFirstNameNull() ? string.Empty : debtorRow.FirstName.Trim();
            previous.Title = debtorRow.IsMiddleNameNull() ? string.Empty : debtorRow.MiddleName.Trim();

            foreach (var fio in history)
            {
                var name = new ContactRecord();

                // Each history entry fills a blank last name from the entry before it, so a change
                // of only one part still yields a full name.
                string value = fio.Lastname.Trim();
                if (string.IsNullOrEmpty(value))
                {
                    value = previous.FirstName.Trim();
                }

                name.FirstName = value;

                value = fio.Firstname.Trim();
                // A blank first name inherits both the first name and, when blank too, the middle
                // name from the previous entry. Example: previous X Y Z and entry {last "W", first
                // "", middle ""} gives W Y Z.
                if (string.IsNullOrEmpty(value))
                {
                    value = previous.LastName.Trim();
                    name.LastName = value;

                    value = fio.Middlename.Trim();
                    if (string.IsNullOrEmpty(value))
                    {
                        value = previous.Title.Trim();
                    }

                    name.Title = value;
                }
                else
                {
                    // When the first name is given, the middle name is taken as written and a
                    // blank one stays blank. Example: previous X Y Z and entry {last "", first
                    // "V", middle ""} gives X V with no middle name.
                    name.LastName = value;

                    value = fio.Middlename.Trim();
                    if (value == null)
                    {
                        value = string.Empty;
                    }

                    name.Title = value;
                }

                names.Add(name);
                // Chaining through previous means each entry inherits from the one just before it,
                // not from the current name.
                previous = name;
            }

            return names;
        }

        private static IEnumerable<DebtorFIO> ReadNameHistory(DebtorTable.DebtorRow debtorRow)
        {
            var history = new List<DebtorFIO>();

            // A DBNull history column returns the empty list, because reading NameHistory would
            // throw.
            if (debtorRow.IsNameHistoryNull())
            {
                return history;
            }

            try
            {
                // Expects a JSON array of DebtorFIO. A JSON null literal deserializes to null,
                // which is replaced with an empty list.
                history = JsonConvert.DeserializeObject<List<DebtorFIO>>(debtorRow.NameHistory) ?? new List<DebtorFIO>();
            }
            catch
            {
                // Any parse exception is swallowed and yields an empty list, so bad history data
                // drops the former names instead of failing the report.
                return history;
            }

            return history;
        }

        private static AddressFormatter BuildRegistrationAddress(DebtorTable.DebtorRow debtorRow)
        {
            // Every part is set to a trimmed value or string.Empty, so consumers never see null
            // address parts.
            var address = new AddressFormatter();

            address.Region = debtorRow.IsRegistrationRegionNull() || string.IsNullOrEmpty(debtorRow.RegistrationRegion)
                ? string.Empty
                : debtorRow.RegistrationRegion.Trim();

            address.City = debtorRow.IsRegistrationCityNull() || string.IsNullOrEmpty(debtorRow.RegistrationCity)
                ? string.Empty
                : debtorRow.RegistrationCity.Trim();

            address.Street = debtorRow.IsRegistrationStreetNull() || string.IsNullOrEmpty(debtorRow.RegistrationStreet)
                ? string.Empty
                : debtorRow.RegistrationStreet.Trim();

            address.House = debtorRow.IsRegistrationHouseNull() || string.IsNullOrEmpty(debtorRow.RegistrationHouse)
                ? string.Empty
                : debtorRow.RegistrationHouse.Trim();

            return address;
        }

        private static AddressFormatter BuildResidenceAddress(DebtorTable.DebtorRow debtorRow)
        {
            // Same normalisation as the registration address, applied to the residence columns.
            var address = new AddressFormatter();

            address.Region = debtorRow.IsResidenceRegionNull() || string.IsNullOrEmpty(debtorRow.ResidenceRegion)
                ? string.Empty
                : debtorRow.ResidenceRegion.Trim();

            address.City = debtorRow.IsResidenceCityNull() || string.IsNullOrEmpty(debtorRow.ResidenceCity)
                ? string.Empty
                : debtorRow.ResidenceCity.Trim();

            address.Street = debtorRow.IsResidenceStreetNull() || string.IsNullOrEmpty(debtorRow.ResidenceStreet)
                ? string.Empty
                : debtorRow.ResidenceStreet.Trim();

            address.House = debtorRow.IsResidenceHouseNull() || string.IsNullOrEmpty(debtorRow.ResidenceHouse)
                ? string.Empty
                : debtorRow.ResidenceHouse.Trim();

            return address;
        }

        private static string FormatRegistrationAddressText(DebtorTable.DebtorRow debtorRow)
        {
            // Joins the four registration parts, with DBNull parts passed as empty strings, in
            // TextUtils' standard mode.
            string address = TextUtils.JoinParts(debtorRow.IsRegistrationRegionNull() ? string.Empty : debtorRow.RegistrationRegion,
                debtorRow.IsRegistrationCityNull() ? string.Empty : debtorRow.RegistrationCity,
                debtorRow.IsRegistrationStreetNull() ? string.Empty : debtorRow.RegistrationStreet,
                debtorRow.IsRegistrationHouseNull() ? string.Empty : debtorRow.RegistrationHouse, TextUtils.JoinMode.Standard);

            // When every registration part is empty, the text falls back to the residence city.
            // Only when that column is DBNull is the no-registration text used.
            if (string.IsNullOrEmpty(address))
            {
                if (debtorRow.IsResidenceCityNull())
                {
                    address = string.Format(StringTable.NoRegistrationText());
                }
                else
                {
                    // A residence city that is present but empty still goes through this format.
                    address = string.Format(StringTable.ResidenceCityFormat(), debtorRow.ResidenceCity);
                }
            }
            else
            {
                // A non-empty joined address is wrapped in the registration-address format.
                address = string.Format(StringTable.RegistrationAddressFormat(), address);
            }

            return address;
        }

        private static DateTime? GetMarriageDate(Spouse spouse)
        {
            // The marriage date comes only from the marriage certificate. It is null when there is
            // no certificate or the certificate has no date.
            if (spouse.MarriageCert != null && spouse.MarriageCert.Date.HasValue)
            {
                return spouse.MarriageCert.Date.Value;
            }

            return null;
        }

        private static DateTime? GetDivorceDate(Spouse spouse)
        {
            // The divorce date comes only from the divorce certificate, with the same null rules.
            if (spouse.DivorceCert != null && spouse.DivorceCert.Date.HasValue)
            {
                return spouse.DivorceCert.Date.Value;
            }

            return null;
        }

        private static DateTime? GetMarriageContractDate(Spouse spouse)
        {
            // Returns the contract date, or null when there is no contract or it is undated.
            // Spouses in the undated group therefore get a null StartDate.
            if (spouse.MarriageContract != null && spouse.MarriageContract.Date.HasValue)
            {
                return spouse.MarriageContract.Date.Value;
            }

            return null;
        }

        private static string DescribeMarriageContract(Spouse spouse, bool isFemale, DateTime? toDate = null)
        {
            DateTime? contractDate = GetMarriageContractDate(spouse);

            // A contract signed after toDate yields null text for the entry.
            if (toDate.HasValue && contractDate.HasValue && toDate < contractDate)
            {
                return null;
            }

            var text = new StringBuilder();

            // Text layout: contract name (or the default name), optional number, separator, date
            // or placeholder, then the spouse's name in the ablative case.
            if (spouse.MarriageContract != null)
            {
                text.Append(string.IsNullOrEmpty(spouse.MarriageContract.Name)
                    ? StringTable.DefaultContractName()
                    : spouse.MarriageContract.Name);

                if (!string.IsNullOrEmpty(spouse.MarriageContract.Number))
                {
                    text.AppendFormat(StringTable.ContractNumberFormat(), spouse.MarriageContract.Number);
                }

                text.Append(StringTable.ContractSeparator());
                text.AppendFormat(StringTable.ContractDateFormat(),
                    contractDate.HasValue ? contractDate.Value.ToShortDateString() : StringTable.DatePlaceholder());
                text.AppendFormat(StringTable.ContractPartyFormat(),
                    TitleDeclensionFormatter.Decline(spouse.LastName, spouse.FirstName, spouse.MiddleName, Padezh.Ablative, isFemale, (string[])null));
            }
            else
            {
                // With no contract object, the text describes the legal regime, with a date
                // placeholder and the spouse's declined name.
                text.Append(StringTable.LegalRegimeText());
                text.AppendFormat(StringTable.ContractDateFormat(), StringTable.DatePlaceholder());
                text.AppendFormat(StringTable.ContractPartyFormat(),
                    TitleDeclensionFormatter.Decline(spouse.LastName, spouse.FirstName, spouse.MiddleName, Padezh.Ablative, isFemale, (string[])null));
            }

            return text.ToString();
        }

        /// <summary>
        ///     Получить сведения о банковских картах должника
        /// </summary>
        internal static CardInfo[] BuildEnforcementEntries(Guid debtorId, DateTime? toDate = null)
        {
            // Card rows are loaded by debtor id. The result is an empty array, never null, when
            // there are none.
            var cardData = RecordStore.LoadById(debtorId, null);
            var cards = new List<CardInfo>();

            if (cardData.DebtorBankCardTable.Count == 0)
            {
                return cards.ToArray();
            }

            foreach (DebtorBankCardDataSet.DebtorBankCardRow row in cardData.DebtorBankCardTable)
            {
                string status = string.Empty;
                // The stored integer is cast to ParticipantKind. Values other than Active2, Closed
                // and Blocked leave the status text empty.
                var kind = (ParticipantKind)row.Status;

                DateTime? changeDate = null;
                // changeDate stays null when UpdatedAt is DBNull. That in turn keeps Closed and
                // Blocked cards from being reported as active.
                if (!row.IsUpdatedAtNull())
                {
                    changeDate = row.UpdatedAt;
                }

                switch (kind)
                {
                    case ParticipantKind.Active2:
                        status = StringTable.CardActiveText();
                        break;
                    case ParticipantKind.Closed:
                        // A card closed after toDate was still active on that date, so it is
                        // reported as active. Example: toDate 30.06.2020 and closure 01.08.2020
                        // give the active text.
                        if (changeDate.HasValue && toDate.HasValue && row.UpdatedAt > toDate.Value)
                        {
                            status = StringTable.CardActiveText();
                            break;
                        }

                        status = StringTable.CardClosedText();
                        break;
                    case ParticipantKind.Blocked:
                        // The same toDate rule applies to blocking, using the same UpdatedAt
                        // column.
                        if (changeDate.HasValue && toDate.HasValue && row.UpdatedAt > toDate.Value)
                        {
                            status = StringTable.CardActiveText();
                            break;
                        }

                        status = StringTable.CardBlockedText();
                        break;
                }

                var card = new CardInfo
                {
                    BankName = row.Description,
                    BankAddress = row.HolderName,
                    CardNumber = row.Reference,
                    ExpiryDate = row.CurrencyCode,
                    CardActions = row.Remark,
                    ActionResult = string.Format(StringTable.CardStatusFormat(), status)
                };
                // Status keeps the raw stored kind and ReferenceDate the raw change date, both
                // unaffected by the toDate adjustment of the text.
                card.Status = kind;
                card.ReferenceDate = changeDate;

                cards.Add(card);
            }

            return cards.ToArray();
        }

        /// <summary>
        ///     Получить сведения о банковских картах должника из контекста
        /// </summary>
        internal static CardInfo[] BuildEnforcementEntriesFromContext(PersonalPropertyContext context, DateTime? toDate = null)
        {
            // Same logic as BuildEnforcementEntries, with the card rows taken from context.Loans.
            var cardData = context.Loans;
            var cards = new List<CardInfo>();

            if (cardData.DebtorBankCardTable.Count == 0)
            {
                return cards.ToArray();
            }

            foreach (DebtorBankCardDataSet.DebtorBankCardRow row in cardData.DebtorBankCardTable)
            {
                string status = string.Empty;
                var kind = (ParticipantKind)row.Status;

                DateTime? changeDate = null;
                if (!row.IsUpdatedAtNull())
                {
                    changeDate = row.UpdatedAt;
                }

                switch (kind)
                {
                    case ParticipantKind.Active2:
                        status = StringTable.CardActiveText();
                        break;
                    case ParticipantKind.Closed:
                        if (changeDate.HasValue && toDate.HasValue && row.UpdatedAt > toDate.Value)
                        {
                            status = StringTable.CardActiveText();
                            break;
                        }

                        status = StringTable.CardClosedText();
                        break;
                    case ParticipantKind.Blocked:
                        if (changeDate.HasValue && toDate.HasValue && row.UpdatedAt > toDate.Value)
                        {
                            status = StringTable.CardActiveText();
                            break;
                        }

                        status = StringTable.CardBlockedText();
                        break;
                }

                var card = new CardInfo
                {
                    BankName = row.Description,
                    BankAddress = row.HolderName,
                    CardNumber = row.Reference,
                    ExpiryDate = row.CurrencyCode,
                    CardActions = row.Remark,
                    ActionResult = string.Format(StringTable.CardStatusFormat(), status)
                };
                card.Status = kind;
                card.ReferenceDate = changeDate;

                cards.Add(card);
            }

            return cards.ToArray();
        }

        /// <summary>
        ///     Получить сведения о счетах должника
        /// </summary>
        internal static PropertyItem[] BuildPropertyItems(ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime? toDate = null)
        {
            // The period branch, which adds turnover figures, needs both PeriodStart and
            // PeriodEnd. If either is missing, the plain account list is built.
            if (procedure.IsPeriodStartNull() || procedure.IsPeriodEndNull())
            {
                return BuildAccountItems(procedure.ProcedureId, procedure.DebtorId, toDate);
            }

            return BuildAccountItemsForPeriod(procedure, toDate);
        }

        /// <summary>
        ///     Получить сведения о счетах должника из контекста
        /// </summary>
        internal static PropertyItem[] BuildPropertyItemsFromContext(PersonalPropertyContext context, DateTime? toDate = null)
        {
            // Same switch as BuildPropertyItems, using the context's procedure row in OwnerLink.
            if (context.OwnerLink.IsPeriodStartNull() || context.OwnerLink.IsPeriodEndNull())
            {
                return BuildAccountItemsFromContext(context, toDate);
            }

            return BuildAccountItemsForPeriodFromContext(context, toDate);
        }

        private static PropertyItem[] BuildAccountItems(Guid procedureId, Guid debtorId, DateTime? toDate = null)
        {
            // Accounts are loaded by debtor id. With none, the method returns before loading
            // account data, postings or property items.
            var accountSet = EntryRepository.LoadById(debtorId, null);
            var items = new List<PropertyItem>();

            if (accountSet.Entries.Count == 0)
            {
                return items.ToArray();
            }

            // Account data, posted rows and property items are loaded once per call and shared by
            // every account's balance calculation below.
            var accountData = AccountRepository.LoadAccountDataOnConnection(procedureId, null, null);
            var postedRows = AccountRepository2.LoadPostedRows(procedureId, Guid.Empty, true, null);
            IList<PersonalPropertyItem> propertyItems = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid))
                .GetItemsByGroup(procedureId, GroupIds.AccountGroupId);

            var accountItems = new List<AccountItem>();
            // Keeps parsed account items with subgroup 0 that point to a debtor account.
            // FormatAccountBalance sums them as a fallback balance.
            foreach (var propertyItem in propertyItems)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(propertyItem.ItemInfo);
                if (accountItem.AccountItemSubGroup == 0 && accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItems.Add(accountItem);
                }
            }

            // Accounts opened after toDate are skipped. Accounts with no open date, or calls with
            // no toDate, keep every account.
            foreach (var account in accountSet.Entries.Where(a => a.IsOpenDateNull() || !toDate.HasValue || a.OpenDate <= toDate.Value))
            {
                // Loads the bank contact for each account. Indexing [0] requires the lookup to
                // return at least one contact row.
                var contact = AddressRepository.LoadByKey(account.BankContactId, null, null).Contacts[0];

                string closeDate = string.Empty;
                // Open, non-arrested accounts get the open-account text. Otherwise the arrest date
                // is written first and then replaced by the close date when one exists, so the
                // close date wins.
                if (!account.IsClosed && !account.IsArrested)
                {
                    closeDate = StringTable.OpenAccountText();
                }
                else
                {
                    if (!account.IsArrestDateNull())
                    {
                        closeDate = account.ArrestDate.ToShortDateString();
                    }

                    if (!account.IsClosedDateNull())
                    {
                        closeDate = account.ClosedDate.ToShortDateString();
                    }
                }

                var item = new PropertyItem
                {
                    Title = !contact.IsNameNull() && !string.IsNullOrEmpty(contact.Name) ? contact.Name : account.BankName,
                    BankName = account.IsBankNameNull() ? string.Empty : account.BankName,
                    BankContactName = contact.IsNameNull() ? string.Empty : contact.Name,
                    BankAddress = TextUtils.JoinWithSeparators(contact.PostalCode, contact.Region, contact.City, contact.Street),
                    AccountDescription = DescribeAccount(account),
                    Balance = FormatAccountBalance(procedureId, account, accountItems, accountData, postedRows, toDate)
                };
                item.OpenDate = account.IsOpenDateNull() ? string.Empty : account.OpenDate.ToShortDateString();
                item.CloseDate = closeDate;
                item.Restriction = DescribeAccountRestriction(account, toDate);
                item.IsMain = account.IsMain;

                string status = string.Empty;
                string statusNote = string.Empty;
                // Status and note are filled through ref parameters. GetAccountStatus resets both
                // before deciding.
                GetAccountStatus(account, ref status, ref statusNote, toDate);
                item.Status = status;
                item.StatusNote = statusNote;

                items.Add(item);
            }

            // Main accounts come first, then accounts in title order.
            return items.OrderByDescending(i => i.IsMain).ThenBy(i => i.Title).ToArray();
        }

        private static PropertyItem[] BuildAccountItemsFromContext(PersonalPropertyContext context, DateTime? toDate = null)
        {
            // Same flow as BuildAccountItems, with accounts, account data, postings and property
            // items read from the context.
            var accountSet = context.Valuations;
            var items = new List<PropertyItem>();

            if (accountSet.Entries.Count == 0)
            {
                return items.ToArray();
            }

            var accountData = context.Assets;
            var postedRows = context.Policies;
            IList<PersonalPropertyItem> propertyItems = context.GetPersonalPropertiesForGroup(GroupIds.AccountGroupId);

            var accountItems = new List<AccountItem>();
            foreach (var propertyItem in propertyItems)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(propertyItem.ItemInfo);
                if (accountItem.AccountItemSubGroup == 0 && accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItems.Add(accountItem);
                }
            }

            foreach (var account in accountSet.Entries.Where(a => a.IsOpenDateNull() || !toDate.HasValue || a.OpenDate <= toDate.Value))
            {
                // The bank contact comes from the context lookup instead of a per-account database
                // query.
                var contact = context.FindSchedule(account.BankContactId);

                string closeDate = string.Empty;
                if (!account.IsClosed && !account.IsArrested)
                {
                    closeDate = StringTable.OpenAccountText();
                }
                else
                {
                    if (!account.IsArrestDateNull())
                    {
                        closeDate = account.ArrestDate.ToShortDateString();
                    }

                    if (!account.IsClosedDateNull())
                    {
                        closeDate = account.ClosedDate.ToShortDateString();
                    }
                }

                var item = new PropertyItem
                {
                    Title = !contact.IsNameNull() && !string.IsNullOrEmpty(contact.Name) ? contact.Name : account.BankName,
                    BankName = account.IsBankNameNull() ? string.Empty : account.BankName,
                    BankContactName = contact.IsNameNull() ? string.Empty : contact.Name,
                    BankAddress = TextUtils.JoinWithSeparators(contact.PostalCode, contact.Region, contact.City, contact.Street),
                    AccountDescription = DescribeAccount(account),
                    Balance = FormatAccountBalance(context, account, accountItems, accountData, postedRows, toDate)
                };
                item.OpenDate = account.IsOpenDateNull() ? string.Empty : account.OpenDate.ToShortDateString();
                item.CloseDate = closeDate;
                item.Restriction = DescribeAccountRestriction(account, toDate);
                item.IsMain = account.IsMain;

                string status = string.Empty;
                string statusNote = string.Empty;
                GetAccountStatus(account, ref status, ref statusNote, toDate);
                item.Status = status;
                item.StatusNote = statusNote;

                items.Add(item);
            }

            return items.OrderByDescending(i => i.IsMain).ThenBy(i => i.Title).ToArray();
        }

        private static PropertyItem[] BuildAccountItemsForPeriod(ManagerProcedureDataSet.ManagerProcedureRow procedure, DateTime? toDate = null)
        {
            var accountSet = EntryRepository.LoadById(procedure.DebtorId, null);
            var items = new List<PropertyItem>();

            if (accountSet.Entries.Count == 0)
            {
                return items.ToArray();
            }

            var accountData = AccountRepository.LoadAccountDataOnConnection(procedure.ProcedureId, null, null);
            var postedRows = AccountRepository2.LoadPostedRows(procedure.ProcedureId, Guid.Empty, true, null);
            IList<PersonalPropertyItem> propertyItems = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid))
                .GetItemsByGroup(procedure.ProcedureId, GroupIds.AccountGroupId);

            var accountItems = new List<AccountItem>();

            // Turnover keeps postings inside the procedure period that are read-only and carry a
            // token: Count 1 postings, or Count 3 postings with a positive amount. They are
            // grouped by token. Example: a Count 3 posting of -50 is excluded, and a Count 1
            // posting of 100 dated inside the period is included.
            Dictionary<Guid, InternalDataSet.InternalDataRow[]> turnovers = postedRows.Postings
                .Where(r => (r.Count == 1 || r.Count == 3 && r.UnitPrice > decimal.Zero) &&
                            r.IsReadOnly &&
                            r.OrderDate >= procedure.PeriodStart &&
                            r.OrderDate <= procedure.PeriodEnd &&
                            !r.IsTokenNull())
                .GroupBy(r => r.Token)
                .ToDictionary(g => g.Key, g => g.ToArray());

            foreach (var propertyItem in propertyItems)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(propertyItem.ItemInfo);
                if (accountItem.AccountItemSubGroup == 0 && accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItems.Add(accountItem);
                }
            }

            // The open-date filter still uses toDate, not the procedure period.
            foreach (var account in accountSet.Entries.Where(a => a.IsOpenDateNull() || !toDate.HasValue || a.OpenDate <= toDate.Value))
            {
                var contact = AddressRepository.LoadByKey(account.BankContactId, null, null).Contacts[0];

                string closeDate = string.Empty;
                if (!account.IsClosed && !account.IsArrested)
                {
                    closeDate = StringTable.OpenAccountText();
                }
                else
                {
                    if (!account.IsArrestDateNull())
                    {
                        closeDate = account.ArrestDate.ToShortDateString();
                    }

                    if (!account.IsClosedDateNull())
                    {
                        closeDate = account.ClosedDate.ToShortDateString();
                    }
                }

                var item = new PropertyItem
                {
                    Title = !contact.IsNameNull() && !string.IsNullOrEmpty(contact.Name) ? contact.Name : account.BankName,
                    BankName = account.IsBankNameNull() ? string.Empty : account.BankName,
                    BankContactName = contact.IsNameNull() ? string.Empty : contact.Name,
                    BankAddress = TextUtils.JoinWithSeparators(contact.PostalCode, contact.Region, contact.City, contact.Street),
                    AccountDescription = DescribeAccount(account),
                    Balance = FormatAccountBalance(procedure.ProcedureId, account, accountItems, accountData, postedRows, procedure.PeriodEnd)
                };
                item.OpenDate = account.IsOpenDateNull() ? string.Empty : account.OpenDate.ToShortDateString();
                item.CloseDate = closeDate;
                item.Restriction = DescribeAccountRestriction(account, toDate);
                item.Period = FormatPeriod(procedure.PeriodStart, procedure.PeriodEnd);
                item.PeriodStart = procedure.PeriodStart;
                item.PeriodEnd = procedure.PeriodEnd;
                // Turnover is looked up by account id, which therefore has to match the posting
                // tokens used as dictionary keys.
                item.Turnover = FormatPeriodTurnover(procedure.ProcedureId, account.Id, turnovers);
                item.IsMain = account.IsMain;

                string status = string.Empty;
                string statusNote = string.Empty;
                GetAccountStatus(account, ref status, ref statusNote, toDate);
                item.Status = status;
                item.StatusNote = statusNote;

                items.Add(item);
            }

            return items.OrderByDescending(i => i.IsMain).ThenBy(i => i.Title).ToArray();
        }

        private static PropertyItem[] BuildAccountItemsForPeriodFromContext(PersonalPropertyContext context, DateTime? toDate = null)
        {
            var accountSet = context.Valuations;
            var items = new List<PropertyItem>();

            if (accountSet.Entries.Count == 0)
            {
                return items.ToArray();
            }

            var accountData = context.Assets;
            var postedRows = context.Policies;
            IList<PersonalPropertyItem> propertyItems = context.GetPersonalPropertiesForGroup(GroupIds.AccountGroupId);

            var accountItems = new List<AccountItem>();

            // Same turnover selection as the database variant, bounded by the context's procedure
            // period.
            Dictionary<Guid, InternalDataSet.InternalDataRow[]> turnovers = postedRows.Postings
                .Where(r => (r.Count == 1 || r.Count == 3 && r.UnitPrice > decimal.Zero) &&
                            r.IsReadOnly &&
                            r.OrderDate >= context.OwnerLink.PeriodStart &&
                            r.OrderDate <= context.OwnerLink.PeriodEnd &&
                            !r.IsTokenNull())
                .GroupBy(r => r.Token)
                .ToDictionary(g => g.Key, g => g.ToArray());

            foreach (var propertyItem in propertyItems)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(propertyItem.ItemInfo);
                if (accountItem.AccountItemSubGroup == 0 && accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItems.Add(accountItem);
                }
            }

            foreach (var account in accountSet.Entries.Where(a => a.IsOpenDateNull() || !toDate.HasValue || a.OpenDate <= toDate.Value))
            {
                var contact = context.FindSchedule(account.BankContactId);

                string closeDate = string.Empty;
                if (!account.IsClosed && !account.IsArrested)
                {
                    closeDate = StringTable.OpenAccountText();
                }
                else
                {
                    if (!account.IsArrestDateNull())
                    {
                        closeDate = account.ArrestDate.ToShortDateString();
                    }

                    if (!account.IsClosedDateNull())
                    {
                        closeDate = account.ClosedDate.ToShortDateString();
                    }
                }

                var item = new PropertyItem
                {
                    Title = !contact.IsNameNull() && !string.IsNullOrEmpty(contact.Name) ? contact.Name : account.BankName,
                    BankName = account.IsBankNameNull() ? string.Empty : account.BankName,
                    BankContactName = contact.IsNameNull() ? string.Empty : contact.Name,
                    BankAddress = TextUtils.JoinWithSeparators(contact.PostalCode, contact.Region, contact.City, contact.Street),
                    AccountDescription = DescribeAccount(account),
                    Balance = FormatAccountBalance(context, account, accountItems, accountData, postedRows, context.OwnerLink.PeriodEnd)
                };
                item.OpenDate = account.IsOpenDateNull() ? string.Empty : account.OpenDate.ToShortDateString();
                item.CloseDate = closeDate;
                item.Restriction = DescribeAccountRestriction(account, toDate);
                item.Period = FormatPeriod(context.OwnerLink.PeriodStart, context.OwnerLink.PeriodEnd);
                item.PeriodStart = context.OwnerLink.PeriodStart;
                item.PeriodEnd = context.OwnerLink.PeriodEnd;
                item.Turnover = FormatPeriodTurnover(context, account.Id, turnovers);
                item.IsMain = account.IsMain;

                string status = string.Empty;
                string statusNote = string.Empty;
                GetAccountStatus(account, ref status, ref statusNote, toDate);
                item.Status = status;
                item.StatusNote = statusNote;

                items.Add(item);
            }

            return items.OrderByDescending(i => i.IsMain).ThenBy(i => i.Title).ToArray();
        }

        private static string DescribeAccount(AccountSet.AccountEntry account)
        {
            var text = new StringBuilder();

            // The decorated format is used only for a non-empty description that ends with neither
            // string-table suffix. Otherwise the plain format receives the description as is.
            if (!string.IsNullOrEmpty(account.Description) &&
                !account.Description.EndsWith(StringTable.AccountSuffix()) &&
                !account.Description.EndsWith(StringTable.AccountSuffixShort()))
            {
                text.AppendFormat(StringTable.AccountDescriptionFormat(), account.Description);
            }
            else
            {
                text.AppendFormat(StringTable.AccountDescriptionPlainFormat(), account.Description);
            }

            text.AppendFormat(StringTable.AccountNumberFormat(), account.Number);

            long kindValue = account.Kind;
            ItemKind kind;
            // Enum.TryParse on the numeric text leaves kind at its default if parsing fails. A
            // number with no named member matches no case, so no kind text is appended.
            Enum.TryParse(kindValue.ToString(), out kind);

            switch (kind)
            {
                case ItemKind.Primary:
                    text.Append(StringTable.PrimaryKindText());
                    break;
                case ItemKind.Deposit:
                    text.Append(StringTable.DepositKindText());
                    break;
                case ItemKind.Pledge:
                    text.Append(StringTable.PledgeKindText());
                    break;
                case ItemKind.Deleted:
                    text.Append(StringTable.DeletedKindText());
                    break;
            }

            return text.ToString();
        }

        private static string FormatAccountBalance(Guid procedureId, AccountSet.AccountEntry account, List<AccountItem> accountItems,
            AccountDataSet accountData, InternalDataSet postedRows, DateTime? toDate = null)
        {
            // Amounts are shown in plain units by default. Thousands are used when the procedure
            // type is joint ownership and UseHighContrast is set, or when it is not and
            // UseAntialiasing is set.
            int divider = 1;
            string format = StringTable.RublesFormat();

            // The procedure is reloaded on every call, which means once per account. Indexing [0]
            // requires the procedure to exist.
            Guid procedureTypeId = ProcedureService.LoadByIdentifier(procedureId).Procedures[0].ProcedureTypeId;
            if (RecordHelper.IsJointOwnershipInDb(procedureTypeId) && AppConfig.Current().UseHighContrast ||
                !RecordHelper.IsJointOwnershipInDb(procedureTypeId) && AppConfig.Current().UseAntialiasing)
            {
                divider = 1000;
                format = StringTable.ThousandsFormat();
            }

            // The calculation starts from the stored balance, or 0 when it is DBNull.
            double balance = account.IsBalanceNull() ? 0d : account.Balance;

            string relationTypeName = string.Empty;
            // Picks the account-data row whose Email equals a type name: main for Kind 1 or the
            // main flag, deposit for Kind 2, pledge for Kind 3. Other kinds search with an empty
            // string.
            if (!account.IsKindNull() && account.Kind == 1L || account.IsMain)
            {
                relationTypeName = StringTable.MainAccountTypeName();
            }
            else if (!account.IsKindNull() && account.Kind == 2L)
            {
                relationTypeName = StringTable.DepositAccountTypeName();
            }
            else if (!account.IsKindNull() && account.Kind == 3L)
            {
                relationTypeName = StringTable.PledgeAccountTypeName();
            }

            var postings = new List<InternalDataSet.InternalDataRow>();
            var relation = accountData.Accounts.FirstOrDefault(r => r.Email == relationTypeName);

            if (relation != null)
            {
                // Selects postings for that row's AccountId dated on or before toDate. With no
                // toDate the list stays empty and the stored balance is used.
                postings = postedRows.Postings
                    .Where(p => p.ProductId == relation.AccountId && toDate.HasValue && p.OrderDate <= toDate.Value)
                    .ToList();

                foreach (var posting in postings)
                {
                    // A posting adds to the balance when Count 2 postings are locked, Count 1
                    // read-only and Count 3 locked; other Count values always pass. For Kind 3
                    // accounts, a posting with a token must carry this account's id.
                    if ((posting.Count != 2 || posting.IsLocked) &&
                        (posting.Count != 1 || posting.IsReadOnly) &&
                        (posting.Count != 3 || posting.IsLocked) &&
                        (account.IsKindNull() || account.Kind != 3L || posting.IsTokenNull() || account.Id == posting.Token))
                    {
                        balance += (double)posting.UnitPrice;
                    }
                }
            }

            // A zero result with fewer than two selected postings triggers the fallbacks: the
            // property-item balances first, then the procedure's records for this account.
            if (balance == 0d && postings.Count < 2)
            {
                balance = accountItems
                    .Where(i => i.DebtorAccountId == account.Id)
                    .Sum(i => double.Parse(i.Balance.Replace(StringTable.DecimalSeparatorFrom(), StringTable.DecimalSeparatorTo())));

                if (balance == 0d)
                {
                    balance = RecordRepository2.LoadByCategoryAndKind(procedureId, account.Id).Items.Sum(r => r.Amount);
                }
            }

            // The value is divided before formatting. Example: 1234567 with the thousands setting
            // gives 1234.567 passed to ThousandsFormat.
            return string.Format(format, balance / divider);
        }

        private static string FormatAccountBalance(PersonalPropertyContext context, AccountSet.AccountEntry account, List<AccountItem> accountItems,
            AccountDataSet accountData, InternalDataSet postedRows, DateTime? toDate = null)
        {
            int divider = 1;
            string format = StringTable.RublesFormat();

            // The context variant uses IsRestrictedOccupancy in place of the procedure-type lookup
            // when choosing thousands.
            if (context.IsRestrictedOccupancy && AppConfig.Current().UseHighContrast ||
                !context.IsRestrictedOccupancy && AppConfig.Current().UseAntialiasing)
            {
                divider = 1000;
                format = StringTable.ThousandsFormat();
            }

            double balance = account.IsBalanceNull() ? 0d : account.Balance;

            string relationTypeName = string.Empty;
            if (!account.IsKindNull() && account.Kind == 1L || account.IsMain)
            {
                relationTypeName = StringTable.MainAccountTypeName();
            }
            else if (!account.IsKindNull() && account.Kind == 2L)
            {
                relationTypeName = StringTable.DepositAccountTypeName();
            }
            else if (!account.IsKindNull() && account.Kind == 3L)
            {
                relationTypeName = StringTable.PledgeAccountTypeName();
            }

            var postings = new List<InternalDataSet.InternalDataRow>();
            var relation = accountData.Accounts.FirstOrDefault(r => r.Email == relationTypeName);

            if (relation != null)
            {
                postings = postedRows.Postings
                    .Where(p => p.ProductId == relation.AccountId && toDate.HasValue && p.OrderDate <= toDate.Value)
                    .ToList();

                foreach (var posting in postings)
                {
                    if ((posting.Count != 2 || posting.IsLocked) &&
                        (posting.Count != 1 || posting.IsReadOnly) &&
                        (posting.Count != 3 || posting.IsLocked) &&
                        (account.IsKindNull() || account.Kind != 3L || posting.IsTokenNull() || account.Id == posting.Token))
                    {
                        balance += (double)posting.UnitPrice;
                    }
                }
            }

            if (balance == 0d && postings.Count < 2)
            {
                balance = accountItems
                    .Where(i => i.DebtorAccountId == account.Id)
                    .Sum(i => double.Parse(i.Balance.Replace(StringTable.DecimalSeparatorFrom(), StringTable.DecimalSeparatorTo())));

                if (balance == 0d)
                {
                    // The last fallback reads the context's item rows for this account instead of
                    // querying the database.
                    balance = context.GetItemListRows(account.Id).Sum(r => r.Amount);
                }
            }

            return string.Format(format, balance / divider);
        }

        private static string FormatPeriod(DateTime periodStart, DateTime periodEnd)
        {
            // Both period bounds are rendered as short dates in the current culture.
            return string.Format(StringTable.PeriodFormat(), periodStart.ToShortDateString(), periodEnd.ToShortDateString());
        }

        private static string FormatPeriodTurnover(Guid procedureId, Guid accountId, Dictionary<Guid, InternalDataSet.InternalDataRow[]> turnovers)
        {
            int divider = 1;
            string format = StringTable.RublesFormat();

            // The unit choice matches FormatAccountBalance, so balances and turnovers on one row
            // share the same scale.
            Guid procedureTypeId = ProcedureService.LoadByIdentifier(procedureId).Procedures[0].ProcedureTypeId;
            if (RecordHelper.IsJointOwnershipInDb(procedureTypeId) && AppConfig.Current().UseHighContrast ||
                !RecordHelper.IsJointOwnershipInDb(procedureTypeId) && AppConfig.Current().UseAntialiasing)
            {
                divider = 1000;
                format = StringTable.ThousandsFormat();
            }

            // An account with no qualifying postings in the period shows a formatted zero.
            if (!turnovers.ContainsKey(accountId))
            {
                return string.Format(format, 0);
            }

            decimal sum = 0m;
            foreach (var posting in turnovers[accountId])
            {
                sum += posting.UnitPrice;
            }

            // Sums UnitPrice over the account's postings and divides in decimal. Example: 1500 and
            // 2500 in thousands mode give 4.
            return string.Format(format, sum / divider);
        }

        private static string FormatPeriodTurnover(PersonalPropertyContext context, Guid accountId, Dictionary<Guid, InternalDataSet.InternalDataRow[]> turnovers)
        {
            int divider = 1;
            string format = StringTable.RublesFormat();

            // Same scale rule as the context balance, driven by IsRestrictedOccupancy.
            if (context.IsRestrictedOccupancy && AppConfig.Current().UseHighContrast ||
                !context.IsRestrictedOccupancy && AppConfig.Current().UseAntialiasing)
            {
                divider = 1000;
                format = StringTable.ThousandsFormat();
            }

            if (!turnovers.ContainsKey(accountId))
            {
                return string.Format(format, 0);
            }

            decimal sum = 0m;
            foreach (var posting in turnovers[accountId])
            {
                sum += posting.UnitPrice;
            }

            return string.Format(format, sum / divider);
        }

        private static void GetAccountStatus(AccountSet.AccountEntry account, ref string status, ref string statusNote, DateTime? toDate = null)
        {
            // Both outputs are reset first, so earlier ref values never leak into the result.
            status = string.Empty;
            statusNote = string.Empty;

            // Accounts without a kind, or with kind 0, only get an open or closed status from
            // IsClosed.
            if (account.IsKindNull() || account.Kind == 0L)
            {
                status = account.IsClosed ? StringTable.ClosedAccountStatus() : StringTable.OpenAccountStatus();
            }
            else
            {
                // Other kind values are cast to ItemKind. Kinds without a case here, such as
                // Deleted, leave the status empty.
                switch ((ItemKind)account.Kind)
                {
                    case ItemKind.Primary:
                        status = StringTable.PrimaryAccountStatus();
                        // The primary-account note is shown only while the account is neither
                        // closed nor arrested.
                        if (!account.IsClosed && !account.IsArrested)
                        {
                            statusNote = StringTable.PrimaryAccountNote();
                        }

                        break;
                    case ItemKind.Deposit:
                        if (account.IsArrested)
                        {
                            status = StringTable.ArrestedAccountStatus();
                        }
                        else if (account.IsClosed)
                        {
                            status = StringTable.ClosedKindStatus();
                        }
                        else
                        {
                            status = StringTable.DepositAccountStatus();
                            statusNote = StringTable.DepositAccountNote();
                        }

                        break;
                    case ItemKind.Pledge:
                        if (account.IsArrested)
                        {
                            status = StringTable.ArrestedAccountStatus();
                        }
                        else if (account.IsClosed)
                        {
                            status = StringTable.ClosedKindStatus();
                        }
                        else
                        {
                            status = StringTable.PledgeAccountStatus();
                            statusNote = StringTable.PledgeAccountNote();
                        }

                        break;
                }
            }

            // An arrest note replaces any kind note. If the arrest is dated after toDate, the
            // method returns at once, keeping the kind note and skipping the closure check.
            if (account.IsArrested)
            {
                if (account.IsArrestDateNull())
                {
                    statusNote = StringTable.ArrestedNoDateNote();
                }
                else
                {
                    if (toDate.HasValue && account.ArrestDate > toDate.Value)
                    {
                        return;
                    }

                    statusNote = StringTable.ArrestedSinceNote() + account.ArrestDate.ToShortDateString();
                }
            }

            // A closure note replaces any arrest note, so a closed and arrested account shows the
            // closure. A closure dated after toDate returns and keeps the earlier note.
            if (account.IsClosed)
            {
                if (!account.IsClosedDateNull() && toDate.HasValue && account.ClosedDate > toDate.Value)
                {
                    return;
                }

                statusNote = StringTable.ClosedNote();

                if (!account.IsClosedDateNull())
                {
                    statusNote = statusNote + StringTable.Separator() + account.ClosedDate.ToShortDateString();
                }
            }
        }

        private static string DescribeAccountRestriction(AccountSet.AccountEntry account, DateTime? toDate = null)
        {
            // An arrest counts when there is no toDate, no arrest date, or the date is on or
            // before toDate. It takes precedence over closure.
            if (account.IsArrested &&
                (!toDate.HasValue || account.IsArrestDateNull() || account.ArrestDate <= toDate.Value))
            {
                string text = StringTable.ArrestedText();

                // The arrest date is appended only when it is set and later than
                // DateTime.MinValue.
                if (!account.IsArrestDateNull() && account.ArrestDate > DateTime.MinValue)
                {
                    text = text + StringTable.ArrestedSinceText() + account.ArrestDate.ToShortDateString() + StringTable.ClosingBracket();
                }

                return text;
            }

            // A closure is reported under the same date rule when no arrest applied. Otherwise the
            // result is an empty string.
            if (account.IsClosed &&
                (!toDate.HasValue || account.IsClosedDateNull() || account.ClosedDate <= toDate.Value))
            {
                string text = StringTable.ClosedText();

                if (!account.IsClosedDateNull() && account.ClosedDate > DateTime.MinValue)
                {
                    text = text + StringTable.ClosedSinceText() + account.ClosedDate.ToShortDateString() + StringTable.ClosingBracket();
                }

                return text;
            }

            return string.Empty;
        }
    }
}
