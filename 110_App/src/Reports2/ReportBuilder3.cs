/*
 * Turns a debtor's personal-property list, pledged asset records and unverified debtor accounts
 * into a CardBatch of titled CardGroup sections, each holding Payment rows plus running min/max
 * totals. Two BuildReport overloads run the same pipeline: one reads from the database through
 * repositories and a PersonalPropertyService, the other from an in-memory PersonalPropertyContext.
 * Each overload first seeds the batch with fixed sections from CreateStaticSections. It then fills
 * property-group sections, pledge-category sections and a final debtor section. Every row is built
 * by CreatePayment and added to section totals, and usually to batch totals, by the AddTotals
 * overloads, which accumulate through Sum.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Core;
using App.Data4;
using App.Formats2;
using App.Forms2;
using App.Resources;
using BankCards;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using Dialogs2;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace Reports2
{
    /// <summary>
    /// Конвертер список личного имущества -> список ленточных форм для входяшего отчета финансового управляющего
    /// </summary>
    public class ReportBuilder3
    {
        /// <summary>
        /// Logger used only by GetOperationType to record JSON parsing failures without aborting
        /// the report.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(ReportBuilder3));

        /// <summary>
        /// Конвертация списока личного имущества,
        /// </summary>
        /// <param name="appraisal"></param>
        /// <returns></returns>
        public static CardBatch BuildReport(ManagerProcedureDataSet.ManagerProcedureRow appraisal)
        {
            // Builds the batch from database data keyed by appraisal.IdentifierValue4; the service
            // is opened on the shared connection.
            var service = new PersonalPropertyService(DbConnectionManager.Connection, Guid.Empty);

            // Categories from IsEnabled become the property-group sections, in the order returned.
            var propCategoryForService = service.IsEnabled();
            // Renames the OtherSecurities category before sections are built so its section gets
            // the replacement title; First throws InvalidOperationException if that category is
            // absent.
            propCategoryForService.First(c => c.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities)).Title =
                StringTable.bIB();
            var propCategoryForServices = propCategoryForService.ToList();

            //Получить список ОВ
            var personalPropItems = service.GetItems(appraisal.IdentifierValue4).ToList();
            // Copies every item except debtor-debt items whose JSON marks them NotIncluded, so
            // those debts appear in no section and in no total.
            var items = new List<PersonalPropertyItem>();
            foreach (var item in personalPropItems)
            {
                if (item.GroupId == GroupIds.DebtorsDebtGroupId)
                {
                    var debt = JsonConvert.DeserializeObject<DebtorsDebtItem>(item.ItemInfo);
                    if (debt.NotIncluded)
                        continue;
                }
                items.Add(item);
            }

            // Static sections go in first, so later sections whose title is contained in one of
            // theirs merge into them instead of being appended.
            var reportType = new CardBatch();
            reportType.Cards(CreateStaticSections());
            reportType.Owner(CreateSummary());

            //Вводная часть 
            var index = 1;
            // These locals are shared by the local functions below: OpenSection sets current and
            // matched, item adders write into current, and CloseSection reads matched, so every
            // section is handled as Open, add rows, Close.
            var sectionTitle = string.Empty;
            var current = new CardGroup();
            var matched = new CardGroup();

            // Builds a numbered candidate section, then reuses any existing card whose title
            // contains sectionTitle. For example, with index 3, a first "X" section becomes "3" +
            // separator + "X" and index moves to 4, while a second "X" merges into that card and
            // index stays 4.
            void OpenSection()
            {
                var section = new CardGroup();
                section.Title(index + StringTable.aCW() + sectionTitle);
                section.Owner(CreateSummary());
                section.Payments(new List<Payment>());
                current = section;
                matched = reportType.Cards().FirstOrDefault(c => c.Title().Contains(sectionTitle));
                if (matched != null)
                {
                    current = matched;
                }
                else
                {
                    index += 1;
                }
            }

            // Appends only a newly built section; a merged one is already in the batch and adding
            // it again would duplicate it.
            void CloseSection()
            {
                if (matched == null)
                {
                    reportType.Cards().Add(current);
                }
            }

            // Sets sectionTitle before OpenSection because OpenSection titles and matches by it;
            // rows are added in the filtered order of items.
            void AddGroupSection(PersonalPropertyGroup group)
            {
                var groupItems = items.Where(c => c.GroupId == group.GroupId).ToList();
                sectionTitle = group.Title;
                // Valuable, intellectual and custom groups all share the bIH title, so the first
                // creates a section and the rest merge into it.
                if (group.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty) ||
                    group.GroupId == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.IntellectualProperty) ||
                    group.IsCustom)
                {
                    sectionTitle = StringTable.bIH();
                }

                OpenSection();
                groupItems.ForEach(item => AddPropertyItem(reportType, current, item));
                CloseSection();
            }

            // Returns an empty creditor name when debt.ar() is true; otherwise it chains three
            // loads and reads only the first row of each result, so each must return at least one
            // row.
            string FindCreditorName(DebtAccount.ItemListRow debt)
            {
                if (debt.ar())
                    return string.Empty;

                var registry = new CreditorRegistryDataSet();
                AmountQueries.FillLogged(debt.I, registry, null, null);
                DataSetLoader2.LoadDataSetInTransaction(registry.a[0].CreditorId, registry, null);
                var contacts = AddressRepository.LoadByKey(registry.A[0].a, null, null);
                var creditorName = AddressRepository.GetDisplayAddress(contacts.A[0].A, true, true);
                if (!contacts.A[0].ar())
                    creditorName = string.Concat(creditorName, StringTable.bIc(), contacts.A[0].i);

                return creditorName;
            }

            // Declared before AddPledgeSection so the closure captures it; it is only filled
            // later, and it must be assigned before the pledge loop runs.
            var debtRecords = new List<DebtAccount.ItemListRow>();

            // Picks debt records whose B equals the category's A and titles the section by asset
            // group through GetSectionTitle, so categories of the same group merge into one
            // section.
            void AddPledgeSection(ItemGroup.AssetCategoryRow category)
            {
                var debts = debtRecords.Where(c => c.B == category.A).ToList();
                sectionTitle = GetSectionTitle(category.A);

                OpenSection();
                debts.ForEach(debt => AddDebtItem(reportType, current, debt, FindCreditorName(debt)));
                CloseSection();
            }

            // Order matters: property groups, then pledge categories, then debtors, since
            // numbering and merging depend on which sections already exist.
            propCategoryForServices.ForEach(AddGroupSection);

            var pledgeCategories = BalanceRepository.LoadById(appraisal.IdentifierValue4, null).A.ToList();
            debtRecords = RecordRepository2.LoadExtended(appraisal.IdentifierValue4).A.ToList();
            pledgeCategories.ForEach(AddPledgeSection);

            // Only debtors not marked IsVerified are reported; they all go into a single section
            // titled atJ.
            var debtors = OrderDataAccess.FetchByIdOnConnection(appraisal.IdentifierValue4, null, null).Debtors
                .Where(c => !c.IsVerified).ToList();
            sectionTitle = StringTable.atJ();

            OpenSection();
            debtors.ForEach(debtor => AddAccountItem(reportType, current, debtor));
            CloseSection();

            return reportType;
        }

        /// <summary>
        /// Конвертация списока личного имущества,
        /// </summary>
        /// <param name="appraisal"></param>
        /// <returns></returns>
        public static CardBatch BuildReport(PersonalPropertyContext appraisal)
        {
            //Получить список категорий ОВ
            var categories = appraisal.GetFlaggedReconciliations();
            // Same renaming as the database overload, applied to the row's a field; First throws
            // if no OtherSecurities category exists.
            categories.First(c => c.A == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities)).a = StringTable.bIB();
            var personalPropertyGroups = categories.ToList();

            //Получить список ОВ
            var personalPropItems = appraisal.PersonalProperties();
            // Same NotIncluded filter as the database overload, applied to the context's in-memory
            // items.
            var items = new List<PersonalPropertyItem>();
            foreach (var item in personalPropItems)
            {
                if (item.GroupId == GroupIds.DebtorsDebtGroupId)
                {
                    var debt = JsonConvert.DeserializeObject<DebtorsDebtItem>(item.ItemInfo);
                    if (debt.NotIncluded)
                        continue;
                }
                items.Add(item);
            }

            // From here the section building follows the database overload step by step; only the
            // data sources differ.
            var reportType = new CardBatch();
            reportType.Cards(CreateStaticSections());
            reportType.Owner(CreateSummary());

            //Вводная часть 
            var index = 1;
            var sectionTitle = string.Empty;
            var current = new CardGroup();
            var matched = new CardGroup();

            void OpenSection()
            {
                var section = new CardGroup();
                section.Title(index + StringTable.aCW() + sectionTitle);
                section.Owner(CreateSummary());
                section.Payments(new List<Payment>());
                current = section;
                matched = reportType.Cards().FirstOrDefault(c => c.Title().Contains(sectionTitle));
                if (matched != null)
                {
                    current = matched;
                }
                else
                {
                    index += 1;
                }
            }

            void CloseSection()
            {
                if (matched == null)
                {
                    reportType.Cards().Add(current);
                }
            }

            // Category rows use A as the group id, a as the title and b as the custom flag,
            // mirroring GroupId, Title and IsCustom above.
            void AddGroupSection(ItemGroup.AssetCategoryRow group)
            {
                var groupItems = items.Where(c => c.GroupId == group.A).ToList();
                sectionTitle = group.a;
                if (group.A == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty) ||
                    group.A == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.IntellectualProperty) ||
                    group.b)
                {
                    sectionTitle = StringTable.bIH();
                }

                OpenSection();
                groupItems.ForEach(item => AddPropertyItem(reportType, current, item));
                CloseSection();
            }

            // Resolves the creditor from the context's statements and schedules instead of
            // database loads; the same empty-name and suffix rules apply.
            string FindCreditorName(DebtAccount.ItemListRow debt)
            {
                if (debt.ar())
                    return string.Empty;

                var registryRow = appraisal.FindStatementLine(debt.I);
                var creditor = appraisal.Statements().A.A(registryRow.CreditorId);
                var contact = appraisal.FindSchedule(creditor.a);
                var creditorName = AddressRepository.FormatAddress(contact, true, true);
                if (!contact.ar())
                    creditorName = string.Concat(creditorName, StringTable.bIc(), contact.i);

                return creditorName;
            }

            // Taken from the context before the pledge loop, so AddPledgeSection sees it already
            // filled.
            var debtRecords = appraisal.Contracts().A;

            void AddPledgeSection(ItemGroup.AssetCategoryRow category)
            {
                var debts = debtRecords.Where(c => c.B == category.A).ToList();
                sectionTitle = GetSectionTitle(category.A);

                OpenSection();
                debts.ForEach(debt => AddDebtItem(reportType, current, debt, FindCreditorName(debt)));
                CloseSection();
            }

            personalPropertyGroups.ForEach(AddGroupSection);

            var pledgeCategories = appraisal.Reconciliations().A;
            // Pledge categories come from the context's Reconciliations, separate from the grouped
            // categories used above.
            EnumerableExtensions.ForEach<ItemGroup.AssetCategoryRow>(pledgeCategories, AddPledgeSection);

            // Only unverified debtors, the same as the database overload.
            var debtors = appraisal.Commitments().Debtors.Where(c => !c.IsVerified).ToList();
            sectionTitle = StringTable.atJ();

            OpenSection();
            debtors.ForEach(debtor => AddAccountItem(reportType, current, debtor));
            CloseSection();

            return reportType;
        }

        /// <summary>
        /// Every item adds to its section's totals, but only items with an empty counterparty A()
        /// string add to the batch totals, so rows with a document type are counted per section
        /// only.
        /// </summary>
        private static void AddPropertyItem(CardBatch report, CardGroup section, PersonalPropertyItem item)
        {
            var payment = ConvertItem(item);
            AddTotals(section, payment);
            if (string.IsNullOrEmpty(payment.Counterparty().A()))
            {
                AddTotals(report, payment);
            }
            section.Payments().Add(payment);
        }

        /// <summary>
        /// Builds a pledge row: operation from debt.aD unless debt.bh(), name from debt.C, price
        /// from debt.F, and debt.G as the excluded flag.
        /// </summary>
        private static void AddDebtItem(CardBatch report, CardGroup section, DebtAccount.ItemListRow debt,
            string creditorName)
        {
            var operation = string.Empty;
            if (!debt.bh())
                operation = debt.aD;

            var operationType = string.Empty;
            var name = debt.C;
            double price = debt.F;
            // Cash-asset and VAT records use debt.K as price and take debt.k as the operation type
            // unless it equals the CachedString993 sentinel.
            if (debt.B == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets) ||
                debt.B == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax))
            {
                if (debt.k != StringTable.CachedString993())
                    operationType = debt.k;
                price = debt.K;
                // Unless debt.ax() is true, the name is replaced by the dUo prefix, the first
                // loaded row's B, the LocalText487 separator and its c; with zero rows the plain
                // name stays.
                if (!debt.ax())
                {
                    var accounts = EntryRepository.LoadWithTransaction(debt.L, null);
                    if (accounts.A.M > 0)
                    {
                        name = string.Concat(StringTable.dUo(), accounts.A[0].B);
                        name = string.Concat(name, StringTable.LocalText487(), accounts.A[0].c);
                    }
                }
            }

            var payment = CreatePayment(name, operationType, debt.G, price, null, operation, creditorName);
            AddTotals(section, payment);
            // As in AddPropertyItem, a non-empty operation type keeps the row out of the batch
            // totals.
            if (string.IsNullOrEmpty(operationType))
            {
                AddTotals(report, payment);
            }
            section.Payments().Add(payment);
        }

        /// <summary>
        /// Debtor rows always count toward both section and batch totals, because their operation
        /// type is always empty.
        /// </summary>
        private static void AddAccountItem(CardBatch report, CardGroup section, DebtorsDataSet.DebtorsRow debtor)
        {
            var name = debtor.Code;
            // The name is Code, followed by the aDZ separator and Notes when Notes is not null.
            if (!debtor.IsNotesNull())
                name = name + StringTable.aDZ() + debtor.Notes;

            var operation = string.Empty;
            if (!debtor.IsChannelNull())
                operation = debtor.Channel;

            // The net amount becomes the manager price; any positive Fee forces it to zero, so
            // such debtors add nothing to the totals. For example, a net of 500 with Fee 10 gives
            // 0.
            double price = OrderDataAccess.ComputeNetAmount(debtor);
            if (debtor.Fee > 0d)
                price = 0d;

            // IsPrinted is passed as the excluded flag, which picks the measurement slot in
            // CreatePayment.
            var payment = CreatePayment(name, string.Empty, debtor.IsPrinted, price, null, operation, StringTable.ao());
            AddTotals(section, payment);
            AddTotals(report, payment);
            section.Payments().Add(payment);
        }

        /// <summary>
        /// Reads the aky key from the item's JSON and returns its text unless it equals the bIb
        /// sentinel; a missing key or any parse failure gives an empty string.
        /// </summary>
        private static string GetOperationType(PersonalPropertyItem personalPropItem)
        {
            var propertyViewDocumentName = string.Empty;
            try
            {
                var propertyInfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(personalPropItem.ItemInfo);
                if (propertyInfo.ContainsKey(StringTable.aky()))
                {
                    var documentTypeName = propertyInfo[StringTable.aky()].ToString();
                    if (documentTypeName != StringTable.bIb())
                        propertyViewDocumentName = documentTypeName;
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged and swallowed, so one malformed item cannot stop the
                // report.
                _log.ErrorFormat(StringTable.bIC(), ex);
            }

            return propertyViewDocumentName;
        }

        private static Payment ConvertItem(PersonalPropertyItem personalPropItem)
        {
            // Deserializes the item into its group-specific type; the name comes from IReportable
            // when implemented, otherwise it is empty.
            var property = PropertyItemFactory.DeserializeItem(personalPropItem.ItemInfo, personalPropItem.GroupId);
            var operation = string.IsNullOrEmpty(personalPropItem.ReasonForExcluded)
                ? string.Empty
                : personalPropItem.ReasonForExcluded;
            var operationType = GetOperationType(personalPropItem);
            var reportable = property as IReportable;
            var name = reportable != null ? reportable.GetReportString() : string.Empty;
            // Debtor-debt rows are named by the counterpart's Name plus aDZ plus INN, or by the
            // item's own Name when INN is empty.
            if (personalPropItem.GroupId == GroupIds.DebtorsDebtGroupId)
            {
                var debtItem = property as DebtorsDebtItem;
                if (string.IsNullOrEmpty(debtItem.INN))
                {
                    name = personalPropItem.Name;
                }
                else
                {
                    name = debtItem.Name + StringTable.aDZ() + debtItem.INN;
                }
            }

            // Prices stay null unless found. Sales parse their string prices, and a failed parse
            // leaves that price null. Accounts parse Balance into the manager price only, and
            // other types use the item's own numeric prices.
            double? priceByManager = null;
            double? priceByAppraiser = null;
            var propertyItem = property as PersonalPropertySale;
            if (propertyItem != null)
            {
                if (double.TryParse(propertyItem.PriceByManager, out var priceM))
                {
                    priceByManager = priceM;
                }

                if (double.TryParse(propertyItem.PriceByAppraiser, out var priceA))
                {
                    priceByAppraiser = priceA;
                }
            }
            else { 
                AccountItem accountItem = property as AccountItem;
                if (accountItem != null)
                {
                    if (double.TryParse(accountItem.Balance, out var balance))
                    {
                        priceByManager = balance;
                    }
                }
                else
                {
                    priceByManager = personalPropItem.PriceByManager;
                    priceByAppraiser = personalPropItem.PriceByAppraisal;
                }
            }
            // The excluded flag and the mortgagee name pass through unchanged; the mortgagee name
            // lands in the payment's Currency field.
            return CreatePayment(name, operationType, personalPropItem.IsExcluded, priceByManager, priceByAppraiser, operation, GetMortgageeName(property));
        }

        /// <summary>
        /// Returns empty unless the item is a sale with a mortgagee; when the mortgagee has an INN,
        /// it is appended after the bIc separator.
        /// </summary>
        private static string GetMortgageeName(BasePropertyItem item)
        {
            var propertyItem = item as PersonalPropertySale;

            if (propertyItem == null)
                return string.Empty;

            if (propertyItem.MortgageeItem == null)
                return string.Empty;

            var creditName = propertyItem.MortgageeItem.Name;

            if (!string.IsNullOrEmpty(propertyItem.MortgageeItem.Inn))
                creditName += StringTable.bIc() + propertyItem.MortgageeItem.Inn;

            return creditName;
        }

        /// <summary>
        /// Both prices are stored on the counterparty record. Excluded rows put them in the a()
        /// measurement and an empty one in A(), while included rows do the reverse, so the totals
        /// read a different slot depending on the flag.
        /// </summary>
        private static Payment CreatePayment(string name, string operationType,
            bool isExcluded, double? priceByManager, double? priceByAppraiser, string operation = "",
            string creditorName = "")
        {
            var payment = new Payment();
            payment.Reference(name);
            payment.Currency(creditorName);
            payment.IsSettled(isExcluded);
            var record = new AccountRecord();
            record.A(operationType);
            payment.Counterparty(record);
            if (payment.IsSettled())
            {
                var sumts = new OptionalMeasurements();
                sumts.SetMinValue(priceByManager);
                sumts.SetMaxValue(priceByAppraiser);
                payment.Counterparty().a(sumts);
                payment.Counterparty().A(new OptionalMeasurements());
            }
            else
            {
                payment.Counterparty().a(new OptionalMeasurements());
                var sum = new OptionalMeasurements();
                sum.SetMinValue(priceByManager);
                sum.SetMaxValue(priceByAppraiser);
                payment.Counterparty().A(sum);
            }

            payment.Memo(operation);
            return payment;
        }

        /// <summary>
        /// Adds the row's a() min and max to the batch summary's a(). For Secondary, it adds the
        /// row's max when that max is above zero, otherwise its min.
        /// </summary>
        private static void AddTotals(CardBatch propData, Payment propertyItemPropData)
        {
            propData.Owner().a().SetMinValue(Sum(propData.Owner().a().GetMinValue(), propertyItemPropData.Counterparty().a().GetMinValue()));
            propData.Owner().a().SetMaxValue(Sum(propData.Owner().a().GetMaxValue(), propertyItemPropData.Counterparty().a().GetMaxValue()));

            // A null max compares as not greater than zero, so a row with min 100 and no max adds
            // 100, and a row with max 200 adds 200.
            if (propertyItemPropData.Counterparty().Secondary().GetMaxValue() > 0)
                propData.Owner().Secondary().SetMaxValue(Sum(propData.Owner().Secondary().GetMaxValue(), propertyItemPropData.Counterparty().Secondary().GetMaxValue()));
            else
                propData.Owner().Secondary().SetMaxValue(Sum(propData.Owner().Secondary().GetMaxValue(), propertyItemPropData.Counterparty().Secondary().GetMinValue()));
        }

        /// <summary>
        /// Same accumulation as the batch overload, applied to one section's summary.
        /// </summary>
        private static void AddTotals(CardGroup whPropData, Payment currentData)
        {
            whPropData.Owner().a().SetMinValue(Sum(whPropData.Owner().a().GetMinValue(), currentData.Counterparty().a().GetMinValue()));

            whPropData.Owner().a().SetMaxValue(Sum(whPropData.Owner().a().GetMaxValue(), currentData.Counterparty().a().GetMaxValue()));

            if (currentData.Counterparty().Secondary().GetMaxValue() > 0)
                whPropData.Owner().Secondary().SetMaxValue(Sum(whPropData.Owner().Secondary().GetMaxValue(), currentData.Counterparty().Secondary().GetMaxValue()));
            else
                whPropData.Owner().Secondary().SetMaxValue(Sum(whPropData.Owner().Secondary().GetMaxValue(), currentData.Counterparty().Secondary().GetMinValue()));
        }

        /// <summary>
        /// A null addend leaves the total unchanged, and a null total starts from zero. For
        /// example, Sum(null, 5) is 5, Sum(3, null) is 3, and Sum(null, null) stays null.
        /// </summary>
        private static double? Sum(double? val1, double? val2)
        {
            if (val2 == null) return val1;

            if (val1 == null) val1 = 0f;
            return val1 + val2;
        }

        /// <summary>
        /// Both measurements start empty, so the first Sum into them starts from zero.
        /// </summary>
        private static AccountRecord CreateSummary()
        {
            var summary = new AccountRecord();
            summary.A(new OptionalMeasurements());
            summary.a(new OptionalMeasurements());
            return summary;
        }

        /// <summary>
        /// Creates seven unnumbered, empty sections in the fixed order shown. Each title is the
        /// category text plus a suffix, which is dUP for the bIe category and bID for the rest.
        /// </summary>
        private static List<CardGroup> CreateStaticSections()
        {
            var groupMarkCategory = StringTable.bID();
            string[] diliteCategory = new[]
            {
                StringTable.bId(),
                StringTable.bIE(),
                StringTable.bIe(),
                StringTable.bIF(),
                StringTable.bIf(),
                StringTable.bIG(),
                StringTable.bIg()
            };
            var map = new List<CardGroup>();
            EnumerableExtensions.ForEach<string>(diliteCategory, category =>
            {
                if (category == StringTable.bIe())
                {
                    groupMarkCategory = StringTable.dUP();
                }
                else
                {
                    groupMarkCategory = StringTable.bID();
                }

                var section = new CardGroup();
                section.Title(category + groupMarkCategory);
                section.Owner(CreateSummary());
                section.Payments(new List<Payment>());
                map.Add(section);
            });
            return map;
        }

        /// <summary>
        /// Maps a pledge category's asset group to one of four section titles. Real-estate groups
        /// share one title and transport with equipment share another. Cash assets get their own
        /// title, and every other group falls back to bIH, the same title used for valuable and
        /// custom property groups.
        /// </summary>
        private static string GetSectionTitle(Guid propertyTypeGroupId)
        {
            var incomamble = string.Empty;

            switch (RecordHelper.FindAssetGroup(propertyTypeGroupId))
            {
                case RecordHelper.AssetGroup.Buildings:
                case RecordHelper.AssetGroup.Constructions:
                case RecordHelper.AssetGroup.IncompleteConstruction:
                case RecordHelper.AssetGroup.LandPlot:
                case RecordHelper.AssetGroup.InsulatedSpace:
                    incomamble = StringTable.atG();
                    break;

                case RecordHelper.AssetGroup.Transport:
                case RecordHelper.AssetGroup.Equipment:
                    incomamble = StringTable.atg();
                    break;

                case RecordHelper.AssetGroup.CashAssets:

                    incomamble = StringTable.atH();
                    break;

                default:
                    incomamble =
                        StringTable.bIH();

                    break;
            }

            return incomamble;
        }
    }
}
