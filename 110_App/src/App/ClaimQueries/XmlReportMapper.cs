/*
 * Turns a schema-validated XML report into a CaseBundle in two calls: DeserializeReport reads a
 * file into an XmlDocumentInfo, and MapReport walks that object to fill the bundle. MapReport maps
 * property and cash assets into case files plus creditor and trustee entries. It copies the filing
 * header into the petition, then hands the catalog to MapDetailSection, which fans out into the
 * debt, income, asset, vehicle, insurance and expense mappers. The bundle's CaseFiles list is the
 * shared state. Any mapper that meets an attachment with a Balance adds it there through
 * MapStandaloneItem, which skips duplicates by CaseId and Jurisdiction, so earlier entries win.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using App.Data4;
using App.Records;
using App.Resources;
using Bankruptcy.Core;

namespace App.ClaimQueries
{
    /// <summary>
    /// Holds no mutable state beyond its constants. Each call works only on the objects passed in,
    /// so one instance can map several documents in turn, and the caller owns every bundle it
    /// returns.
    /// </summary>
    public class XmlReportMapper
    {
        private const string CashKind = "Cash";
        private const string JewelryKind = "Jewelry";
        private const string ArtKind = "Art";
        private const string ProfessionalEquipmentKind = "ProfessionalEquipment";
        private const string OtherKind = "Other";

        /// <summary>
        /// Reads the specified xml file into the document model.
        /// </summary>
        /// <param name="fileXml">The file xml.</param>
        /// <returns>The deserialized document</returns>
        public XmlDocumentInfo DeserializeReport(string fileXml, XmlDocument documentFromXml)
        {
            // This starting instance is replaced by the deserializer's result. If that result is
            // not an XmlDocumentInfo, the as cast below gives null, and MapReport turns a null
            // document into an empty bundle rather than failing.
            XmlDocumentInfo data = new XmlDocumentInfo();

            XmlReaderSettings settings = new XmlReaderSettings();
            // XSD validation runs while the serializer reads. No ValidationEventHandler is
            // attached, so a schema error is not collected anywhere. It surfaces from Deserialize,
            // wrapped in the InvalidOperationException that XmlSerializer raises for reading
            // errors.
            settings.ValidationType = ValidationType.Schema;
            // The schema set assigned below starts empty, so any schema the validator uses must
            // come from the document itself, either inline or through xsi:schemaLocation hints.
            settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessInlineSchema;
            settings.ValidationFlags |= XmlSchemaValidationFlags.ProcessSchemaLocation;
            settings.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
            settings.Schemas = new XmlSchemaSet();
            // A document that contains a DTD makes the reader throw an XmlException instead of
            // processing the DTD.
            settings.DtdProcessing = DtdProcessing.Prohibit;
            // With no resolver set, external resources referenced from the document, such as
            // entities or schema files named by a location hint, are not fetched through a
            // resolver.
            settings.XmlResolver = null;

            // Comments are dropped from the node stream the serializer sees, so they never affect
            // which elements are bound.
            settings.IgnoreComments = true;
            // fileXml is opened as a URI or file path, not parsed as XML text, so passing the
            // markup itself fails. The using block disposes the reader, and with it the stream it
            // opened, even when Deserialize throws.
            using (XmlReader xmlReader = XmlReader.Create(fileXml, settings))
            {
                // Elements are bound onto XmlDocumentInfo by that type's shape. Malformed XML, a
                // validation error or an element that does not fit throws out of this method,
                // since nothing here catches it.
                XmlSerializer serializer = new XmlSerializer(typeof(XmlDocumentInfo));
                data = serializer.Deserialize(xmlReader) as XmlDocumentInfo;
            }

            return data;
        }

        /// <summary>
        /// Builds the case bundle from the deserialized document
        /// </summary>
        /// <param name="document">The deserialized document.</param>
        public CaseBundle MapReport(XmlDocumentInfo document)
        {
            // The bundle is created up front, so a null document still yields an empty bundle
            // rather than null. CaseFiles, Creditors.List.Items, Trustee.List.Items, Petition and
            // Debtor are used below without being created here, so a new CaseBundle must already
            // supply them.
            CaseBundle bundle = new CaseBundle();
            if (document != null)
            {
                // Both the wrapper and its Items array are checked, because either can be null
                // when the element is absent from the file. Entries are processed in document
                // order, which decides which duplicate case file is kept.
                if (document.PropertyAssets != null && document.PropertyAssets.Items != null)
                {
                    foreach (PropertyAsset asset in document.PropertyAssets.Items)
                    {
                        // Each asset gets its own CaseFile, filled by MapAssetItem. Jurisdiction
                        // is not set on this path, so asset case files keep whatever jurisdiction
                        // a new CaseFile starts with.
                        CaseFile caseFile = new CaseFile();
                        this.MapAssetItem(asset, caseFile);
                        // This duplicate rule is shared with the cash loop and MapStandaloneItem.
                        // A case file is added only if no existing one has the same CaseId and
                        // Jurisdiction, compared with ordinal string equality. The first
                        // occurrence wins: for two assets with Balance "A1", only the first one's
                        // Title and Comment are kept.
                        if (bundle.CaseFiles.Where(x => x.CaseId == caseFile.CaseId && x.Jurisdiction == caseFile.Jurisdiction).ToList().Count == 0)
                        {
                            bundle.CaseFiles.Add(caseFile);
                        }
                        // The creditor is added for every asset, even when its case file was
                        // dropped as a duplicate, so creditor and case file counts can differ. Id
                        // carries the same Balance text that became the case file's CaseId, which
                        // is the only link between the two.
                        Creditor2 creditor = new Creditor2();
                        creditor.Id = asset.Balance;
                        // Price and Cost are written as current-culture decimal text, and only
                        // when positive; zero or a negative value leaves Phone or Email unset. For
                        // example, a Price of 1500.50 gives "1500.50" under an English culture and
                        // "1500,50" under one with a comma separator.
                        if (asset.Price > decimal.Zero)
                        {
                            creditor.Phone = asset.Price.ToString();
                        }
                        if (asset.Cost > decimal.Zero)
                        {
                            creditor.Email = asset.Cost.ToString();
                        }
                        bundle.Creditors.List.Items.Add(creditor);
                    }
                }
                if (document.Filing != null)
                {
                    // The header is mapped into a fresh Petition, which then replaces whatever
                    // Petition the bundle's petition wrapper held. No Filing element means that
                    // wrapper is left as CaseBundle created it.
                    Petition petition = new Petition();
                    this.MapHeader(document.Filing, petition);
                    bundle.Petition.Petition = petition;
                }
                if (document.CashAssets != null && document.CashAssets.Items != null)
                {
                    foreach (CashAsset cash in document.CashAssets.Items)
                    {
                        // MapInventoryItem stamps StringTable.CashJurisdiction on every cash case
                        // file. A cash entry is therefore a duplicate only of an earlier case file
                        // with the same CaseId and that same jurisdiction.
                        CaseFile caseFile = new CaseFile();
                        this.MapInventoryItem(cash, caseFile);
                        if (bundle.CaseFiles.Where(x => x.CaseId == caseFile.CaseId && x.Jurisdiction == caseFile.Jurisdiction).ToList().Count == 0)
                        {
                            bundle.CaseFiles.Add(caseFile);
                        }
                        TrusteeAsset trusteeAsset = new TrusteeAsset();
                        // CashAsset carries two Balance members. The cast reads the string Balance
                        // declared on RecordBase, which serves as the identifier. cash.Balance
                        // below is compared with decimal.Zero, so it is a numeric amount. For
                        // example, base Balance "C7" with amount 250.00 gives Id "C7", and Zip and
                        // Phone "250.00".
                        trusteeAsset.Id = ((RecordBase)cash).Balance;
                        // A zero or negative amount leaves Zip and Phone unset, but the trustee
                        // entry is still added with its Id.
                        if (cash.Balance > decimal.Zero)
                        {
                            trusteeAsset.Zip = cash.Balance.ToString();
                            trusteeAsset.Phone = cash.Balance.ToString();
                        }
                        bundle.Trustee.List.Items.Add(trusteeAsset);
                    }
                }
                // The catalog is mapped last, so attachments found there are checked against case
                // files already taken from property and cash assets. Those earlier case files
                // therefore take precedence over an attachment with the same CaseId and
                // jurisdiction.
                if (document.Catalog != null)
                {
                    this.MapDetailSection(document.Catalog, bundle.CaseFiles, bundle.Debtor);
                }
            }
            return bundle;
        }

        /// <summary>
        /// Writes the filing details to the petition
        /// </summary>
        /// <param name="details">The filing details.</param>
        /// <param name="petition">The petition.</param>
        public void MapHeader(FilingDetails details, Petition petition)
        {
            // Preconditions: details and petition are non-null, and petition.Details already
            // exists, since MapPartyName writes into it. Targets do not match same-named sources.
            // The filing date's current-culture short date goes to District, CaseNumber to
            // Chapter, Judge to FilingDate, Venue to Judge and Trustee to Venue. Trace a petition
            // field by these lines, not by its name.
            petition.District = details.FilingDate.ToShortDateString();
            petition.Chapter = details.CaseNumber;
            petition.FilingDate = details.Judge;
            petition.Judge = details.Venue;
            petition.Venue = details.Trustee;
            this.MapPartyName(details.Debtor, petition.Details);
            // CaseNumber is filled only from Utility.Notes. When Utility is absent or its Notes
            // are empty, the petition keeps whatever CaseNumber it already had.
            if (details.Utility != null && !string.IsNullOrEmpty(details.Utility.Notes))
            {
                petition.CaseNumber = details.Utility.Notes;
            }
            // Attorney takes Division and Division takes District. Status is always set to the
            // fixed StringTable text, overwriting any earlier value.
            petition.Attorney = details.Division;
            petition.Division = details.District;
            petition.Status = StringTable.PetitionStatusText;
            // Food is optional. A header whose Food element is missing leaves these three fields
            // unset.
            if (details.Food != null)
            {
                petition.Amount = details.Food.Number;
                petition.Reason = details.Food.Date;
                petition.Notes = details.Food.Time;
            }
        }

        /// <summary>
        /// Writes the person or organization data to the party details
        /// </summary>
        /// <param name="record">The source record.</param>
        /// <param name="party">The party details.</param>
        public void MapPartyName(DerivedRecord record, PartyDetails party)
        {
            // A null record leaves the party untouched. That lets every caller pass an optional
            // holder, party, client or vendor without checking it first.
            if (record == null)
            {
                return;
            }
            // Each field is copied only when non-empty, so values already in party survive a blank
            // source. The casts read members as declared on RecordBase2. Where DerivedRecord
            // declares its own Key, Value or Label, the cast and uncast reads are different
            // values, so Primary gets the RecordBase2 Key while Trustee gets record.Key.
            if (!string.IsNullOrEmpty(((RecordBase2)record).Key))
            {
                // Primary, Lender, Trustee and Spouse are dereferenced without checks, so
                // PartyDetails must create them. A null one throws only when its source field is
                // non-empty.
                party.Primary.ObjName = ((RecordBase2)record).Key;
            }
            if (!string.IsNullOrEmpty(record.Summary))
            {
                party.Email = record.Summary;
            }
            if (!string.IsNullOrEmpty(record.Label))
            {
                party.Position = record.Label;
            }
            if (!string.IsNullOrEmpty(((RecordBase2)record).Value))
            {
                // The chained assignment gives Lender's Text and ObjName the same string; Trustee
                // and Spouse below follow the same pattern.
                party.Lender.Text = party.Lender.ObjName = ((RecordBase2)record).Value;
            }
            if (!string.IsNullOrEmpty(record.Key))
            {
                party.Trustee.Text = party.Trustee.ObjName = record.Key;
            }
            if (!string.IsNullOrEmpty(((RecordBase2)record).Label))
            {
                party.Spouse.Text = party.Spouse.ObjName = ((RecordBase2)record).Label;
            }
            if (!string.IsNullOrEmpty(record.Notes))
            {
                party.Occupation = record.Notes;
            }
        }

        /// <summary>
        /// Writes a property asset to the case file
        /// </summary>
        public void MapAssetItem(PropertyAsset asset, CaseFile caseFile)
        {
            // Blank source fields leave the case file's current values in place, so only non-empty
            // text overwrites.
            if (!string.IsNullOrEmpty(asset.Title))
            {
                caseFile.Status = asset.Title;
            }
            if (!string.IsNullOrEmpty(asset.Kind))
            {
                caseFile.FilingDate = asset.Kind.ToLower();
            }
            if (!string.IsNullOrEmpty(asset.Title))
            {
                caseFile.Status = asset.Title;
            }
            if (!string.IsNullOrEmpty(asset.Comment))
            {
                caseFile.Notes = asset.Comment;
            }
            // Balance becomes CaseId, the key MapReport deduplicates on. An asset without a
            // Balance leaves CaseId at the CaseFile default, so two such assets compare equal on
            // that field.
            if (!string.IsNullOrEmpty(asset.Balance))
            {
                caseFile.CaseId = asset.Balance;
            }
            // A fresh PartyDetails replaces any Details the case file had, so holder data never
            // mixes with earlier values. A null holder leaves it as PartyDetails constructs it.
            PartyDetails party = new PartyDetails();
            this.MapPartyName(asset.Holder, party);
            caseFile.Details = party;
        }

        /// <summary>
        /// Writes a cash asset to the case file
        /// </summary>
        public void MapInventoryItem(CashAsset cash, CaseFile caseFile)
        {
            // Follows MapAssetItem with two differences. Jurisdiction is always the cash
            // jurisdiction, which keeps cash entries apart from asset entries in the duplicate
            // check. CaseId comes from the string Balance on RecordBase, not from the numeric
            // Balance that CashAsset adds.
            if (!string.IsNullOrEmpty(cash.Title))
            {
                caseFile.Status = cash.Title;
            }
            if (!string.IsNullOrEmpty(cash.Kind))
            {
                caseFile.FilingDate = cash.Kind.ToLower();
            }
            caseFile.Jurisdiction = StringTable.CashJurisdiction;
            if (!string.IsNullOrEmpty(cash.Title))
            {
                caseFile.Status = cash.Title;
            }
            if (!string.IsNullOrEmpty(cash.Comment))
            {
                caseFile.Notes = cash.Comment;
            }
            if (!string.IsNullOrEmpty(((RecordBase)cash).Balance))
            {
                caseFile.CaseId = ((RecordBase)cash).Balance;
            }
            PartyDetails party = new PartyDetails();
            this.MapPartyName(cash.Holder, party);
            caseFile.Details = party;
        }

        /// <summary>
        /// Writes the catalog sections to the debtor section
        /// </summary>
        public void MapDetailSection(Catalog catalog, IList<CaseFile> caseFiles, DebtorSection debtor)
        {
            // Each catalog part is optional and is mapped on its own into a freshly built
            // collection, which then replaces the matching debtor.Info member. A part missing from
            // the catalog leaves that member as it was, and debtor.Info must already exist. Only
            // debts, incomes and expenses receive caseFiles, because only their entries can carry
            // attachments.
            if (catalog.Main != null)
            {
                CatalogSection section = catalog.Main;
                DebtSet debts = new DebtSet();
                this.MapListSection(section, caseFiles, debts);
                debtor.Info.Debts = debts;
            }
            if (catalog.Orders != null)
            {
                Order order = catalog.Orders;
                IncomeSet incomes = new IncomeSet();
                this.MapSectionGroups(order, caseFiles, incomes);
                debtor.Info.Incomes = incomes;
            }
            if (catalog.Invoices != null && catalog.Invoices.Items != null)
            {
                Invoice[] invoices = catalog.Invoices.Items;
                List<Asset> assets = new List<Asset>();
                this.MapDepreciationItems(invoices, assets);
                debtor.Info.Assets = assets;
            }
            if (catalog.Details != null && catalog.Details.Items != null)
            {
                InvoiceLine[] lines = catalog.Details.Items;
                List<Vehicle> vehicles = new List<Vehicle>();
                this.MapLeaseItems(lines, vehicles);
                debtor.Info.Vehicles = vehicles;
            }
            if (catalog.Ledger != null && catalog.Ledger.Items != null)
            {
                Record[] records = catalog.Ledger.Items;
                List<Insurance2> policies = new List<Insurance2>();
                this.MapTaxEntries(records, policies);
                debtor.Info.Insurances = policies;
            }
            if (catalog.Audit != null && catalog.Audit.Items != null)
            {
                RecordGroup[] groups = catalog.Audit.Items;
                ExpenseSet expenses = new ExpenseSet();
                this.MapEntryGroups(groups, caseFiles, expenses);
                debtor.Info.Expenses = expenses;
            }
        }

        /// <summary>
        /// Writes the debt lists to the debt set
        /// </summary>
        public void MapListSection(CatalogSection section, IList<CaseFile> caseFiles, DebtSet debts)
        {
            // The five debt lists are independent. Each is built only when its wrapper and Items
            // are present and keeps source order. An empty Items array yields an empty list that
            // still replaces the DebtSet member, while a missing one leaves that member untouched.
            if (section.Products != null && section.Products.Items != null)
            {
                List<SecuredDebt> securedDebts = new List<SecuredDebt>();
                foreach (ProductVariant entry in section.Products.Items)
                {
                    SecuredDebt debt = new SecuredDebt();
                    this.MapReceiptEntry(entry, caseFiles, debt);
                    securedDebts.Add(debt);
                }
                debts.SecuredDebts = securedDebts;
            }
            if (section.Groups != null && section.Groups.Items != null)
            {
                List<UnsecuredDebt> unsecuredDebts = new List<UnsecuredDebt>();
                foreach (ProductKit entry in section.Groups.Items)
                {
                    UnsecuredDebt debt = new UnsecuredDebt();
                    this.MapDisbursementEntry(entry, caseFiles, debt);
                    unsecuredDebts.Add(debt);
                }
                debts.UnsecuredDebts = unsecuredDebts;
            }
            if (section.Sets != null && section.Sets.Items != null)
            {
                List<PriorityDebt> priorityDebts = new List<PriorityDebt>();
                foreach (ProductBundle entry in section.Sets.Items)
                {
                    PriorityDebt debt = new PriorityDebt();
                    this.MapTransferEntry(entry, caseFiles, debt);
                    priorityDebts.Add(debt);
                }
                debts.PriorityDebts = priorityDebts;
            }
            if (section.Batches != null && section.Batches.Items != null)
            {
                List<ContingentDebt> contingentDebts = new List<ContingentDebt>();
                foreach (ProductSpecial entry in section.Batches.Items)
                {
                    ContingentDebt debt = new ContingentDebt();
                    this.MapAdjustmentEntry(entry, caseFiles, debt);
                    contingentDebts.Add(debt);
                }
                debts.ContingentDebts = contingentDebts;
            }
            if (section.Packs != null && section.Packs.Items != null)
            {
                List<DisputedDebt> disputedDebts = new List<DisputedDebt>();
                foreach (ProductSubscription entry in section.Packs.Items)
                {
                    DisputedDebt debt = new DisputedDebt();
                    this.MapRefundEntry(entry, caseFiles, debt);
                    disputedDebts.Add(debt);
                }
                debts.DisputedDebts = disputedDebts;
            }
        }

        /// <summary>
        /// MapDisbursementEntry, MapTransferEntry, MapAdjustmentEntry and MapRefundEntry repeat
        /// these steps; only the source type and the DocumentStatus code differ, so a change here
        /// usually belongs in all five. Code holds the numeric value of the status enum, not its
        /// name.
        /// </summary>
        public void MapReceiptEntry(ProductVariant entry, IList<CaseFile> caseFiles, SecuredDebt debt)
        {
            debt.Code = this.ConvertEnumToString(RecordHelper.DocumentStatus.Secured);
            if (!string.IsNullOrEmpty(entry.Name))
            {
                debt.Title = entry.Name;
            }
            // Sum is stored in Terms as current-culture decimal text only when positive. A zero
            // Sum leaves Terms as it was.
            if (entry.Sum > decimal.Zero)
            {
                debt.Terms = entry.Sum.ToString();
            }
            // Period takes the due date's Date in the current culture's short form. Undefined and
            // MonthUndefined are separate text parts copied only when non-empty; Undefined is
            // already a string, so its ToString returns it unchanged.
            if (entry.DueDate != null)
            {
                debt.Period = entry.DueDate.Date.ToShortDateString();
                if (!string.IsNullOrEmpty(entry.DueDate.Undefined))
                {
                    debt.Frequency = entry.DueDate.Undefined.ToString();
                }
                if (!string.IsNullOrEmpty(entry.DueDate.MonthUndefined))
                {
                    debt.Status = entry.DueDate.MonthUndefined;
                }
            }
            // debt.Details must already exist. The party is written into it, not replaced, and a
            // null Party leaves it untouched.
            this.MapPartyName(entry.Party, debt.Details);
            // Account is set even when OwnershipForm is empty or null, to whatever
            // ParseOwnershipForm yields for such input. The income mappers, by contrast, skip a
            // blank form.
            debt.Account = RecordHelper.ParseOwnershipForm(entry.OwnershipForm).ToString();
            // Document takes precedence over Basis for Amount. With Basis "lien" and Document
            // "deed", the second check overwrites the first and Amount ends as "deed". Basis
            // survives only when Document is blank.
            if (!string.IsNullOrEmpty(entry.Basis))
            {
                debt.Amount = entry.Basis;
            }
            if (!string.IsNullOrEmpty(entry.Document))
            {
                debt.Amount = entry.Document;
            }
            if (entry.Paid > decimal.Zero)
            {
                debt.Reason = entry.Paid.ToString();
            }
            // An attachment counts only when its RecordBase Balance is non-empty. That Balance
            // goes to Notes, and the attachment becomes a case file whose CaseId holds the same
            // text, linking the debt to it. A duplicate attachment still sets Notes but adds no
            // second case file.
            if (entry.Attachment != null && !string.IsNullOrEmpty(((RecordBase)entry.Attachment).Balance))
            {
                debt.Notes = ((RecordBase)entry.Attachment).Balance;
                this.MapStandaloneItem(entry.Attachment, caseFiles);
            }
        }

        public void MapDisbursementEntry(ProductKit entry, IList<CaseFile> caseFiles, UnsecuredDebt debt)
        {
            // Unsecured counterpart of MapReceiptEntry; Code holds the numeric Unsecured status,
            // and every other step matches.
            debt.Code = this.ConvertEnumToString(RecordHelper.DocumentStatus.Unsecured);
            if (!string.IsNullOrEmpty(entry.Name))
            {
                debt.Title = entry.Name;
            }
            if (entry.Sum > decimal.Zero)
            {
                debt.Terms = entry.Sum.ToString();
            }
            if (entry.DueDate != null)
            {
                debt.Period = entry.DueDate.Date.ToShortDateString();
                if (!string.IsNullOrEmpty(entry.DueDate.Undefined))
                {
                    debt.Frequency = entry.DueDate.Undefined.ToString();
                }
                if (!string.IsNullOrEmpty(entry.DueDate.MonthUndefined))
                {
                    debt.Status = entry.DueDate.MonthUndefined;
                }
            }
            this.MapPartyName(entry.Party, debt.Details);
            debt.Account = RecordHelper.ParseOwnershipForm(entry.OwnershipForm).ToString();
            if (!string.IsNullOrEmpty(entry.Basis))
            {
                debt.Amount = entry.Basis;
            }
            if (!string.IsNullOrEmpty(entry.Document))
            {
                debt.Amount = entry.Document;
            }
            if (entry.Paid > decimal.Zero)
            {
                debt.Reason = entry.Paid.ToString();
            }
            if (entry.Attachment != null && !string.IsNullOrEmpty(((RecordBase)entry.Attachment).Balance))
            {
                debt.Notes = ((RecordBase)entry.Attachment).Balance;
                this.MapStandaloneItem(entry.Attachment, caseFiles);
            }
        }

        public void MapTransferEntry(ProductBundle entry, IList<CaseFile> caseFiles, PriorityDebt debt)
        {
            // Priority counterpart of MapReceiptEntry; Code holds the numeric Priority status, and
            // every other step matches.
            debt.Code = this.ConvertEnumToString(RecordHelper.DocumentStatus.Priority);
            if (!string.IsNullOrEmpty(entry.Name))
            {
                debt.Title = entry.Name;
            }
            if (entry.Sum > decimal.Zero)
            {
                debt.Terms = entry.Sum.ToString();
            }
            if (entry.DueDate != null)
            {
                debt.Period = entry.DueDate.Date.ToShortDateString();
                if (!string.IsNullOrEmpty(entry.DueDate.Undefined))
                {
                    debt.Frequency = entry.DueDate.Undefined.ToString();
                }
                if (!string.IsNullOrEmpty(entry.DueDate.MonthUndefined))
                {
                    debt.Status = entry.DueDate.MonthUndefined;
                }
            }
            this.MapPartyName(entry.Party, debt.Details);
            debt.Account = RecordHelper.ParseOwnershipForm(entry.OwnershipForm).ToString();
            if (!string.IsNullOrEmpty(entry.Basis))
            {
                debt.Amount = entry.Basis;
            }
            if (!string.IsNullOrEmpty(entry.Document))
            {
                debt.Amount = entry.Document;
            }
            if (entry.Paid > decimal.Zero)
            {
                debt.Reason = entry.Paid.ToString();
            }
            if (entry.Attachment != null && !string.IsNullOrEmpty(((RecordBase)entry.Attachment).Balance))
            {
                debt.Notes = ((RecordBase)entry.Attachment).Balance;
                this.MapStandaloneItem(entry.Attachment, caseFiles);
            }
        }

        public void MapAdjustmentEntry(ProductSpecial entry, IList<CaseFile> caseFiles, ContingentDebt debt)
        {
            // Contingent counterpart of MapReceiptEntry; Code holds the numeric Contingent status,
            // and every other step matches.
            debt.Code = this.ConvertEnumToString(RecordHelper.DocumentStatus.Contingent);
            if (!string.IsNullOrEmpty(entry.Name))
            {
                debt.Title = entry.Name;
            }
            if (entry.Sum > decimal.Zero)
            {
                debt.Terms = entry.Sum.ToString();
            }
            if (entry.DueDate != null)
            {
                debt.Period = entry.DueDate.Date.ToShortDateString();
                if (!string.IsNullOrEmpty(entry.DueDate.Undefined))
                {
                    debt.Frequency = entry.DueDate.Undefined.ToString();
                }
                if (!string.IsNullOrEmpty(entry.DueDate.MonthUndefined))
                {
                    debt.Status = entry.DueDate.MonthUndefined;
                }
            }
            this.MapPartyName(entry.Party, debt.Details);
            debt.Account = RecordHelper.ParseOwnershipForm(entry.OwnershipForm).ToString();
            if (!string.IsNullOrEmpty(entry.Basis))
            {
                debt.Amount = entry.Basis;
            }
            if (!string.IsNullOrEmpty(entry.Document))
            {
                debt.Amount = entry.Document;
            }
            if (entry.Paid > decimal.Zero)
            {
                debt.Reason = entry.Paid.ToString();
            }
            if (entry.Attachment != null && !string.IsNullOrEmpty(((RecordBase)entry.Attachment).Balance))
            {
                debt.Notes = ((RecordBase)entry.Attachment).Balance;
                this.MapStandaloneItem(entry.Attachment, caseFiles);
            }
        }

        public void MapRefundEntry(ProductSubscription entry, IList<CaseFile> caseFiles, DisputedDebt debt)
        {
            // Disputed counterpart of MapReceiptEntry; Code holds the numeric Disputed status.
            debt.Code = this.ConvertEnumToString(RecordHelper.DocumentStatus.Disputed);
            if (!string.IsNullOrEmpty(entry.Name))
            {
                debt.Title = entry.Name;
            }
            if (entry.Sum > decimal.Zero)
            {
                debt.Terms = entry.Sum.ToString();
            }
            if (entry.DueDate != null)
            {
                debt.Period = entry.DueDate.Date.ToShortDateString();
                if (!string.IsNullOrEmpty(entry.DueDate.Undefined))
                {
                    debt.Frequency = entry.DueDate.Undefined.ToString();
                }
                if (!string.IsNullOrEmpty(entry.DueDate.MonthUndefined))
                {
                    debt.Status = entry.DueDate.MonthUndefined;
                }
            }
            // Account is set before the party here, unlike in the other debt mappers. The two
            // steps write different members, so the order does not change the result.
            debt.Account = RecordHelper.ParseOwnershipForm(entry.OwnershipForm).ToString();
            this.MapPartyName(entry.Party, debt.Details);
            if (!string.IsNullOrEmpty(entry.Basis))
            {
                debt.Amount = entry.Basis;
            }
            if (!string.IsNullOrEmpty(entry.Document))
            {
                debt.Amount = entry.Document;
            }
            if (entry.Paid > decimal.Zero)
            {
                debt.Reason = entry.Paid.ToString();
            }
            if (entry.Attachment != null && !string.IsNullOrEmpty(((RecordBase)entry.Attachment).Balance))
            {
                debt.Notes = ((RecordBase)entry.Attachment).Balance;
                this.MapStandaloneItem(entry.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Writes the income lists to the income set
        /// </summary>
        public void MapSectionGroups(Order order, IList<CaseFile> caseFiles, IncomeSet incomes)
        {
            // There are seven income lists, each built only when its order part and Items exist.
            // Header, Body, Footer, Summary, Appendix, Addenda and Remarks feed wages, salaries,
            // dividends, rentals, alimony, pensions and other income, in that order. Every list is
            // new and replaces its IncomeSet member.
            if (order.Header != null && order.Header.Items != null)
            {
                List<WageIncome> wages = new List<WageIncome>();
                foreach (LineDiscount line in order.Header.Items)
                {
                    WageIncome income = new WageIncome();
                    this.MapFixedAssetEntry(line, caseFiles, income);
                    wages.Add(income);
                }
                incomes.Wages = wages;
            }
            if (order.Body != null && order.Body.Items != null)
            {
                List<SalaryIncome> salaries = new List<SalaryIncome>();
                foreach (LineTax line in order.Body.Items)
                {
                    SalaryIncome income = new SalaryIncome();
                    this.MapFixedAssetDisposal(line, caseFiles, income);
                    salaries.Add(income);
                }
                incomes.Salaries = salaries;
            }
            if (order.Footer != null && order.Footer.Items != null)
            {
                List<DividendIncome> dividends = new List<DividendIncome>();
                foreach (LineFee line in order.Footer.Items)
                {
                    DividendIncome income = new DividendIncome();
                    this.MapFixedAssetTransfer(line, caseFiles, income);
                    dividends.Add(income);
                }
                incomes.Dividends = dividends;
            }
            if (order.Summary != null && order.Summary.Items != null)
            {
                List<RentalIncome> rentals = new List<RentalIncome>();
                foreach (LineRebate line in order.Summary.Items)
                {
                    RentalIncome income = new RentalIncome();
                    this.MapFixedAssetRevaluation(line, caseFiles, income);
                    rentals.Add(income);
                }
                incomes.Rentals = rentals;
            }
            if (order.Appendix != null && order.Appendix.Items != null)
            {
                List<AlimonyIncome> alimony = new List<AlimonyIncome>();
                foreach (LineCredit line in order.Appendix.Items)
                {
                    AlimonyIncome income = new AlimonyIncome();
                    this.MapFixedAssetImpairment(line, caseFiles, income);
                    alimony.Add(income);
                }
                incomes.Alimony = alimony;
            }
            if (order.Addenda != null && order.Addenda.Items != null)
            {
                List<PensionIncome> pensions = new List<PensionIncome>();
                foreach (LineCharge line in order.Addenda.Items)
                {
                    PensionIncome income = new PensionIncome();
                    this.MapFixedAssetAddition(line, caseFiles, income);
                    pensions.Add(income);
                }
                incomes.Pensions = pensions;
            }
            if (order.Remarks != null && order.Remarks.Items != null)
            {
                List<OtherIncome> otherIncomes = new List<OtherIncome>();
                foreach (LineSurcharge line in order.Remarks.Items)
                {
                    OtherIncome income = new OtherIncome();
                    this.MapFixedAssetWriteOff(line, caseFiles, income);
                    otherIncomes.Add(income);
                }
                incomes.OtherIncomes = otherIncomes;
            }
        }

        /// <summary>
        /// Shared pattern of the seven income mappers. Label starts as the fixed StringTable label
        /// and is replaced by line.Name when present. Currency holds the numeric IncomeKind, and
        /// AmountText overrides Amount when both are given. For example, Amount "1200" with
        /// AmountText "1200 monthly" ends as "1200 monthly".
        /// </summary>
        public void MapFixedAssetEntry(LineDiscount line, IList<CaseFile> caseFiles, WageIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.WageIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Wages);
            // Note is written only for a non-empty OwnershipForm, so a blank form leaves Note
            // unset rather than storing a parse result.
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            // Share goes to Reason as current-culture decimal text, only when positive; 0.5
            // becomes "0.5" under an English culture.
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            // Code receives the attachment's RecordBase Balance, which MapStandaloneItem also uses
            // as the new case file's CaseId, so the income and its attached case file share that
            // text.
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Salary variant of MapFixedAssetEntry; only the StringTable label and the IncomeKind
        /// value differ.
        /// </summary>
        public void MapFixedAssetDisposal(LineTax line, IList<CaseFile> caseFiles, SalaryIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.SalaryIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Salary);
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Dividend variant of MapFixedAssetEntry; only the StringTable label and the IncomeKind
        /// value differ.
        /// </summary>
        public void MapFixedAssetTransfer(LineFee line, IList<CaseFile> caseFiles, DividendIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.DividendIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Dividends);
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Rental variant of MapFixedAssetEntry; only the StringTable label and the IncomeKind
        /// value differ.
        /// </summary>
        public void MapFixedAssetRevaluation(LineRebate line, IList<CaseFile> caseFiles, RentalIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.RentalIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Rental);
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Alimony variant of MapFixedAssetEntry; only the StringTable label and the IncomeKind
        /// value differ.
        /// </summary>
        public void MapFixedAssetImpairment(LineCredit line, IList<CaseFile> caseFiles, AlimonyIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.AlimonyIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Alimony);
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Pension variant of MapFixedAssetEntry; only the StringTable label and the IncomeKind
        /// value differ.
        /// </summary>
        public void MapFixedAssetAddition(LineCharge line, IList<CaseFile> caseFiles, PensionIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.PensionIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Pension);
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Other-income variant of MapFixedAssetEntry; only the StringTable label and the
        /// IncomeKind value differ.
        /// </summary>
        public void MapFixedAssetWriteOff(LineSurcharge line, IList<CaseFile> caseFiles, OtherIncome income)
        {
            this.MapPartyName(line.Party, income.Details);
            income.Label = StringTable.OtherIncomeLabel;
            if (!string.IsNullOrEmpty(line.Payer))
            {
                income.Employer = line.Payer;
            }
            if (!string.IsNullOrEmpty(line.Started))
            {
                income.Start = line.Started;
            }
            income.Currency = this.ConvertEnumToString(RecordHelper.IncomeKind.Other);
            if (!string.IsNullOrEmpty(line.OwnershipForm))
            {
                income.Note = RecordHelper.ParseOwnershipForm(line.OwnershipForm).ToString();
            }
            if (!string.IsNullOrEmpty(line.Amount))
            {
                income.Amount = line.Amount;
            }
            if (!string.IsNullOrEmpty(line.AmountText))
            {
                income.Amount = line.AmountText;
            }
            if (!string.IsNullOrEmpty(line.State))
            {
                income.Status = line.State;
            }
            this.MapPartyName(line.Party, income.Details);
            if (line.Share > decimal.Zero)
            {
                income.Reason = line.Share.ToString();
            }
            if (!string.IsNullOrEmpty(line.Name))
            {
                income.Label = line.Name;
            }
            if (line.Attachment != null && !string.IsNullOrEmpty(((RecordBase)line.Attachment).Balance))
            {
                income.Code = ((RecordBase)line.Attachment).Balance;
                this.MapStandaloneItem(line.Attachment, caseFiles);
            }
        }

        /// <summary>
        /// Writes the invoices to the asset list
        /// </summary>
        public void MapDepreciationItems(Invoice[] invoices, List<Asset> assets)
        {
            // Each invoice yields one asset, in source order, appended to the list the caller
            // supplies. No case files are touched, so invoices add nothing to the bundle's
            // CaseFiles.
            foreach (Invoice invoice in invoices)
            {
                Asset asset = new Asset();
                PartyDetails party = new PartyDetails();
                this.MapPartyName(invoice.Client, party);
                asset.Details = party;
                if (!string.IsNullOrEmpty(invoice.Number))
                {
                    asset.Name = invoice.Number;
                }
                if (!string.IsNullOrEmpty(invoice.Memo))
                {
                    // Memo passes through ToCurrencyLabel before it is stored. Status, below,
                    // passes through ToAccountTypeLabel even when blank, so Location is always
                    // assigned.
                    asset.Description = RecordHelper.ToCurrencyLabel(invoice.Memo);
                }
                // IssueDate is always written, in the current culture's short date form. Total is
                // written only when positive.
                asset.Status = invoice.IssueDate.ToShortDateString();
                if (invoice.Total > decimal.Zero)
                {
                    asset.Notes = invoice.Total.ToString();
                }
                if (!string.IsNullOrEmpty(invoice.Title))
                {
                    asset.Reference = invoice.Title;
                }
                asset.Location = RecordHelper.ToAccountTypeLabel(invoice.Status);
                if (!string.IsNullOrEmpty(invoice.Reference))
                {
                    asset.Period = invoice.Reference;
                }
                assets.Add(asset);
            }
        }

        /// <summary>
        /// Writes the invoice lines to the vehicle list
        /// </summary>
        public void MapLeaseItems(InvoiceLine[] lines, List<Vehicle> vehicles)
        {
            foreach (InvoiceLine line in lines)
            {
                Vehicle vehicle = new Vehicle();
                PartyDetails party = new PartyDetails();
                this.MapPartyName(line.Vendor, party);
                vehicle.Details = party;
                if (!string.IsNullOrEmpty(line.Description))
                {
                    vehicle.Label = line.Description;
                }
                if (!string.IsNullOrEmpty(line.Sku))
                {
                    // Sku is parsed with ParseLegalForm and stored as the text of the result.
                    // Quantity fills Year and UnitPrice fills Plate, each only when above zero.
                    vehicle.Model = RecordHelper.ParseLegalForm(line.Sku).ToString();
                }
                if (line.Quantity > decimal.Zero)
                {
                    vehicle.Year = line.Quantity.ToString();
                }
                if (line.UnitPrice > decimal.Zero)
                {
                    vehicle.Plate = line.UnitPrice.ToString();
                }
                // Delivery is optional. When present, its Date always fills Owner, while its two
                // text parts fill State and Lienholder only when non-empty.
                if (line.Delivery != null)
                {
                    if (!string.IsNullOrEmpty(line.Delivery.MonthUndefined))
                    {
                        vehicle.State = line.Delivery.MonthUndefined;
                    }
                    vehicle.Owner = line.Delivery.Date.ToShortDateString();
                    if (!string.IsNullOrEmpty(line.Delivery.Undefined))
                    {
                        vehicle.Lienholder = line.Delivery.Undefined;
                    }
                }
                vehicles.Add(vehicle);
            }
        }

        /// <summary>
        /// Writes the records to the insurance list
        /// </summary>
        public void MapTaxEntries(Record[] records, List<Insurance2> policies)
        {
            // One policy is made per record. Code is turned into a label through ToSecurityLabel,
            // and Quantity, Price and Total are written as text only when above zero.
            foreach (Record record in records)
            {
                Insurance2 policy = new Insurance2();
                if (!string.IsNullOrEmpty(record.Code))
                {
                    policy.Notes = RecordHelper.ToSecurityLabel(record.Code);
                }
                if (!string.IsNullOrEmpty(record.Label))
                {
                    policy.Carrier = record.Label;
                }
                if (record.Quantity > 0)
                {
                    policy.Holder = record.Quantity.ToString();
                }
                if (record.Price > decimal.Zero)
                {
                    policy.PolicyNumber = record.Price.ToString();
                }
                if (record.Total > decimal.Zero)
                {
                    policy.Coverage = record.Total.ToString();
                }
                policies.Add(policy);
            }
        }

        /// <summary>
        /// Sorts the record groups into the expense set by their kind
        /// </summary>
        public void MapEntryGroups(RecordGroup[] groups, IList<CaseFile> caseFiles, ExpenseSet expenses)
        {
            // Dispatches on Title with ordinal, case-sensitive equality against five StringTable
            // keys; the first match wins. A group whose title matches none is skipped without a
            // trace. Expense lists are appended to, not replaced, so ExpenseSet must create them,
            // and groups with the same title each add an entry.
            foreach (RecordGroup entryGroup in groups)
            {
                string title = entryGroup.Title;
                if (title == StringTable.HousingExpenseKey)
                {
                    HousingExpense housing = new HousingExpense();
                    this.MapTypeAEntry(entryGroup, caseFiles, housing);
                    expenses.Housing.Add(housing);
                }
                else if (title == StringTable.UtilityExpenseKey)
                {
                    UtilityExpense utility = new UtilityExpense();
                    this.MapTypeBEntry(entryGroup, caseFiles, utility);
                    expenses.Utilities.Add(utility);
                }
                else if (title == StringTable.FoodExpenseKey)
                {
                    FoodExpense food = new FoodExpense();
                    this.MapTypeCEntry(entryGroup, caseFiles, food);
                    expenses.Food.Add(food);
                }
                else if (title == StringTable.TransportExpenseKey)
                {
                    TransportExpense transport = new TransportExpense();
                    this.MapTypeDEntry(entryGroup, caseFiles, transport);
                    expenses.Transport.Add(transport);
                }
                else if (title == StringTable.MedicalExpenseKey)
                {
                    MedicalExpense medical = new MedicalExpense();
                    this.MapTypeEEntry(entryGroup, caseFiles, medical);
                    expenses.Medical.Add(medical);
                }
            }
        }

        /// <summary>
        /// Housing differs from the other four expense mappers. It has no Note branch, so Period
        /// and Details are never set here. Its Kind is the YesNo2.Yes value minus one rather than
        /// an ExpenseKind value plus one. An int-backed enum's GetHashCode is its value, so Yes = 1
        /// gives "0".
        /// </summary>
        public void MapTypeAEntry(RecordGroup entryGroup, IList<CaseFile> caseFiles, HousingExpense expense)
        {
            expense.Title = StringTable.HousingExpenseLabel;
            if (!string.IsNullOrEmpty(entryGroup.Subtitle))
            {
                expense.Title = entryGroup.Subtitle;
            }
            // Amount is stored in Address as current-culture decimal text, only when positive.
            if (entryGroup.Amount > decimal.Zero)
            {
                expense.Address = entryGroup.Amount.ToString();
            }
            expense.Kind = (RecordHelper.YesNo2.Yes.GetHashCode() - 1).ToString();
            // Same attachment rule as the debts: a non-empty RecordBase Balance on Status sets
            // Notes and adds a case file, unless one with that CaseId and jurisdiction already
            // exists.
            if (entryGroup.Status != null && !string.IsNullOrEmpty(((RecordBase)entryGroup.Status).Balance))
            {
                expense.Notes = ((RecordBase)entryGroup.Status).Balance;
                this.MapStandaloneItem(entryGroup.Status, caseFiles);
            }
        }

        public void MapTypeBEntry(RecordGroup entryGroup, IList<CaseFile> caseFiles, UtilityExpense expense)
        {
            expense.Title = StringTable.UtilityExpenseLabel;
            if (!string.IsNullOrEmpty(entryGroup.Subtitle))
            {
                expense.Title = entryGroup.Subtitle;
            }
            if (entryGroup.Amount > decimal.Zero)
            {
                expense.Address = entryGroup.Amount.ToString();
            }
            // Kind is the ExpenseKind member's value plus one, since an int-backed enum's
            // GetHashCode returns its value; a Utilities value of 1 would give "2".
            expense.Kind = (RecordHelper.ExpenseKind.Utilities.GetHashCode() + 1).ToString();
            // Note must equal PartyFlag.A's name exactly (ordinal, case-sensitive) to store A's
            // numeric value and copy the Kind record's party into Details. Any other non-empty
            // Note stores a's value and leaves Details alone. So "A" maps the party, while "a" or
            // "B" does not, and a blank Note sets neither.
            if (!string.IsNullOrEmpty(entryGroup.Note))
            {
                if (entryGroup.Note == RecordHelper.PartyFlag.A.ToString())
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.A);
                    this.MapPartyName(entryGroup.Kind, expense.Details);
                }
                else
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.a);
                }
            }
            if (entryGroup.Status != null && !string.IsNullOrEmpty(((RecordBase)entryGroup.Status).Balance))
            {
                expense.Notes = ((RecordBase)entryGroup.Status).Balance;
                this.MapStandaloneItem(entryGroup.Status, caseFiles);
            }
        }

        /// <summary>
        /// Food variant of MapTypeBEntry; only the default title and the ExpenseKind member differ.
        /// </summary>
        public void MapTypeCEntry(RecordGroup entryGroup, IList<CaseFile> caseFiles, FoodExpense expense)
        {
            expense.Title = StringTable.FoodExpenseLabel;
            if (!string.IsNullOrEmpty(entryGroup.Subtitle))
            {
                expense.Title = entryGroup.Subtitle;
            }
            if (entryGroup.Amount > decimal.Zero)
            {
                expense.Address = entryGroup.Amount.ToString();
            }
            expense.Kind = (RecordHelper.ExpenseKind.Food.GetHashCode() + 1).ToString();
            if (!string.IsNullOrEmpty(entryGroup.Note))
            {
                if (entryGroup.Note == RecordHelper.PartyFlag.A.ToString())
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.A);
                    this.MapPartyName(entryGroup.Kind, expense.Details);
                }
                else
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.a);
                }
            }
            if (entryGroup.Status != null && !string.IsNullOrEmpty(((RecordBase)entryGroup.Status).Balance))
            {
                expense.Notes = ((RecordBase)entryGroup.Status).Balance;
                this.MapStandaloneItem(entryGroup.Status, caseFiles);
            }
        }

        /// <summary>
        /// Transport variant of MapTypeBEntry; only the default title and the ExpenseKind member
        /// differ.
        /// </summary>
        public void MapTypeDEntry(RecordGroup entryGroup, IList<CaseFile> caseFiles, TransportExpense expense)
        {
            expense.Title = StringTable.TransportExpenseLabel;
            if (!string.IsNullOrEmpty(entryGroup.Subtitle))
            {
                expense.Title = entryGroup.Subtitle;
            }
            if (entryGroup.Amount > decimal.Zero)
            {
                expense.Address = entryGroup.Amount.ToString();
            }
            expense.Kind = (RecordHelper.ExpenseKind.Transport.GetHashCode() + 1).ToString();
            if (!string.IsNullOrEmpty(entryGroup.Note))
            {
                if (entryGroup.Note == RecordHelper.PartyFlag.A.ToString())
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.A);
                    this.MapPartyName(entryGroup.Kind, expense.Details);
                }
                else
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.a);
                }
            }
            if (entryGroup.Status != null && !string.IsNullOrEmpty(((RecordBase)entryGroup.Status).Balance))
            {
                expense.Notes = ((RecordBase)entryGroup.Status).Balance;
                this.MapStandaloneItem(entryGroup.Status, caseFiles);
            }
        }

        /// <summary>
        /// Medical variant of MapTypeBEntry; only the default title and the ExpenseKind member
        /// differ.
        /// </summary>
        public void MapTypeEEntry(RecordGroup entryGroup, IList<CaseFile> caseFiles, MedicalExpense expense)
        {
            expense.Title = StringTable.MedicalExpenseLabel;
            if (!string.IsNullOrEmpty(entryGroup.Subtitle))
            {
                expense.Title = entryGroup.Subtitle;
            }
            if (entryGroup.Amount > decimal.Zero)
            {
                expense.Address = entryGroup.Amount.ToString();
            }
            expense.Kind = (RecordHelper.ExpenseKind.Medical.GetHashCode() + 1).ToString();
            if (!string.IsNullOrEmpty(entryGroup.Note))
            {
                if (entryGroup.Note == RecordHelper.PartyFlag.A.ToString())
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.A);
                    this.MapPartyName(entryGroup.Kind, expense.Details);
                }
                else
                {
                    expense.Period = this.ConvertEnumToString(RecordHelper.PartyFlag.a);
                }
            }
            if (entryGroup.Status != null && !string.IsNullOrEmpty(((RecordBase)entryGroup.Status).Balance))
            {
                expense.Notes = ((RecordBase)entryGroup.Status).Balance;
                this.MapStandaloneItem(entryGroup.Status, caseFiles);
            }
        }

        /// <summary>
        /// Adds the attached document to the case files unless it is already there
        /// </summary>
        /// <param name="note">The attached document.</param>
        /// <param name="caseFiles">The case files.</param>
        public void MapStandaloneItem(Note note, IList<CaseFile> caseFiles)
        {
            // Every caller checks the RecordBase Balance first, so CaseId is always set when this
            // is called from this class. Jurisdiction is never set, so an attachment whose Balance
            // equals an asset's Balance shares its CaseFile default jurisdiction and is not added
            // again.
            CaseFile caseFile = new CaseFile();
            if (!string.IsNullOrEmpty(((RecordBase)note).Balance))
            {
                caseFile.CaseId = ((RecordBase)note).Balance;
            }
            if (!string.IsNullOrEmpty(note.Title))
            {
                caseFile.Status = note.Title;
            }
            if (!string.IsNullOrEmpty(note.Comment))
            {
                caseFile.Notes = note.Comment;
            }
            // Writes into the Details that a new CaseFile already holds, so that instance must
            // exist. MapAssetItem, by contrast, replaces Details with a fresh PartyDetails.
            if (note.Holder != null)
            {
                this.MapPartyName(note.Holder, caseFile.Details);
            }
            // note.Balance is read without the cast. Where Note declares its own Balance, it is a
            // different member from the RecordBase Balance used for CaseId; it fills Reference.
            if (!string.IsNullOrEmpty(note.Balance))
            {
                caseFile.Reference = note.Balance;
            }
            // Kind is checked only for null, so an empty string is copied. It is also not
            // lower-cased as in MapAssetItem and MapInventoryItem, so the same kind can appear in
            // two casings among case files.
            if (note.Kind != null)
            {
                caseFile.FilingDate = note.Kind;
            }
            // Same duplicate check as MapReport: the first case file with a given CaseId and
            // Jurisdiction stays. A later attachment with the same pair is dropped along with its
            // Title, Comment and holder.
            if (caseFiles.Where(x => x.CaseId == caseFile.CaseId && x.Jurisdiction == caseFile.Jurisdiction).ToList().Count == 0)
            {
                caseFiles.Add(caseFile);
            }
        }

        /// <summary>
        /// Returns the enum member's underlying number as text through Convert.ToInt32, so a member
        /// with value 3 gives "3" and its name is never used. An underlying value outside the Int32
        /// range makes Convert throw an OverflowException.
        /// </summary>
        public string ConvertEnumToString(Enum value)
        {
            return Convert.ToInt32(value).ToString();
        }
    }
}
