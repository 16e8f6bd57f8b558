/*
 * Turns stored ledger rows and owner records into the data objects a printed statement needs.
 * StatementBuilder3 filters ledger rows by date, publication and activity, and returns numbered
 * claims with formatted amounts and a formatted total. When ShowPrintPreview is set, it first
 * merges rows into one claim per description. OwnerDocumentBuilder assembles an Applicant from
 * either a manager row or a contact row, and adds contract and insurance details taken from a JSON
 * registry record. Each builder has two entry points: one reads through repositories from a
 * ManagerProcedureRow, the other reads from a PersonalPropertyContext that already holds the rows.
 */
using GARTARO.DBHelpers;
using AmaCore;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using PersonalPropertyReports;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;

namespace Reports2
{
    /// <summary>
    /// Both public methods follow the same steps: pick a unit scale, filter and order the rows,
    /// build claims, then wrap them in a ClaimBatch. The two private helpers keep the
    /// per-description running sums inside a Hashtable.
    /// </summary>
    internal class StatementBuilder3
    {
        /// <summary>
        /// Reads ledger rows for the record in row.IdentifierValue4 through the shared
        /// DbConnectionManager connection. Passing date sets the cut-off for modified rows; leaving
        /// it out uses the current time.
        /// </summary>
        public static ClaimBatch BuildStatement(ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            Guid recordId = row.IdentifierValue4;
            Guid ownershipTypeId = row.OwnershipTypeId;
            // Amounts are summed in raw units and divided only when formatted, so divisor and
            // format must change together. For example, a total of 2500000 with divisor 1000
            // prints 2500 in the thousands format.
            int divisor = 1000;
            string format = StringTable.ThousandsFormat();
            // && binds tighter than ||, so units (divisor 1) are used when a non-joint ownership
            // has UseAntialiasing off, or a joint ownership has UseHighContrast off. Thousands are
            // kept only when the setting that matches the ownership kind is on.
            if (!RecordHelper.IsJointOwnershipInDb(ownershipTypeId) && !AppConfig.Current().UseAntialiasing || RecordHelper.IsJointOwnershipInDb(ownershipTypeId) && !AppConfig.Current().UseHighContrast)
            {
                divisor = 1;
                format = StringTable.UnitsFormat();
            }
            // The statement period starts at DateValue13 when Column36 has a value, and at
            // DateValue1 otherwise.
            DateTime startDate = row.IsColumn36Null() ? row.DateValue1 : row.DateValue13;
            InternalDataSet data = AccountRepository2.LoadRowsFromReader(DbConnectionManager.Connection, recordId);
            int number = 1;
            // Rows modified after this moment are excluded by the filters below.
            DateTime effectiveDate = !date.HasValue ? DateTime.Now : date.Value;
            decimal total = 0m;
            List<Claim2> claims = new List<Claim2>();
            // With ShowPrintPreview on, rows are merged into one claim per description. Otherwise
            // every qualifying row becomes its own claim.
            if (AppConfig.Current().ShowPrintPreview)
            {
                // Maps each description (or the merged group name) to the running sum of absolute
                // amounts, stored as boxed decimals.
                Hashtable sums = new Hashtable();
                // Holds one note per sum key: the shared note when every row in the group agrees,
                // or an empty string once two rows differ.
                Dictionary<string, string> notes = new Dictionary<string, string>();
                // Keeps rows created on or after startDate that are published. A row also needs
                // Field15 to be null, or ModifiedDate at or before effectiveDate. The rows are
                // processed in creation order.
                foreach (InternalDataSet.FlagRow item in data.FlagTable
                    .Where(r => r.CreatedDate >= startDate && r.IsPublished && (r.IsField15Null() || !r.IsField15Null() && r.ModifiedDate <= effectiveDate))
                    .OrderBy(r => r.CreatedDate))
                {
                    // A null Field13 counts as active, so only rows explicitly marked inactive are
                    // skipped.
                    if (item.IsField13Null() || item.IsActive)
                    {
                        // Drops only rows whose Quantity is 3 and whose Amount is positive. A row
                        // with Quantity 3 and Amount -50 is kept and counts as 50.
                        if (item.Quantity != 3 || !(item.Amount > 0m))
                        {
                            // Stays empty for ordinary rows, so the description is the key. It
                            // becomes the group name when the row's description matches the merged
                            // description, so all such rows share one sum.
                            string mergedKey = string.Empty;
                            if (!item.IsField06Null() && item.Description.Equals(StringTable.MergedDescription()))
                            {
                                mergedKey = StringTable.MergedGroupName();
                                // A Hashtable indexer returns null for a missing key, which is why
                                // this tests for null rather than calling ContainsKey.
                                if (sums[mergedKey] != null)
                                {
                                    // Amounts are always added as absolute values, so credits and
                                    // debits both increase the sum.
                                    AddToTotal(mergedKey, Math.Abs(item.Amount), sums);
                                }
                                else
                                {
                                    sums.Add(mergedKey, Math.Abs(item.Amount));
                                }
                            }
                            else if (sums[item.Description] != null)
                            {
                                // Same accumulation as the merged branch, keyed by the row's own
                                // description.
                                AddToTotal(item.Description, Math.Abs(item.Amount), sums);
                            }
                            else
                            {
                                sums.Add(item.Description, Math.Abs(item.Amount));
                            }
                            // The key expression repeats the choice between mergedKey and
                            // Description, so notes and sums always share keys.
                            if (notes.ContainsKey(mergedKey.Equals(string.Empty) ? item.Description : mergedKey))
                            {
                                // For example, notes "A", then "A", then "B" for one key end as an
                                // empty string. Once cleared, the note stays empty unless a later
                                // row's note is itself empty.
                                if (item.Notes != notes[mergedKey.Equals(string.Empty) ? item.Description : mergedKey])
                                {
                                    notes[mergedKey.Equals(string.Empty) ? item.Description : mergedKey] = string.Empty;
                                }
                            }
                            else if (item.IsField07Null())
                            {
                                // A row with no note still registers the key with an empty note,
                                // so the lookup in the claim loop below finds every sum key.
                                notes.Add(mergedKey.Equals(string.Empty) ? item.Description : mergedKey, string.Empty);
                            }
                            else
                            {
                                // The first row seen for a key sets the note that later rows are
                                // compared against.
                                notes.Add(mergedKey.Equals(string.Empty) ? item.Description : mergedKey, item.Notes);
                            }
                        }
                    }
                }
                // Claim numbers follow the Hashtable's key enumeration order, which the Hashtable
                // does not tie to insertion or creation order.
                foreach (string key in sums.Keys)
                {
                    Claim2 claim = new Claim2();
                    claim.SetNumber(number);
                    // Each group sum is read back through ToDecimal and scaled by divisor only for
                    // display.
                    claim.SetAmount(string.Format(format, ToDecimal(sums[key]) / divisor));
                    claim.SetName(key);
                    claim.SetComment(notes[key]);
                    claims.Add(claim);
                    // The total takes the unscaled sum and is divided once at the end, so rounding
                    // happens once, not per claim.
                    total += ToDecimal(sums[key]);
                    number++;
                }
            }
            else
            {
                // The filter here skips the IsField15Null guard, so any row with Field15 set is
                // compared on ModifiedDate directly.
                foreach (InternalDataSet.FlagRow item in data.FlagTable
                    .Where(r => r.CreatedDate >= startDate && r.IsPublished && (r.IsField15Null() || r.ModifiedDate <= effectiveDate))
                    .OrderBy(r => r.CreatedDate))
                {
                    if (item.IsField13Null() || item.IsActive)
                    {
                        if (item.Quantity != 3 || !(item.Amount > 0m))
                        {
                            // Itemised claims show the absolute amount, matching what is added to
                            // the total.
                            total += Math.Abs(item.Amount);
                            Claim2 claim = new Claim2();
                            claim.SetNumber(number);
                            claim.SetAmount(string.Format(format, Math.Abs(item.Amount) / divisor));
                            // Only itemised claims carry a note, taken from Category. Grouped
                            // claims leave the note unset.
                            claim.SetNote(item.Category);
                            claim.SetName(!item.IsField06Null() ? item.Description : string.Empty);
                            claim.SetComment(!item.IsField07Null() ? item.Notes : string.Empty);
                            claims.Add(claim);
                            number++;
                        }
                    }
                }
            }
            // The batch gets an array copy of the claims, and the total uses the same format and
            // divisor as every claim amount.
            ClaimBatch batch = new ClaimBatch();
            batch.SetClaims(claims.ToArray());
            batch.SetTotal(string.Format(format, total / divisor));
            return batch;
        }

