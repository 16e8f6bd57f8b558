/*
 * Writes the data of one procedure to a caller-supplied XmlWriter as a long run of XML elements.
 * The procedure, its debtor, contacts, creditor registry, accounts, asset groups, correspondence
 * and demands are all written in one pass. ExportDocument fixes the order of the sections, and
 * that order is the element order in the output. Each Write method loads its own data from a
 * repository, writes rows through XmlTableHelper and usually wraps them in a named element, then
 * flushes. ReportFlags decide which optional sections get real content and which get an empty
 * placeholder element. Enabled() decides whether detail fields are nulled before rows are written.
 * One creditor registry dataset is loaded once and shared by the hierarchy section and the
 * filtered records section.
 */
namespace App.Storage {
    using GARTARO.EFRSB.DB.DAO;
    using GARTARO.EFRSB.DB.Datasets;
    using App.Appointments;
    using App.Data4;
    using App.Messages;
    using App.Resources;
    using AppointmentSync;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;
    using Microsoft.VisualBasic.CompilerServices;
    using Newtonsoft.Json;
    using PersonalPropertyReports;
    using Reporting2;
    using OBVEVO.Domain.Declension;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Xml;

    /// <summary>
    /// Every member is static, so the class is only a container for export routines, and the
    /// attribute exposes the public type to COM clients.
    /// </summary>
    [ComVisible(true)]
    public class XmlExporter {
        /// <summary>
        /// Used only as the default namespace of WriteNamedEmptyElement; every call inside this
        /// class passes StringTable.SectionNotExportedText() instead, so this default applies only
        /// to outside callers that omit the argument.
        /// </summary>
        private const string SectionNotExported = "Раздел не экспортировался";

        /// <summary>
        /// Writes every section in a fixed order and reports progress through the optional callback
        /// as a message plus an integer, which is 0 or 7 in the calls here. A null progress simply
        /// skips reporting. Reordering the calls reorders the XML, because nothing is buffered or
        /// sorted. Several sections report progress only when their flag is set, but their Write
        /// method is still called either way so that a placeholder element is emitted.
        /// </summary>
        public static void ExportDocument(XmlWriter writer, ReportFlags flags, Guid procedureId, Guid debtorId, Guid typeId, bool includeEntries, string dataSetName, Action<string, int> progress = null) {
            if (progress != null) {
                progress(StringTable.ProgressProcedureStart(), 0);
            }
            // Closed at once, so the sections that follow are written as its siblings, not as its
            // children; dataSetName becomes the namespace of this element.
            WriteEmptyElement(writer, dataSetName);
            // The code expects the lookup to return at least one row, since index 0 is read
            // without a check here and again for DebtorId near the end.
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            // The flag is set on the loaded row just before it is written, so the exported row
            // carries 1 whatever was stored.
            procedures.Procedures[0].ExportFlag = 1;
            // When Enabled() is false, Column23 is nulled on the in-memory row so that it is
            // omitted from the written procedure row; the same rule hides detail fields in most
            // later sections.
            if (!flags.Enabled()) {
                procedures.Procedures[0].SetColumn23ToNull();
            }
            WriteRecordTable(writer, procedures);
            if (progress != null) {
                progress(StringTable.ProgressProcedureDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressDebtorStart(), 7);
            }
            // Chooses between the adjusted debtor output and the plain debtor output, based on
            // whether typeId is a joint-ownership type.
            WriteByCondition(writer, debtorId, typeId);
            if (progress != null) {
                progress(StringTable.ProgressDebtorDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressProcedureStart(), 7);
            }
            WriteCategoryTable(writer, procedureId);
            if (progress != null) {
                progress(StringTable.ProgressProcedureDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressStatusStart(), 7);
            }
            WriteStatusTable(writer, debtorId);
            if (progress != null) {
                progress(StringTable.ProgressStatusDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressRelatedStart(), 7);
            }
            WriteRelatedRows(writer, flags, debtorId);
            if (progress != null) {
                progress(StringTable.ProgressRelatedDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressItemsStart(), 7);
            }
            // Builds the contact set before writing it. BuildLinkedItems reloads the debtor and
            // the procedure itself, so the in-memory edits made above do not reach it.
            BankContactCollection items = BuildLinkedItems(flags, typeId, debtorId, procedureId);
            WriteItemTable(writer, items);
            if (progress != null) {
                progress(StringTable.ProgressItemsDone(), 0);
            }
            if (progress != null) {
                // This step gets a start message only, with no matching done message, and it is
                // also reported when the merged groups are empty and nothing is written.
                progress("Получение заявок на BarcodeProcessor и BarcodeTextCleaner", 7);
            }
            WriteMergedDataSets(writer);
            if (progress != null) {
                progress(StringTable.ProgressCatalogStart(), 7);
            }
            WriteCatalogTable(writer);
            if (progress != null) {
                progress(StringTable.ProgressCatalogDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressMetaStart(), 7);
            }
            WriteMetaTable(writer);
            if (progress != null) {
                progress(StringTable.ProgressMetaDone(), 0);
            }
            if (progress != null) {
                progress("Получение бланков сообщений на вид сообщений", 7);
            }
            // The registry is loaded and then filled further on the connection before use; both
            // WriteSectionIfEnabled and WriteConditionalRecords read this same dataset.
            CreditorRegistryDataSet registry = AmountQueries.LoadByIdFiltered(procedureId, false, null);
            DataSetLoader2.LoadDataSetOnConnection(procedureId, registry, null);
            if (flags.Locked() && (progress != null)) {
                progress(StringTable.ProgressHierarchyStart(), 0);
            }
            // When Locked() is set, the hierarchy also writes the related ledger tables. This is
            // why WriteConditionalRecords skips them in that case.
            WriteSectionIfEnabled(writer, flags, registry, procedureId, includeEntries);
            if (flags.Locked() && (progress != null)) {
                progress(StringTable.ProgressHierarchyDone(), 0);
            }
            if (flags.Visible() && (progress != null)) {
                progress(StringTable.ProgressRecordsStart(), 0);
            }
            WriteConditionalRecords(writer, flags, registry, procedureId);
            if (flags.Visible() && (progress != null)) {
                progress(StringTable.ProgressRecordsDone(), 0);
            }
            if (flags.Required() && (progress != null)) {
                progress(StringTable.ProgressNestedStart(), 7);
            }
            WriteSectionOrFallback(writer, flags, procedureId);
            if (flags.Required() && (progress != null)) {
                progress(StringTable.ProgressNestedDone(), 0);
            }
            if (flags.Archived() && (progress != null)) {
                progress(StringTable.ProgressGroupedStart(), 7);
            }
            WriteConditionalSection(writer, flags, procedureId, typeId);
            if (flags.Archived() && (progress != null)) {
                progress(StringTable.ProgressGroupedDone(), 0);
            }
            if (flags.Exported() && (progress != null)) {
                progress(StringTable.ProgressMergedStart(), 7);
            }
            WriteOptionalBlock(writer, flags, procedureId);
            if (flags.Exported() && (progress != null)) {
                progress(StringTable.ProgressMergedDone(), 0);
            }
            if (progress != null) {
                progress("Получение соглашений с кредиторами", 7);
            }
            // The claims table needs all three conditions. Unlike most optional sections, nothing
            // at all is written when the conditions fail, not even a placeholder.
            if (flags.Archived() && flags.Visible() && ClaimLinkService.IsClaimActive(typeId, null)) {
                if (progress != null) {
                    progress(StringTable.ProgressClaimsStart(), 0);
                }
                WriteSimpleTable(writer, procedureId);
                if (progress != null) {
                    progress(StringTable.ProgressClaimsDone(), 0);
                }
            }
            if (flags.Printable() && (progress != null)) {
                progress(StringTable.ProgressMultiStart(), 7);
            }
            WriteOptionalMultiSection(writer, flags, procedureId);
            if (flags.Printable() && (progress != null)) {
                progress(StringTable.ProgressMultiDone(), 0);
            }
            if (progress != null) {
                progress(StringTable.ProgressLookupStart(), 7);
            }
            // Uses the DebtorId stored on the procedure row, not the debtorId argument, so the two
            // can point to different debtors.
            WriteLookupSection(writer, procedures.Procedures[0].DebtorId);
            if (progress != null) {
                progress(StringTable.ProgressLookupDone(), 0);
            }
            // Written only under Locked(), and with no placeholder otherwise.
            if (flags.Locked()) {
                if (progress != null) {
                    progress(StringTable.ProgressJoinedStart(), 0);
                }
                WriteJoinedSection(writer, procedureId);
                if (progress != null) {
                    progress(StringTable.ProgressJoinedDone(), 0);
                }
            }
            if (progress != null) {
                progress(StringTable.ProgressDemandsStart(), 0);
            }
            WriteDemandList(writer, flags, procedureId);
            if (progress != null) {
                progress(StringTable.ProgressDemandsDone(), 0);
            }
        }