        /// <summary>
        /// Works like BuildStatement but reads rows already held by the context instead of loading
        /// them. Its scale defaults to units and switches to thousands only when the context
        /// reports tenancy eligibility.
        /// </summary>
        public static ClaimBatch BuildStatementFromRecord(PersonalPropertyContext context, DateTime? date = null)
        {
            int divisor = 1;
            string format = StringTable.UnitsFormat();
            if (context.IsEligibleForTenancy())
            {
                divisor = 1000;
                format = StringTable.ThousandsFormat();
            }
            // The statement period starts at the context's valuation date. Only OrderDate values
            // on or after it qualify.
            DateTime startDate = context.ValuationDate();
            IEnumerable<InternalDataSet.InternalDataRow> items = context.GetActivePolicyItems();
            // Defaults to the current time when no date is passed, as in BuildStatement.
            DateTime effectiveDate = date.HasValue ? date.GetValueOrDefault() : DateTime.Now;
            int number = 1;
            decimal total = 0m;
            List<Claim2> claims = new List<Claim2>();
            // The grouping and itemising branches mirror BuildStatement. Here UnitPrice plays the
            // role of Amount, Count of Quantity, Path of Notes, and Code of Category.
            if (AppConfig.Current().ShowPrintPreview)
            {
                Hashtable sums = new Hashtable();
                Dictionary<string, string> paths = new Dictionary<string, string>();
                // Rows must be locked and have an OrderDate no earlier than startDate. They must
                // also have no UpdatedAt, or an UpdatedAt at or before effectiveDate.
                foreach (InternalDataSet.InternalDataRow item in items
                    .Where(r => r.OrderDate >= startDate && r.IsLocked && (r.IsUpdatedAtNull() || !r.IsUpdatedAtNull() && r.UpdatedAt <= effectiveDate))
                    .OrderBy(r => r.OrderDate))
                {
                    // A null IsVisible counts as visible.
                    if (item.IsVisibleNull() || item.IsVisible)
                    {
                        // Skips rows with Count 3 and a positive UnitPrice.
                        if (item.Count != 3 || !(item.UnitPrice > 0m))
                        {
                            string mergedKey = string.Empty;
                            if (!item.IsDescriptionNull() && item.Description.Equals(StringTable.MergedDescription()))
                            {
                                mergedKey = StringTable.MergedGroupName();
                                if (sums[mergedKey] != null)
                                {
                                    AddToTotal(mergedKey, Math.Abs(item.UnitPrice), sums);
                                }
                                else
                                {
                                    sums.Add(mergedKey, Math.Abs(item.UnitPrice));
                                }
                            }
                            else if (sums[item.Description] != null)
                            {
                                AddToTotal(item.Description, Math.Abs(item.UnitPrice), sums);
                            }
                            else
                            {
                                sums.Add(item.Description, Math.Abs(item.UnitPrice));
                            }
                            // Paths are merged the way notes are in BuildStatement. Differing
                            // paths for one key leave an empty comment.
                            if (paths.ContainsKey(mergedKey.Equals(string.Empty) ? item.Description : mergedKey))
                            {
                                if (item.Path != paths[mergedKey.Equals(string.Empty) ? item.Description : mergedKey])
                                {
                                    paths[mergedKey.Equals(string.Empty) ? item.Description : mergedKey] = string.Empty;
                                }
                            }
                            else if (item.IsPathNull())
                            {
                                paths.Add(mergedKey.Equals(string.Empty) ? item.Description : mergedKey, string.Empty);
                            }
                            else
                            {
                                paths.Add(mergedKey.Equals(string.Empty) ? item.Description : mergedKey, item.Path);
                            }
                        }
                    }
                }
                // Numbering again follows the Hashtable's key order.
                foreach (string key in sums.Keys)
                {
                    Claim2 claim = new Claim2();
                    claim.SetNumber(number);
                    claim.SetAmount(string.Format(format, ToDecimal(sums[key]) / divisor));
                    claim.SetName(key);
                    claim.SetComment(paths[key]);
                    claims.Add(claim);
                    total += ToDecimal(sums[key]);
                    number++;
                }
            }
            else
            {
                // Here rows with an UpdatedAt value are compared on it directly.
                foreach (InternalDataSet.InternalDataRow item in items
                    .Where(r => r.OrderDate >= startDate && r.IsLocked && (r.IsUpdatedAtNull() || r.UpdatedAt <= effectiveDate))
                    .OrderBy(r => r.OrderDate))
                {
                    if (item.IsVisibleNull() || item.IsVisible)
                    {
                        if (item.Count != 3 || !(item.UnitPrice > 0m))
                        {
                            total += Math.Abs(item.UnitPrice);
                            Claim2 claim = new Claim2();
                            claim.SetNumber(number);
                            claim.SetAmount(string.Format(format, Math.Abs(item.UnitPrice) / divisor));
                            // Itemised claims take their note from the row's Code.
                            claim.SetNote(item.Code);
                            claim.SetName(!item.IsDescriptionNull() ? item.Description : string.Empty);
                            claim.SetComment(!item.IsPathNull() ? item.Path : string.Empty);
                            claims.Add(claim);
                            number++;
                        }
                    }
                }
            }
            // The total is divided once by the same divisor used for each claim.
            ClaimBatch batch = new ClaimBatch();
            batch.SetClaims(claims.ToArray());
            batch.SetTotal(string.Format(format, total / divisor));
            return batch;
        }

        /// <summary>
        /// Adds amount to the sum stored under key by reading the boxed value back through its
        /// string form. The key must already exist, because sums[key].ToString() is called on it.
        /// </summary>
        private static void AddToTotal(string key, decimal amount, Hashtable sums)
        {
            // TryParse always overwrites this initial 0.00, so the scale given here never reaches
            // the result.
            decimal current = new decimal(0, 0, 0, false, 2);
            // Commas are turned into dots so a decimal printed in a comma-separated culture still
            // parses under the invariant culture. For example, a stored 12.5 printed as "12,5"
            // becomes "12.5", and adding 3 stores 15.5. If parsing fails, current is zero and only
            // amount is stored.
            decimal.TryParse(sums[key].ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out current);
            current += amount;
            sums[key] = current;
        }

        /// <summary>
        /// Converts a boxed Hashtable sum back to a decimal, using the same string round trip as
        /// AddToTotal.
        /// </summary>
        private static decimal ToDecimal(object value)
        {
            decimal result = new decimal(0, 0, 0, false, 2);
            // A string that fails to parse yields zero rather than an exception.
            decimal.TryParse(value.ToString().Replace(',', '.'), NumberStyles.Any, CultureInfo.InvariantCulture, out result);
            return result;
        }
    }

    /// <summary>
    /// Both methods fill the same Applicant fields. They differ only in where the manager or
    /// contact row comes from and how the declension gets its connection.
    /// </summary>
    public class OwnerDocumentBuilder
    {
        /// <summary>
        /// Uses the manager branch when Column08 is null and the contact branch otherwise. The
        /// contract and insurance fields are filled only when the row carries registry owner JSON.
        /// </summary>
        public static Applicant BuildOwnerDocument(ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            // Stays empty in the contact branch and when HideOwnershipKind is set.
            string ownershipKind = string.Empty;
            string contractName = null;
            string contractNumber = null;
            string contractDate = null;
            // Created up front so the Applicant always gets an insurance object, even when there
            // is no registry record.
            AddressInfo insurance = new AddressInfo();
            ManagerDataSet.ManagerRow manager;
            string fullName;
            string initials;
            string accusativeName;
            string address;
            if (row.IsColumn08Null())
            {
                // Takes the first manager row returned for ManagerId, so the lookup must yield at
                // least one row.
                manager = DebtorRepository2.LoadManagers(row.ManagerId).Managers[0];
                // The declension result feeds only the accusative full name below.
                DeclensionFIOInfo declension = FioDeclension.Decline(manager);
                fullName = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                initials = TextUtils.FormatNameInitials(manager.Column02, manager.Column04, manager.Column03);
                accusativeName = DeclensionExtensions.DeclineFullName(declension, Padezh.Accusative);
                // The ownership type name is lowercased before being declined into the accusative
                // case for use in running text.
                if (!row.HideOwnershipKind)
                {
                    ownershipKind = TextUtils.DeclinePhrase(RecordHelper.GetOwnershipName(row.OwnershipTypeId).ToLower(), Padezh.Accusative);
                }
                // Column29 selects the address source. 0 joins columns 07, 06, 08 and 09; 1 joins
                // columns 22, 21, 23 and 24; 2 uses Column25 as it is; any other value leaves the
                // address empty.
                switch (manager.Column29)
                {
                    case 0:
                        address = TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, TextUtils.JoinMode.Standard);
                        break;
                    case 1:
                        address = TextUtils.JoinParts(manager.Column22, manager.Column21, manager.Column23, manager.Column24, TextUtils.JoinMode.Standard);
                        break;
                    case 2:
                        address = manager.Column25;
                        break;
                    default:
                        address = string.Empty;
                        break;
                }
            }
            else
            {
                // Loads contacts by IdentifierValue3 and uses the first one returned.
                BankContactCollection.ContactRow contact = AddressRepository.LoadByKey(row.IdentifierValue3, null, null).Contacts[0];
                fullName = TextUtils.FormatPersonName(contact.FirstName, contact.Patronymic, contact.Surname);
                initials = TextUtils.FormatNameInitials(contact.FirstName, contact.Patronymic, contact.Surname);
                // Only contacts in the Person2 group get a declined accusative name. The last
                // argument passes !IsFemale as the gender flag.
                if (contact.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    accusativeName = TitleDeclensionFormatter.Decline(contact.Surname, contact.FirstName, contact.Patronymic, Padezh.Accusative, !contact.IsFemale, null);
                }
                else
                {
                    // Other contacts are named by their initials form, or by the full name when
                    // that form is empty.
                    accusativeName = string.IsNullOrEmpty(initials) ? fullName : initials;
                }
                address = TextUtils.JoinParts(contact.AddressPart1, contact.AddressPart2, contact.AddressPart3, contact.AddressPart4, TextUtils.JoinMode.Standard);
            }
            // When the registry JSON is absent, the contract name, number and date stay null and
            // insurance stays an empty AddressInfo.
            if (!row.IsRegistryOwnerNull())
            {
                // Newtonsoft.Json maps the stored JSON onto RegistryOwner by property name.
                RegistryOwner owner = JsonConvert.DeserializeObject<RegistryOwner>(row.RegistryOwnerJson);
                contractName = owner.OwnerContractName;
                contractNumber = owner.OwnerContractNumber;
                DateTime? contractDateValue = owner.OwnerContractDate;
                // The date is rendered with ToShortDateString, so its text depends on the current
                // culture.
                contractDate = !contractDateValue.HasValue ? null : contractDateValue.Value.ToShortDateString();
                // Holds only the insurance details that are present: name, prefixed number, and
                // date wrapped in prefix and suffix, in that order.
                List<string> insuranceParts = new List<string>();
                if (!string.IsNullOrEmpty(owner.InsuranceContractName))
                {
                    insuranceParts.Add(owner.InsuranceContractName);
                }
                if (!string.IsNullOrEmpty(owner.InsuranceContractNumber))
                {
                    insuranceParts.Add(StringTable.NumberPrefix() + owner.InsuranceContractNumber);
                }
                contractDateValue = owner.InsuranceContractDate;
                if (contractDateValue.HasValue)
                {
                    insuranceParts.Add(StringTable.DatePrefix() + contractDateValue.Value.ToShortDateString() + StringTable.DateSuffix());
                }
                // The parts are joined with the list separator and closed with the terminator.
                // When no part is present, the value is null rather than a lone terminator.
                insurance.SetCountry(insuranceParts.Count > 0 ? string.Join(StringTable.ListSeparator(), insuranceParts) + StringTable.ListTerminator() : null);
                // The insurance company name is stored separately from the joined contract text.
                insurance.SetLine1(owner.InsuranceСompanyName);
            }
            Applicant applicant = new Applicant();
            applicant.SetAccusativeName(accusativeName);
            applicant.SetInitials(initials);
            applicant.SetFullName(fullName);
            applicant.SetOwnershipKind(ownershipKind);
            applicant.SetAddress(address);
            applicant.SetContractName(contractName);
            applicant.SetContractNumber(contractNumber);
            applicant.SetContractDate(contractDate);
            applicant.SetInsurance(insurance);
            return applicant;
        }