        /// <summary>
        /// Writes an empty element name in namespace ns and flushes. The optional sections use it
        /// as the marker for a section left out, with the placeholder text passed as the namespace
        /// URI.
        /// </summary>
        public static void WriteNamedEmptyElement(XmlWriter writer, string name, string ns = SectionNotExported) {
            writer.WriteStartElement(name, ns);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// The element name always comes from StringTable.DataSetNameElement(); only the namespace
        /// varies.
        /// </summary>
        public static void WriteEmptyElement(XmlWriter writer, string ns) {
            writer.WriteStartElement(StringTable.DataSetNameElement(), ns);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Writes the procedure rows with no wrapping element, so they sit directly at the level
        /// where the writer is.
        /// </summary>
        public static void WriteRecordTable(XmlWriter writer, ManagerProcedureDataSet procedures) {
            XmlTableHelper.WriteTableRows(writer, procedures.Procedures);
        }

        /// <summary>
        /// Wraps the debtor's family members in a section element. When no rows exist, it writes an
        /// empty element named after the table instead, so readers still find a marker inside the
        /// wrapper.
        /// </summary>
        public static void WriteLookupSection(XmlWriter writer, Guid id) {
            writer.WriteStartElement(StringTable.LookupSectionElement());
            DebtorFamilyRepository repository = new DebtorFamilyRepository(DbConnectionManager.Connection);
            DebtorFamilyDataSet family = repository.GetTableByDebtor(id, null);
            if (family.Members.RowCount > 0) {
                XmlTableHelper.WriteTableRows(writer, family.Members);
            } else {
                WriteNamedEmptyElement(writer, family.Members.TableName, StringTable.SectionNotExportedText());
            }
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Same shape as WriteLookupSection: a wrapper element holding either the reference rows or
        /// an empty, table-named placeholder when the procedure has none.
        /// </summary>
        public static void WriteJoinedSection(XmlWriter writer, Guid id) {
            writer.WriteStartElement(StringTable.JoinedSectionElement());
            RecordReferenceSet references = RecordStore.LoadRecordReference(id, DbConnectionManager.Connection, null);
            if (references.References.RowCount > 0) {
                XmlTableHelper.WriteTableRows(writer, references.References);
            } else {
                WriteNamedEmptyElement(writer, references.References.TableName, StringTable.SectionNotExportedText());
            }
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Both branches write the debtor rows without a wrapper. Only the joint-ownership branch
        /// adjusts fields and may add the name-declension block first.
        /// </summary>
        public static void WriteByCondition(XmlWriter writer, Guid debtorId, Guid typeId) {
            if (RecordHelper.IsJointOwnershipInDb(typeId)) {
                WriteFirstRecordSection(writer, debtorId);
            } else {
                WriteTableByGuid(writer, debtorId);
            }
        }

        /// <summary>
        /// Loads the debtor and rewrites some text fields on the first row before writing the
        /// table. The change is made to the in-memory row only, so the output differs from what the
        /// repository holds.
        /// </summary>
        public static void WriteFirstRecordSection(XmlWriter writer, Guid id) {
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(id);
            // FirstOrDefault gives null when the debtor is not found, and the next line would then
            // fail, so a row is required.
            DebtorTable.DebtorRow debtor = debtors.Debtors.FirstOrDefault();
            // Each odd-numbered text field takes the value of the next even one, for example
            // TextValue1 gets TextValue2. The pairs are written as they are after this step.
            debtor.TextValue1 = debtor.TextValue2;
            debtor.TextValue3 = debtor.TextValue4;
            debtor.TextValue5 = debtor.TextValue6;
            // The declension element, when present, is written before the debtor rows.
            if (!debtor.IsManagerIdNull()) {
                WriteFioDeclensionJson(writer, debtor.ManagerId);
            }
            XmlTableHelper.WriteTableRows(writer, debtors.Debtors);
        }

        /// <summary>
        /// Writes the debtor rows unchanged, with no wrapper.
        /// </summary>
        public static void WriteTableByGuid(XmlWriter writer, Guid id) {
            XmlTableHelper.WriteTableRows(writer, DebtorRepository.LoadDebtorDefault(id).Debtors);
        }

        /// <summary>
        /// Contracts of the procedure, wrapped in a category element.
        /// </summary>
        public static void WriteCategoryTable(XmlWriter writer, Guid id) {
            writer.WriteStartElement(StringTable.CategoryTableElement());
            XmlTableHelper.WriteTableRows(writer, ContractRepository.LoadContractSet(id, null).Contracts);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Claimant rows for the id, wrapped in a status element; BuildLinkedItems reads the same
        /// rows to collect claimant contacts.
        /// </summary>
        public static void WriteStatusTable(XmlWriter writer, Guid id) {
            writer.WriteStartElement(StringTable.StatusTableElement());
            XmlTableHelper.WriteTableRows(writer, DataSync.RecordRepository.LoadByIdOnConnection(id, null).Claimants);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Writes each account entry row one by one, so that detail fields can be nulled per row
        /// when Enabled() is false before it is serialized.
        /// </summary>
        public static void WriteRelatedRows(XmlWriter writer, ReportFlags flags, Guid id) {
            writer.WriteStartElement(StringTable.RelatedRowsElement());
            AccountSet entries = EntryRepository.LoadById(id, null);
            foreach (AccountSet.AccountEntry entry in entries.Entries) {
                if (!flags.Enabled()) {
                    entry.SetDetailsNull();
                }
                XmlTableHelper.WriteNamedRow(writer, entries.Entries.Columns, entry, entries.Entries.TableName);
            }
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Adds a block with the manager id and the declension data serialized to JSON by Json.NET,
        /// embedded as element text.
        /// </summary>
        public static void WriteFioDeclensionJson(XmlWriter writer, Guid managerId) {
            DeclensionFIOInfo info = RepositoryFactory.CreateRepository(DbConnectionManager.Connection).LoadDeclension(managerId, null);
            // When no declension is found, nothing is written, not even an empty element.
            if (info != null) {
                writer.WriteStartElement(StringTable.FioDeclensionElement());
                string json = JsonConvert.SerializeObject(info);
                writer.WriteElementString(StringTable.ManagerIdElement(), managerId.ToString());
                writer.WriteElementString(StringTable.JsonContentElement(), json);
                writer.WriteEndElement();
                writer.Flush();
            }
        }

        /// <summary>
        /// Makes a new row in the target table and copies all column values from a row of another
        /// dataset. The returned row is detached, so the caller decides whether to add it after the
        /// duplicate check.
        /// </summary>
        private static BankContactCollection.ContactRow CopyContact(BankContactCollection items, BankContactCollection.ContactRow source) {
            BankContactCollection.ContactRow row = items.Contacts.NewContactRow();
            row.ItemArray = source.ItemArray;
            return row;
        }

        /// <summary>
        /// Starts from the contacts returned by the parameterized query, then adds every contact
        /// referenced by the debtor's three address ids, the debtor's account entries, several
        /// procedure fields and the claimants. Contacts are kept unique by Id. When Enabled() is
        /// false, every added row has its details nulled. Most branches read Contacts[0] of a key
        /// lookup without checking, so each referenced key must resolve to a row. Only the
        /// AddressId2, IdentifierValue1 and Column38 branches test for an empty result first.
        /// </summary>
        public static BankContactCollection BuildLinkedItems(ReportFlags flags, Guid typeId, Guid debtorId, Guid procedureId) {
            BankContactCollection items = AddressRepository.LoadWithParameters(new BankContactCollection(), typeId, debtorId, string.Empty, new ArrayList(), true);
            DebtorTable debtors = DebtorRepository.LoadDebtorDefault(debtorId);
            DebtorTable.DebtorRow debtor = debtors.Debtors[0];

            if (!debtors.Debtors[0].IsAddressId1Null()) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(debtors.Debtors[0].AddressId1, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                // The copy is made before the duplicate test. For example, if AddressId1 is A and
                // A is already in items, the copy is dropped and nothing changes.
                if (!items.Contacts.Any(x => x.Id == row.Id)) {
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                }
            }

            // This branch tests for a duplicate before querying, so a contact already present
            // costs no lookup.
            if (!debtor.IsAddressId2Null() && !items.Contacts.Any(x => x.Id == debtor.AddressId2)) {
                BankContactCollection found = AddressRepository.LoadByKey(debtor.AddressId2, null, null);
                if (found.Contacts.Any()) {
                    BankContactCollection.ContactRow row = CopyContact(items, found.Contacts.First());
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                }
            }

            if (!debtors.Debtors[0].IsAddressId3Null()) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(debtors.Debtors[0].AddressId3, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                if (!items.Contacts.Any(x => x.Id == row.Id)) {
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                    // A newly added contact pulls in its parent contact when the parent id is set,
                    // differs from the contact's own id and is not yet present. Only one level is
                    // followed, so a grandparent is not added.
                    if (!row.IsParentIdNull() && !(row.ParentId == row.Id) && !items.Contacts.Any(x => x.Id == row.ParentId)) {
                        BankContactCollection.ContactRow parentSource = AddressRepository.LoadByKey(row.ParentId, null, null).Contacts[0];
                        BankContactCollection.ContactRow parentRow = CopyContact(items, parentSource);
                        if (!flags.Enabled()) {
                            parentRow.SetDetailsNull();
                        }
                        items.Contacts.AddContactRow(parentRow);
                    }
                }
            }

            // Each account entry of the debtor must reference a contact that resolves. New
            // contacts also bring in their parent, as in the AddressId3 branch.
            AccountSet entries = EntryRepository.LoadById(debtorId, null);
            foreach (AccountSet.AccountEntry entry in entries.Entries) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(entry.ContactId, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                if (!items.Contacts.Any(x => x.Id == row.Id)) {
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                    if (!row.IsParentIdNull() && !(row.ParentId == row.Id) && !items.Contacts.Any(x => x.Id == row.ParentId)) {
                        BankContactCollection.ContactRow parentSource = AddressRepository.LoadByKey(row.ParentId, null, null).Contacts[0];
                        BankContactCollection.ContactRow parentRow = CopyContact(items, parentSource);
                        if (!flags.Enabled()) {
                            parentRow.SetDetailsNull();
                        }
                        items.Contacts.AddContactRow(parentRow);
                    }
                }
            }

            // The procedure is loaded again here, so the ExportFlag and Column23 changes made in
            // ExportDocument are not seen.
            ManagerProcedureDataSet procedures = ProcedureService.LoadByIdentifier(procedureId);
            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.Procedures[0];

            // The null test is on Column05, but the contact key read is IdentifierValue2. The same
            // split applies to Column20 with IdentifierValue6, Column08 with IdentifierValue3, and
            // Column38 with IdentifierValue8.
            if (!procedures.Procedures[0].IsColumn05Null()) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(procedures.Procedures[0].IdentifierValue2, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                if (!items.Contacts.Any(x => x.Id == row.Id)) {
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                }
            }

            if (!procedure.IsIdentifierValue1Null()) {
                BankContactCollection found = AddressRepository.LoadByKey(procedure.IdentifierValue1, null, null);
                if (found.Contacts.Any()) {
                    BankContactCollection.ContactRow row = CopyContact(items, found.Contacts[0]);
                    if (!items.Contacts.Any(x => x.Id == row.Id)) {
                        if (!flags.Enabled()) {
                            row.SetDetailsNull();
                        }
                        items.Contacts.AddContactRow(row);
                    }
                }
            }

            if (!procedures.Procedures[0].IsColumn20Null()) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(procedures.Procedures[0].IdentifierValue6, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                if (!items.Contacts.Any(x => x.Id == row.Id)) {
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                }
            }

            if (!procedures.Procedures[0].IsColumn08Null()) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(procedures.Procedures[0].IdentifierValue3, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                if (!items.Contacts.Any(x => x.Id == row.Id)) {
                    if (!flags.Enabled()) {
                        row.SetDetailsNull();
                    }
                    items.Contacts.AddContactRow(row);
                }
            }

            if (!procedures.Procedures[0].IsColumn38Null()) {
                BankContactCollection found = AddressRepository.LoadByKey(procedures.Procedures[0].IdentifierValue8, null, null);
                if (found.Contacts.RowCount > 0) {
                    BankContactCollection.ContactRow row = CopyContact(items, found.Contacts[0]);
                    if (!items.Contacts.Any(x => x.Id == row.Id)) {
                        if (!flags.Enabled()) {
                            row.SetDetailsNull();
                        }
                        items.Contacts.AddContactRow(row);
                    }
                }
            }

            ReportDataSet claimants = DataSync.RecordRepository.LoadByIdOnConnection(debtorId, null);
            // Where is evaluated lazily during the loop, so each claimant is checked against
            // contacts added by earlier iterations. Two claimants with the same ContactId
            // therefore add that contact once.
            foreach (ReportDataSet.ClaimantRow claimant in claimants.Claimants.Where(c => !items.Contacts.Any(x => x.Id == c.ContactId))) {
                BankContactCollection.ContactRow source = AddressRepository.LoadByKey(claimant.ContactId, null, null).Contacts[0];
                BankContactCollection.ContactRow row = CopyContact(items, source);
                if (!flags.Enabled()) {
                    row.SetDetailsNull();
                }
                items.Contacts.AddContactRow(row);
            }

            return items;
        }

        /// <summary>
        /// Writes the finished contact set inside one wrapper element.
        /// </summary>
        public static void WriteItemTable(XmlWriter writer, BankContactCollection items) {
            writer.WriteStartElement(StringTable.ItemTableElement());
            XmlTableHelper.WriteTableRows(writer, items.Contacts);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Merges the datasets returned for four codes into one AccountDataSet and writes its
        /// Groups rows. DataSet.Merge combines rows that share a primary key instead of repeating
        /// them, so this holds only if Groups defines such a key.
        /// </summary>
        public static void WriteMergedDataSets(XmlWriter writer) {
            AccountDataSet merged = new AccountDataSet();
            merged.Merge((DataSet)AppointmentSync.RecordRepository.LoadByCode(StringTable.CachedString971()));
            merged.Merge((DataSet)AppointmentSync.RecordRepository.LoadByCode(StringTable.CatalogCodeSecond()));
            merged.Merge((DataSet)AppointmentSync.RecordRepository.LoadByCode(StringTable.CachedString961()));
            merged.Merge((DataSet)AppointmentSync.RecordRepository.LoadByCode(StringTable.CatalogCodeFourth()));
            // When no groups are found, the section is left out completely, with no placeholder.
            if (merged.Groups.Any()) {
                writer.WriteStartElement(StringTable.MergedDataSetsElement());
                XmlTableHelper.WriteTableRows(writer, merged.Groups);
                writer.WriteEndElement();
                writer.Flush();
            }
        }

        /// <summary>
        /// Writes every creditor returned by LoadAllCreditors, with no filter by procedure.
        /// </summary>
        public static void WriteCatalogTable(XmlWriter writer) {
            writer.WriteStartElement(StringTable.CatalogTableElement());
            XmlTableHelper.WriteTableRows(writer, CreditorTableAccess.LoadAllCreditors().Creditors);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Writes every record returned by LoadAll, again independent of the procedure.
        /// </summary>
        public static void WriteMetaTable(XmlWriter writer) {
            writer.WriteStartElement(StringTable.MetaTableElement());
            XmlTableHelper.WriteTableRows(writer, DataSync.RecordRepository2.LoadAll().Records);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// With Required() set, the nested records are written; otherwise an empty placeholder
        /// takes their place.
        /// </summary>
        public static void WriteSectionOrFallback(XmlWriter writer, ReportFlags flags, Guid procedureId) {
            if (flags.Required()) {
                WriteNestedRecords(writer, procedureId);
            } else {
                WriteNamedEmptyElement(writer, StringTable.NestedRecordsElement(), StringTable.SectionNotExportedText());
            }
        }

        /// <summary>
        /// Writes each record row followed at once by its own ledger rows, so readers link entries
        /// to records by position. No wrapping element is written in this branch, unlike the
        /// placeholder one.
        /// </summary>
        public static void WriteNestedRecords(XmlWriter writer, Guid procedureId) {
            RecordSet3 records = AppointmentSync.RecordRepository3.LoadByKey(procedureId);
            foreach (RecordSet3.RecordRow record in records.Records) {
                LedgerTable ledger = TableRepository.LoadRecords(record.Id);
                XmlTableHelper.WriteNamedRow(writer, records.Records.Columns, record, records.Records.TableName);
                foreach (LedgerTable.LedgerRow entry in ledger.Entries) {
                    XmlTableHelper.WriteNamedRow(writer, ledger.Entries.Columns, entry, ledger.Entries.TableName);
                }
            }
        }

        /// <summary>
        /// With Archived() set, the grouped section is written in full; otherwise an empty element
        /// with the same name stands in.
        /// </summary>
        public static void WriteConditionalSection(XmlWriter writer, ReportFlags flags, Guid procedureId, Guid typeId) {
            if (flags.Archived()) {
                WriteGroupedSection(writer, flags, procedureId, typeId);
            } else {
                WriteNamedEmptyElement(writer, StringTable.GroupedSectionElement(), StringTable.SectionNotExportedText());
            }
        }

        /// <summary>
        /// Writes a wrapper with three child lists: asset categories, named account items and
        /// orders.
        /// </summary>
        public static void WriteGroupedSection(XmlWriter writer, ReportFlags flags, Guid procedureId, Guid typeId) {
            writer.WriteStartElement(StringTable.GroupedSectionElement());
            // Twenty-one asset-group GUIDs are always requested.
            List<Guid> kinds = new List<Guid>() {
                RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShowAll), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Others), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IntangibleAssets), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteConstruction), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteProduction), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FloatingOthers), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FinishedProducts), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ExtrafloatingOthers), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace)
            };

            // For joint or shared ownership, eight asset-kind GUIDs are added, so the query asks
            // for 29 ids in total.
            if (typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Shared)) {
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.MovableProperty));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Cash));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Shares));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Receivables));
                kinds.Add(RecordHelper.GetEnumGuid(RecordHelper.AssetKind.IntellectualProperty));
            }

            ItemGroup groups = BalanceRepository.LoadByIds(procedureId, kinds);
            List<ItemGroup.AssetCategoryRow> categories = new List<ItemGroup.AssetCategoryRow>();
            categories.AddRange(groups.Categories.ToList());

            // For the same ownership types, all category rows are appended to the filtered ones,
            // with no check for rows already in the list.
            if (typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint) || typeId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Shared)) {
                ItemGroup allGroups = BalanceRepository.LoadAllRows();
                categories.AddRange(allGroups.Categories.ToList());
            }

            DebtAccount account = DataAccess.RecordRepository2.LoadDetailed(procedureId);

            writer.WriteStartElement(StringTable.CategoryListElement());
            foreach (ItemGroup.AssetCategoryRow category in categories) {
                // Rows from both loads are written with the columns and table name of the first
                // load, which works because both are ItemGroup category tables.
                XmlTableHelper.WriteNamedRow(writer, groups.Categories.Columns, category, groups.Categories.TableName);
            }
            writer.WriteEndElement();
            writer.Flush();

            List<DebtAccount.ItemListRow> accountItems;
            // Without Locked(), only items for which IsActive() is true are kept; with Locked(),
            // all items are kept.
            if (!flags.Locked()) {
                accountItems = account.Items.Where(x => x.IsActive()).ToList();
            } else {
                accountItems = account.Items.ToList();
            }
            // Items with a null or empty Name are dropped after the active filter, whichever
            // branch ran.
            accountItems = accountItems.Where(x => !x.IsNameNull() && !string.IsNullOrEmpty(x.Name)).ToList();

            writer.WriteStartElement(StringTable.ItemListElement());
            foreach (DebtAccount.ItemListRow item in accountItems) {
                XmlTableHelper.WriteNamedRow(writer, account.Items.Columns, item, account.Items.TableName);
            }
            writer.WriteEndElement();
            writer.Flush();

            // Orders are fetched with the flag argument false and written inside their own list
            // element.
            writer.WriteStartElement(StringTable.OrderListElement());
            XmlTableHelper.WriteTableRows(writer, OrderDataAccess.FetchByIdWithFlag(procedureId, false).Orders);
            writer.WriteEndElement();
            writer.Flush();

            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// With Exported() set, the account and transaction tables are written; otherwise an empty
        /// element with the same name is written.
        /// </summary>
        public static void WriteOptionalBlock(XmlWriter writer, ReportFlags flags, Guid procedureId) {
            if (flags.Exported()) {
                WriteMergedTables(writer, flags, procedureId);
            } else {
                WriteNamedEmptyElement(writer, StringTable.MergedTablesElement(), StringTable.SectionNotExportedText());
            }
        }

        /// <summary>
        /// Writes the accounts, then all collected transactions, in two lists under one wrapper.
        /// Transactions are gathered first per account during the account loop, then for the
        /// opening, turnover and closing report sections. They are written only after all of them
        /// have been merged into one table.
        /// </summary>
        public static void WriteMergedTables(XmlWriter writer, ReportFlags flags, Guid procedureId) {
            writer.WriteStartElement(StringTable.MergedTablesElement());
            AccountDataSet accounts = AccountRepository.LoadAccountDataOnConnection(procedureId, null, null);
            writer.WriteStartElement(StringTable.AccountListElement());
            foreach (AccountDataSet.AccountRow accountRow in accounts.Accounts) {
                if (!flags.Enabled()) {
                    accountRow.SetDetailsNull();
                }
                // Each account's own transactions are merged into the shared table while the
                // account rows are still being written.
                accounts.Transactions.Merge(AccountRepository.LoadAccountData(accountRow.AccountId).Transactions);
                XmlTableHelper.WriteNamedRow(writer, accounts.Accounts.Columns, accountRow, accounts.Accounts.TableName);
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.WriteStartElement(StringTable.TransactionListElement());
            // The three section loads are merged in this order into the same table before any
            // transaction is written.
            accounts.Transactions.Merge(AccountRepository2.LoadByKindWithType(procedureId, RecordHelper.ReportSection.Opening).Transactions);
            accounts.Transactions.Merge(AccountRepository2.LoadByKindWithType(procedureId, RecordHelper.ReportSection.Turnover).Transactions);
            accounts.Transactions.Merge(AccountRepository2.LoadByKindWithType(procedureId, RecordHelper.ReportSection.Closing).Transactions);
            foreach (AccountDataSet.TransactionRow transaction in accounts.Transactions) {
                // MarkAsNew runs on every transaction, and details are nulled when Enabled() is
                // false, just before the row is serialized.
                transaction.MarkAsNew();
                if (!flags.Enabled()) {
                    transaction.SetDetailsNull();
                }
                XmlTableHelper.WriteNamedRow(writer, accounts.Transactions.Columns, transaction, accounts.Transactions.TableName);
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Claims of the procedure inside a wrapper; ExportDocument calls this only under its
        /// three-part condition.
        /// </summary>
        public static void WriteSimpleTable(XmlWriter writer, Guid procedureId) {
            writer.WriteStartElement(StringTable.SimpleTableElement());
            XmlTableHelper.WriteTableRows(writer, ClaimRepository.LoadClaims(procedureId, null).Claims);
            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// With Printable() set, the multi-table section is written; otherwise an empty element
        /// with the same name is written.
        /// </summary>
        public static void WriteOptionalMultiSection(XmlWriter writer, ReportFlags flags, Guid procedureId) {
            if (flags.Printable()) {
                WriteMultiTable(writer, procedureId);
            } else {
                WriteNamedEmptyElement(writer, StringTable.MultiTableElement(), StringTable.SectionNotExportedText());
            }
        }

        /// <summary>
        /// Writes four lists under one wrapper: filtered records, a record set, incoming mail and
        /// status records.
        /// </summary>
        public static void WriteMultiTable(XmlWriter writer, Guid procedureId) {
            writer.WriteStartElement(StringTable.MultiTableElement());
            writer.WriteStartElement(StringTable.RecordListElement());

            XmlTableHelper.WriteTableRows(writer, AppointmentSync.RecordRepository2.SelectWithFilter(procedureId, string.Empty, new ArrayList()).Records);

            writer.WriteEndElement();
            writer.Flush();

            writer.WriteStartElement(StringTable.RecordSetElement());

            XmlTableHelper.WriteTableRows(writer, DataAccess.RecordRepository3.LoadByGuidOn(procedureId, null).Records);

            writer.WriteEndElement();
            writer.Flush();

            writer.WriteStartElement(StringTable.MailListElement());

            IncomingMailDataSet.AssetPledgeTable mails = DocumentRepository.GetDocumentsWithConnection(procedureId, null).Mails;

            // The content column of every mail row is nulled, whatever the flags are, so mail
            // content is never part of the output.
            foreach (IncomingMailDataSet.IncomingMailRow mail in mails) {
                mail.SetContentNull();
            }

            XmlTableHelper.WriteTableRows(writer, mails);

            writer.WriteEndElement();
            writer.Flush();

            writer.WriteStartElement(StringTable.StatusListElement());

            // The three status queries are written one after another into the same list, in the
            // order Current, Previous, Initial.
            XmlTableHelper.WriteTableRows(writer, RecordRepository4.GetByIdAndStatus(procedureId, RecordHelper.RecordStatus.Current).Records);
            XmlTableHelper.WriteTableRows(writer, RecordRepository4.GetByIdAndStatus(procedureId, RecordHelper.RecordStatus.Previous).Records);
            XmlTableHelper.WriteTableRows(writer, RecordRepository4.GetByIdAndStatus(procedureId, RecordHelper.RecordStatus.Initial).Records);

            writer.WriteEndElement();
            writer.Flush();

            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// Writes the demand rows for the procedure, filtered by message type. Type 1 is always
        /// requested. With Locked() set, 25 and 26 are added, so the array passed is {1, 25, 26}.
        /// </summary>
        public static void WriteDemandList(XmlWriter writer, ReportFlags flags, Guid procedureId) {
            writer.WriteStartElement(StringTable.DemandListElement());

            List<short> messageTypes = new List<short>()
            {
                1
            };

            if (flags.Locked()) {
                messageTypes.Add(25);
                messageTypes.Add(26);
            }

            EfrsbDemandDAO demands = new EfrsbDemandDAO(DbConnectionManager.Connection);
            XmlTableHelper.WriteTableRows(writer, demands.DoSelectCommandByManProcIdAndMessageType(procedureId, messageTypes.ToArray(), (EfrsbDemandDS)null, (IDbTransaction)null).EfrsbDemand);

            writer.WriteEndElement();
            writer.Flush();
        }

        /// <summary>
        /// With Visible() set, the filtered registry rows are written. The related ledger tables
        /// follow only when Locked() is off, because under Locked() WriteHierarchy has already
        /// written them and they would otherwise appear twice.
        /// </summary>
        public static void WriteConditionalRecords(XmlWriter writer, ReportFlags flags, CreditorRegistryDataSet registry, Guid procedureId) {
            if (flags.Visible()) {
                WriteFilteredRows(writer, registry);
                if (!flags.Locked()) {
                    WriteRelatedTables(writer, procedureId);
                }
            } else {
                WriteNamedEmptyElement(writer, StringTable.FilteredRowsElement(), StringTable.SectionNotExportedText());
            }
        }

        /// <summary>
        /// Reads a key from a row through Visual Basic late binding, with the member name taken
        /// from StringTable. Null maps to Guid.Empty; any other value is unboxed as a Guid and must
        /// be one.
        /// </summary>
        private static Guid ReadKeyValue(object row) {
            object value = NewLateBinding.LateGet(row, null, StringTable.LocalText697(), new object[0], null, null, null);
            if (value == null) {
                return default(Guid);
            }
            return (Guid)value;
        }

        /// <summary>
        /// Picks registry rows whose StatusCode is 11 to 15, ordered by Identifier. For each one it
        /// finds the matching creditor and collects every creditor in the same session whose
        /// KindCode is also 11 to 15. For example, StatusCode 12 is included and 16 is not.
        /// </summary>
        public static void WriteFilteredRows(XmlWriter writer, CreditorRegistryDataSet registry) {
            List<CreditorRegistryDataSet.CreditorRow> linked = new List<CreditorRegistryDataSet.CreditorRow>();

            List<CreditorRegistryDataSet.CreditorRegistryRow> registryRows = registry.Registries.Rows.Cast<CreditorRegistryDataSet.CreditorRegistryRow>()
                .Where(x => x.StatusCode > 10 && x.StatusCode < 16)
                .OrderBy(x => x.Identifier)
                .ToList();

            foreach (CreditorRegistryDataSet.CreditorRegistryRow registryRow in registryRows) {
                // The creditor must exist: when no row's key equals CreditorId, parent is null and
                // the next query fails on parent.SessionId.
                CreditorRegistryDataSet.CreditorRow parent = (CreditorRegistryDataSet.CreditorRow)registry.Creditors.Rows.Cast<object>()
                    .Where(x => ReadKeyValue(x) == registryRow.CreditorId)
                    .FirstOrDefault();
                List<CreditorRegistryDataSet.CreditorRow> children = registry.Creditors.Rows.Cast<CreditorRegistryDataSet.CreditorRow>()
                    .Where(x => x.SessionId == parent.SessionId && x.KindCode > 10 && x.KindCode < 16)
                    .OrderBy(x => x.Id)
                    .ToList();

                // The linked list keeps each creditor once by Id, even when several registry rows
                // share a session.
                foreach (CreditorRegistryDataSet.CreditorRow child in children) {
                    if (!linked.Any(x => x.Id == child.Id)) {
                        linked.Add(child);
                    }
                }

                // Registry rows are written inside the loop, and all linked creditor rows only
                // after it, so every registry row comes before any creditor.
                XmlTableHelper.WriteNamedRow(writer, registry.Registries.Columns, registryRow, registry.Registries.TableName);
            }

            foreach (CreditorRegistryDataSet.CreditorRow row in linked) {
                // Creditor rows here are written under the filtered-rows element name, not under
                // their table name as WriteHierarchy does.
                XmlTableHelper.WriteNamedRow(writer, registry.Creditors.Columns, row, StringTable.FilteredRowsElement());
            }
        }

        /// <summary>
        /// With Locked() set, the hierarchy is written; otherwise an empty element with the same
        /// name is written.
        /// </summary>
        public static void WriteSectionIfEnabled(XmlWriter writer, ReportFlags flags, CreditorRegistryDataSet registry, Guid procedureId, bool includeEntries) {
            if (flags.Locked()) {
                WriteHierarchy(writer, registry, procedureId, includeEntries);
            } else {
                WriteNamedEmptyElement(writer, StringTable.HierarchyElement(), StringTable.SectionNotExportedText());
            }
        }

        /// <summary>
        /// Accepts codes below 11, 41 to 44, 50 and 100. For example, 10 and 42 pass; 11, 45 and 99
        /// do not.
        /// </summary>
        private static bool IsAllowedKind(int code) {
            return code < 11 || code == 100 || (code >= 41 && code <= 44) || code == 50;
        }

        /// <summary>
        /// Works like WriteFilteredRows, but filters both registry and creditor rows with
        /// IsAllowedKind, writes creditors under their own table name and ends with the related
        /// ledger tables.
        /// </summary>
        public static void WriteHierarchy(XmlWriter writer, CreditorRegistryDataSet registry, Guid procedureId, bool includeEntries) {
            // When includeEntries is true, the entry table is written first, ahead of the registry
            // rows.
            if (includeEntries) {
                WriteTableF(writer, procedureId);
            }

            List<CreditorRegistryDataSet.CreditorRow> linked = new List<CreditorRegistryDataSet.CreditorRow>();

            List<CreditorRegistryDataSet.CreditorRegistryRow> registryRows = registry.Registries.Rows.Cast<CreditorRegistryDataSet.CreditorRegistryRow>()
                .Where(x => IsAllowedKind(x.StatusCode))
                .OrderBy(x => x.Identifier)
                .ToList();

            foreach (CreditorRegistryDataSet.CreditorRegistryRow registryRow in registryRows) {
                CreditorRegistryDataSet.CreditorRow parent = (CreditorRegistryDataSet.CreditorRow)registry.Creditors.Rows.Cast<object>()
                    .Where(x => ReadKeyValue(x) == registryRow.CreditorId)
                    .FirstOrDefault();
                List<CreditorRegistryDataSet.CreditorRow> children = registry.Creditors.Rows.Cast<CreditorRegistryDataSet.CreditorRow>()
                    .Where(x => x.SessionId == parent.SessionId && IsAllowedKind(x.KindCode))
                    .OrderBy(x => x.Id)
                    .ToList();

                foreach (CreditorRegistryDataSet.CreditorRow child in children) {
                    if (!linked.Any(x => x.Id == child.Id)) {
                        linked.Add(child);
                    }
                }

                XmlTableHelper.WriteNamedRow(writer, registry.Registries.Columns, registryRow, registry.Registries.TableName);
            }

            foreach (CreditorRegistryDataSet.CreditorRow row in linked) {
                XmlTableHelper.WriteNamedRow(writer, registry.Creditors.Columns, row, registry.Creditors.TableName);
            }

            WriteRelatedTables(writer, procedureId);
        }

        /// <summary>
        /// Entries of the procedure, with no wrapper.
        /// </summary>
        public static void WriteTableF(XmlWriter writer, Guid procedureId) {
            XmlTableHelper.WriteTableRows(writer, EntryStore.LoadByKey(procedureId).Entries);
        }

        /// <summary>
        /// Loads a separate registry dataset for the procedure and writes its Ledger rows, then
        /// fills more data into the same dataset and writes LedgerLinks.
        /// </summary>
        public static void WriteRelatedTables(XmlWriter writer, Guid procedureId) {
            CreditorRegistryDataSet registry = LedgerRepository.LoadByGuidOnConnection(procedureId, null);
            XmlTableHelper.WriteTableRows(writer, registry.Ledger);
            // The fill runs after Ledger has been written, so the rows it adds can only show up in
            // LedgerLinks.
            DataGateway.FillByGuidKey(procedureId, registry);
            XmlTableHelper.WriteTableRows(writer, registry.LedgerLinks);
        }
    }
}