        /// <summary>
        /// Builds the same Applicant as BuildOwnerDocument from rows the context already holds,
        /// reading every ownership flag through context.OwnerLink().
        /// </summary>
        public static Applicant BuildOwnerDocumentFromRecord(PersonalPropertyContext context)
        {
            string ownershipKind = string.Empty;
            string contractName = null;
            string contractNumber = null;
            string contractDate = null;
            AddressInfo insurance = new AddressInfo();
            ManagerDataSet.ManagerRow manager;
            DeclensionFIOInfo declension;
            string fullName;
            string initials;
            string accusativeName;
            string address;
            // The Column08 test chooses between the manager and contact branches, as in
            // BuildOwnerDocument.
            if (context.OwnerLink().IsColumn08Null())
            {
                // The manager comes from the context, not from a repository query.
                manager = context.AccountLink();
                // The connection is opened only for the declension call and is disposed as soon as
                // the using block ends.
                using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    declension = FioDeclension.Decline(manager, connection);
                }
                fullName = TextUtils.FormatPersonName(manager.Column02, manager.Column04, manager.Column03);
                initials = TextUtils.FormatNameInitials(manager.Column02, manager.Column04, manager.Column03);
                accusativeName = DeclensionExtensions.DeclineFullName(declension, Padezh.Accusative);
                if (!context.OwnerLink().HideOwnershipKind)
                {
                    ownershipKind = TextUtils.DeclinePhrase(RecordHelper.GetOwnershipName(context.OwnerLink().OwnershipTypeId).ToLower(), Padezh.Accusative);
                }
                switch (manager.Column29)
                {
                    case 0:
                        address = TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, TextUtils.JoinMode.Standard);
                        break;
                    case 1:
                        address = TextUtils.JoinParts(manager.Column22, manager.Column21, manager.Column23, manager.Column24, TextUtils.JoinMode.Standard);
                        break;
                    case 2:
                        address = manager.Column25;
                        break;
                    default:
                        address = string.Empty;
                        break;
                }
            }
            else
            {
                // The contact is looked up in the context by the owner link's IdentifierValue3.
                BankContactCollection.ContactRow contact = context.FindSchedule(context.OwnerLink().IdentifierValue3);
                fullName = TextUtils.FormatPersonName(contact.FirstName, contact.Patronymic, contact.Surname);
                initials = TextUtils.FormatNameInitials(contact.FirstName, contact.Patronymic, contact.Surname);
                if (contact.GroupId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    accusativeName = TitleDeclensionFormatter.Decline(contact.Surname, contact.FirstName, contact.Patronymic, Padezh.Accusative, !contact.IsFemale, null);
                }
                else
                {
                    accusativeName = string.IsNullOrEmpty(initials) ? fullName : initials;
                }
                address = TextUtils.JoinParts(contact.AddressPart1, contact.AddressPart2, contact.AddressPart3, contact.AddressPart4, TextUtils.JoinMode.Standard);
            }
            // The registry handling matches BuildOwnerDocument but reads the JSON from the owner
            // link.
            if (!context.OwnerLink().IsRegistryOwnerNull())
            {
                RegistryOwner owner = JsonConvert.DeserializeObject<RegistryOwner>(context.OwnerLink().RegistryOwnerJson);
                contractName = owner.OwnerContractName;
                contractNumber = owner.OwnerContractNumber;
                DateTime? contractDateValue = owner.OwnerContractDate;
                contractDate = !contractDateValue.HasValue ? null : contractDateValue.Value.ToShortDateString();
                List<string> insuranceParts = new List<string>();
                if (!string.IsNullOrEmpty(owner.InsuranceContractName))
                {
                    insuranceParts.Add(owner.InsuranceContractName);
                }
                if (!string.IsNullOrEmpty(owner.InsuranceContractNumber))
                {
                    insuranceParts.Add(StringTable.NumberPrefix() + owner.InsuranceContractNumber);
                }
                contractDateValue = owner.InsuranceContractDate;
                if (contractDateValue.HasValue)
                {
                    insuranceParts.Add(StringTable.DatePrefix() + contractDateValue.Value.ToShortDateString() + StringTable.DateSuffix());
                }
                insurance.SetCountry(insuranceParts.Count > 0 ? string.Join(StringTable.ListSeparator(), insuranceParts) + StringTable.ListTerminator() : null);
                insurance.SetLine1(owner.InsuranceСompanyName);
            }
            Applicant applicant = new Applicant();
            applicant.SetAccusativeName(accusativeName);
            applicant.SetInitials(initials);
            applicant.SetFullName(fullName);
            applicant.SetOwnershipKind(ownershipKind);
            applicant.SetAddress(address);
            applicant.SetContractName(contractName);
            applicant.SetContractNumber(contractNumber);
            applicant.SetContractDate(contractDate);
            applicant.SetInsurance(insurance);
            return applicant;
        }
    }
}
