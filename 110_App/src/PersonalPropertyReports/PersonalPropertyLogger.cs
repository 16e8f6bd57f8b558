/*
 * Turns a personal-property item, or an item together with its earlier state, into readable text
 * and stores that text as an action-log record. WriteActionRecord is the entry point: it drops
 * calls it will not log, asks GetText for the text, and passes it to ActionLogController only when
 * the text is non-empty. GetText calls BuildCreatedText when no previous item is given and
 * BuildChangedText otherwise. Both builders branch on the item's GroupId and deserialize the JSON
 * in ItemInfo into the matching model. They then read the same JSON again as a
 * PersonalPropertySale for the exclusion, sale and mortgagee details that follow every group.
 * Labels and most formats come from StringTable, and any exception inside WriteActionRecord's try
 * block ends as one logged error rather than a thrown exception.
 */
using System;
using System.Data;
using GARTARO.ActionLog.Models;
using GARTARO.ActionLog.Utilites;
using GARTARO.DBHelpers;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Logs;
using OBVEVO.Domain.Models;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System.Text;
using GARTARO.ActionLog.Controllers;
using App.Resources;
using Dialogs2;

namespace PersonalPropertyReports
{
    /// <summary>
    /// Every member is static and the class keeps no instance state. The only shared members are
    /// the Log field and the format constants.
    /// </summary>
    public class PersonalPropertyLogger
    {
        #region Static

        #region Private

        #region log

        /// <summary>
        /// log4net logger keyed on this type. WriteActionRecord's catch block writes to it, so this
        /// is the one place a failed logging attempt becomes visible.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(PersonalPropertyLogger));

        #endregion

        #endregion

        #region Public

        #region Consts

        /// <summary>
        /// Change-description template: {0} is the field label, {1} the value before and {2} the
        /// value after, each quoted. Fixed connecting words sit between them, so the caller
        /// supplies only the label and the two values in that order.
        /// </summary>
        public const string ChangeFormatSimple = "{0} с \"{1}\" на \"{2}\"";
        /// <summary>
        /// Same shape as ChangeFormatSimple, but {3} is one shared suffix placed inside both
        /// quotes. A unit passed once as the fourth argument therefore appears after both the old
        /// and the new value.
        /// </summary>
        public const string ChangeFormatWithSuffix = "{0} с \"{1}{3}\" на \"{2}{3}\"";
        /// <summary>
        /// Variant where each side has its own suffix: the old value is {1} followed by {2}, and
        /// the new value is {3} followed by {4}. The argument order differs from
        /// ChangeFormatWithSuffix, so callers must pass label, before, beforeSuffix, after,
        /// afterSuffix.
        /// </summary>
        public const string ChangeFormatWithTwoSuffixes = "{0} с \"{1}{2}\" на \"{3}{4}\"";
        /// <summary>
        /// Money variant: {1} and {2} use the custom pattern #,#0.00, which gives group separators,
        /// exactly two decimals and a fixed currency suffix. Under an English culture 1234.5
        /// becomes "1,234.50"; the separators otherwise follow the current culture. The arguments
        /// must be numeric, because a string argument ignores the format pattern.
        /// </summary>
        public const string ChangeFormatMoney = "{0} с \"{1:#,#0.00} руб.\" на \"{2:#,#0.00} руб.\"";

        #endregion

        #region Methods

        #region Private

        /// <summary>
        /// Inserts the ActionType's database value into the StringTable.BQH template. The stored
        /// action name therefore depends on GetDatabaseValue, not on the enum member's name.
        /// </summary>
        private static string GetActionName(ActionType type)
        {
            return string.Format(StringTable.BQH(), type.GetDatabaseValue());
        }

        #endregion

        #region Public

        /// <summary>
        /// Writes one action-log entry for an item. Both the item's own ManProcId and the caller's
        /// manProcId are passed to GetDbModel. The record also carries the item's ItemId, and the
        /// section is always SectionType.BankruptcyEstate's database value.
        /// </summary>
        public static void WriteActionRecord(
               IDbConnection connection,
               Guid manProcId,
               ActionType actionType,
               PersonalPropertyItem item,
               PersonalPropertyItem itemBeforeChange = null)
        {
            try
            {
                // Two guard cases end the call without logging: an empty manProcId, and an
                // EditRecord action with no previous state, which would otherwise fall through to
                // the creation text. GetText decides by whether a previous item exists, not by
                // actionType. So any other action with a null itemBeforeChange is logged as a
                // creation, and any action with a previous item is logged as a change.
                if (manProcId == Guid.Empty || (actionType == ActionType.EditRecord && itemBeforeChange == null)) return;

                // The text decides whether anything is written. For a change, BuildChangedText
                // returns an empty string when no tracked field differs, and that suppresses the
                // record below.
                string logText = GetText(item, itemBeforeChange);

                if (!string.IsNullOrEmpty(logText))
                {
                    // The third argument is the formatted action name from GetActionName.
                    // StringTable.tJ() is passed as a further fixed value between the text and the
                    // item id.
                    ActionLogDBModel model = ActionLogController.GetDbModel(item.ManProcId, manProcId, GetActionName(actionType), SectionType.BankruptcyEstate.GetDatabaseValue(), logText, StringTable.tJ(), item.ItemId);
                    // Writes through the caller's connection. This method neither opens nor closes
                    // it, so the connection state and any surrounding transaction remain the
                    // caller's concern.
                    ActionLogController.CreateNewRecordInDB(connection, model);
                }
            }
            catch (Exception ex)
            {
                // Catches every exception from deserialization, text building or the database
                // write and logs it here. Callers get no signal that the record was not written.
                Log.Error(StringTable.BQh(), ex);
            }
        }

        /// <summary>
        /// Chooses the text builder by whether a previous item is given: null means the item is
        /// described in full as new; otherwise only the differences are described.
        /// </summary>
        private static string GetText(PersonalPropertyItem item, PersonalPropertyItem prev = null)
        {
            if (prev == null)
            {
                return BuildCreatedText(item);
            }

            return BuildChangedText(item, prev);
        }
        /// <summary>
        /// Describes one item in full. The GroupId chain selects one branch, which deserializes
        /// ItemInfo into that group's model and adds a labelled entry through AppendSeparated for
        /// each field that is present. Text fields that are null or empty are skipped. Numeric
        /// fields are kept only if they parse, and some branches also skip zero. After the group
        /// branch, exclusion, sale and mortgagee details are appended whatever the group.
        /// </summary>
        private static string BuildCreatedText(PersonalPropertyItem propertyItem)
        {
            StringBuilder sb = new StringBuilder();
            // typeText and name are shared by the branches below, and each branch assigns them
            // before reading them.
            string typeText, name;

            // Group ids are tested one after another. A GroupId that matches none of the known
            // groups falls through to the final branch and is read as a CustomItem.
            if (propertyItem.GroupId == GroupIds.ImmovableGroupId) //Недвижимость
            {
                // ItemInfo holds the group-specific JSON. Malformed JSON throws up to
                // WriteActionRecord's catch. If ItemInfo is the JSON literal null, item is null
                // and the property reads below throw instead.
                ImmovableItem item = JsonConvert.DeserializeObject<ImmovableItem>(propertyItem.ItemInfo);

                // The type text comes from the model's own GetItemTypeText and is appended under
                // the BQI label only when non-empty.
                typeText = item.GetItemTypeText();
                if (!string.IsNullOrEmpty(typeText))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQI(), typeText);

                name = item.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                decimal price;

                // The manager's price is stored as text. It must be non-empty, parse as a decimal
                // under the current culture, and be non-zero. So "0" and "abc" are both left out,
                // while "1500" is appended as the decimal 1500.
                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out price) && price != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), price);

                if (!string.IsNullOrEmpty(item.OwnershipKind))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQj(), item.OwnershipKind);

                // The address goes under the ca label; the custom branch uses the same label,
                // while the movable branch uses BQl.
                if (!string.IsNullOrEmpty(item.Address.FullAddress))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.ca(), item.Address.FullAddress);

                if (!string.IsNullOrEmpty(item.CadastralNumber))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQK(), item.CadastralNumber);

                if (!string.IsNullOrEmpty(item.Area))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQk(), item.Area);
            }
            else if (propertyItem.GroupId == GroupIds.MovableGroupId) //Движимое
            {
                // Movable items follow the immovable layout, but their type text goes under BQL
                // rather than BQI, and vehicle fields are added at the end.
                MovableItem item = JsonConvert.DeserializeObject<MovableItem>(propertyItem.ItemInfo);

                typeText = item.GetItemTypeText();
                if (!string.IsNullOrEmpty(typeText))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQL(), typeText);

                name = item.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                decimal price;

                // Unlike the immovable branch, there is no zero check here, so a price that parses
                // as 0 is still appended.
                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out price))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), price);

                if (!string.IsNullOrEmpty(item.OwnershipKind))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQj(), item.OwnershipKind);

                if (!string.IsNullOrEmpty(item.Address.FullAddress))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQl(), item.Address.FullAddress);

                if (!string.IsNullOrEmpty(item.VehicleBrand))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQM(), item.VehicleBrand);

                if (!string.IsNullOrEmpty(item.VehicleModel))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQm(), item.VehicleModel);

                if (!string.IsNullOrEmpty(item.MadeYear))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQN(), item.MadeYear);

                // Vehicle details depend on ItemType. When ItemType is empty, none of them are
                // appended. When it equals one of the StringTable values rA, awK or Bpn, only
                // VehicleNumber is added, under BQn. For any other type, the number goes under BQO
                // and the vehicle passport and GosRegNumber are added too.
                if (!string.IsNullOrEmpty(item.ItemType))
                {
                    if (item.ItemType == StringTable.rA() || item.ItemType == StringTable.awK() || item.ItemType == StringTable.Bpn())
                    {
                        if (!string.IsNullOrEmpty(item.VehicleNumber))
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQn(), item.VehicleNumber);
                    }
                    else
                    {
                        if (!string.IsNullOrEmpty(item.VehicleNumber))
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQO(), item.VehicleNumber);
                        if (!string.IsNullOrEmpty(item.VehiclePassport))
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQo(), item.VehiclePassport);
                        if (!string.IsNullOrEmpty(item.GosRegNumber))
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQP(), item.GosRegNumber);
                    }
                }
            }
            else if (propertyItem.GroupId == GroupIds.AccountGroupId) //Счета
            {
                // The subgroup text is always appended under BQI, with no emptiness check, before
                // the branch on the subgroup.
                AccountItem item = JsonConvert.DeserializeObject<AccountItem>(propertyItem.ItemInfo);
                DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQI(), item.GetItemSubGroupText());

                // The stored subgroup is an int compared with the BankAccount enum value cast to
                // int. Every other subgroup takes the shorter else path.
                if (item.AccountItemSubGroup == (int)AccountItemSubGroup.BankAccount)
                {
                    name = item.Name;
                    if (!string.IsNullOrEmpty(name))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                    // An account number equal to StringTable.BPV() is treated like a missing one
                    // and left out.
                    if (!string.IsNullOrEmpty(item.AccountNumber) && item.AccountNumber != StringTable.BPV())
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQp(), item.AccountNumber);

                    if (!string.IsNullOrEmpty(item.ItemType))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQQ(), item.ItemType);

                    DateTime date;
                    // The opening date must parse and also differ from default(DateTime), the
                    // value DateTime.TryParse leaves on failure. A kept date is written with
                    // ToShortDateString, so its appearance follows the current culture.
                    if (!string.IsNullOrEmpty(item.DateOpening) && DateTime.TryParse(item.DateOpening, out date))
                    {
                        if (date != new DateTime())
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQq(), date.ToShortDateString());
                    }

                    decimal balance;
                    // A bank account's balance is appended whenever it parses, including 0,
                    // whereas the non-bank branch below drops a zero amount.
                    if (!string.IsNullOrEmpty(item.Balance) && decimal.TryParse(item.Balance, out balance))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQR(), balance);

                    if (!string.IsNullOrEmpty(item.CurrencyName))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQr(), item.CurrencyName);
                }
                else
                {
                    name = item.Name;
                    if (!string.IsNullOrEmpty(name))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                    decimal summa;
                    // For the other subgroups the same Balance field appears under a different
                    // label, BQS, and only when non-zero.
                    if (!string.IsNullOrEmpty(item.Balance) && decimal.TryParse(item.Balance, out summa) && summa != 0)
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQS(), summa);

                    if (!string.IsNullOrEmpty(item.CurrencyName))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQr(), item.CurrencyName);
                }
            }
            else if (propertyItem.GroupId == GroupIds.SharesGroupId) //Долей и акций
            {
                // Share holdings start with the incorporation form text and the short name rather
                // than a type text and a full name.
                SharesItem item = JsonConvert.DeserializeObject<SharesItem>(propertyItem.ItemInfo);

                typeText = item.GetFormIncorporationText();
                if (!string.IsNullOrEmpty(typeText))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQs(), typeText);

                name = item.ShortName;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQT(), name);

                // value is reused for three parses. Each TryParse overwrites it and each append is
                // guarded by its own parse result, so an earlier value never leaks into a later
                // field.
                decimal value;

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out value) && value != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), value);

                if (!string.IsNullOrEmpty(item.CapitalSum) && decimal.TryParse(item.CapitalSum, out value) && value != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQt(), value);

                // ProportionPortion and ProportionStock are appended as raw text without parsing,
                // while ProportionNominal must parse as a non-zero decimal.
                if (!string.IsNullOrEmpty(item.ProportionPortion))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQU(), item.ProportionPortion);

                if (!string.IsNullOrEmpty(item.ProportionNominal) && decimal.TryParse(item.ProportionNominal, out value) && value != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQu(), value);

                if (!string.IsNullOrEmpty(item.ProportionStock))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQV(), item.ProportionStock);
            }
            else if (propertyItem.GroupId == GroupIds.OtherSecuritiesGroupId) //Ценных бумаг
            {
                // Other securities have no type text, and the name goes under BQv instead of the
                // common BQi label.
                OtherSecuritiesItem item = JsonConvert.DeserializeObject<OtherSecuritiesItem>(propertyItem.ItemInfo);

                name = item.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQv(), name);

                if (!string.IsNullOrEmpty(item.PersonReleasedSecurity))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQW(), item.PersonReleasedSecurity);

                decimal price;

                // price is reused for the nominal, the total and the manager's price. Each is
                // appended whenever it parses, zero included.
                if (!string.IsNullOrEmpty(item.Nominal) && decimal.TryParse(item.Nominal, out price))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQw(), price);

                if (!string.IsNullOrEmpty(item.Total) && decimal.TryParse(item.Total, out price))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQX(), price);

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out price))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), price);
            }
            else if (propertyItem.GroupId == GroupIds.ValuableGroupId) //Ценностей
            {
                // For valuables the manager's price comes before the type text, the reverse of the
                // immovable and movable branches.
                ValueableItem item = JsonConvert.DeserializeObject<ValueableItem>(propertyItem.ItemInfo);
                name = item.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                decimal value;
                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out value))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), value);

                typeText = item.GetItemTypeText();
                if (!string.IsNullOrEmpty(typeText))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQI(), typeText);

                // The storage type text is appended unconditionally, even when it is empty.
                DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQx(), item.GetStorageTypeText());

                // Only one kind of storage description is written: the storage address for
                // StorageType.Self, or the credit institution plus requisites for every other
                // storage type.
                if (item.StorageType == StorageType.Self)
                {
                    if (!string.IsNullOrEmpty(item.StorageAddress.FullAddress))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQY(), item.StorageAddress.FullAddress);
                }
                else
                {
                    if (!string.IsNullOrEmpty(item.StorageCreditInstitution))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQy(), item.StorageCreditInstitution);

                    if (!string.IsNullOrEmpty(item.StorageRequisitet))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQZ(), item.StorageRequisitet);
                }
            }
            else if (propertyItem.GroupId == GroupIds.DebtorsDebtGroupId) //Дебитор
            {
                // Receivables list the debtor's name, the basis, the claim amount and the
                // manager's price, each only when present and, for amounts, parseable.
                DebtorsDebtItem item = JsonConvert.DeserializeObject<DebtorsDebtItem>(propertyItem.ItemInfo);

                name = item.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQz(), name);

                if (!string.IsNullOrEmpty(item.Foundation))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BqA(), item.Foundation);

                decimal price;
                if (!string.IsNullOrEmpty(item.Price) && decimal.TryParse(item.Price, out price))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqa(), price);

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out price))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), price);

                // A creditor claim adds a label-only entry with no value, through the
                // AppendSeparated overload that takes just the label.
                if (item.IsCreditorClaimMade)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BqB());

                // BuildDebtorStatus summarises the receivable's status as one string, which is
                // appended only if non-empty.
                string value = DebtorStatusExtensions.BuildDebtorStatus(item);
                if (!string.IsNullOrEmpty(value))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqb(), value);
            }
            else if (propertyItem.GroupId == GroupIds.MeansGroupId) //Иные активы
            {
                // Other assets are not deserialized here. Name and price are read straight from
                // the PersonalPropertyItem; the price is a double, so a zero price is skipped by
                // direct comparison.
                name = propertyItem.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                double value = propertyItem.PriceByManager;
                if (value != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), value);
            }
            else //custom
            {
                // Custom items, and any group not matched above, are read as CustomItem.
                CustomItem item = JsonConvert.DeserializeObject<CustomItem>(propertyItem.ItemInfo);

                name = item.Name;
                if (!string.IsNullOrEmpty(name))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), name);

                int quantity;
                // Quantity must parse as an int and be non-zero. So "3" is appended as 3, while
                // "1.5" or "0" is left out.
                if (!string.IsNullOrEmpty(item.Quantity) && int.TryParse(item.Quantity, out quantity) && quantity != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BqC(), quantity);

                if (!string.IsNullOrEmpty(item.Address.FullAddress))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.ca(), item.Address.FullAddress);

                decimal price;
                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out price) && price != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), price);
            }

            // The exclusion flag adds the label-only Bqc entry, and a non-empty reason is added on
            // its own test. A reason is therefore logged even when IsExcluded is false.
            if (propertyItem.IsExcluded) DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqc());
            if (!string.IsNullOrEmpty(propertyItem.ReasonForExcluded))
                DebtorStatusExtensions.AppendSeparated(sb, StringTable.BqD(), propertyItem.ReasonForExcluded);

            // ItemInfo is read a second time as PersonalPropertySale to reach the sale and
            // mortgagee fields stored alongside the group fields. This happens even in the
            // other-assets branch, which did not use ItemInfo.
            PersonalPropertySale sale = JsonConvert.DeserializeObject<PersonalPropertySale>(propertyItem.ItemInfo);
            // A sold item adds the Bqd entry. The sale amount follows only when it parses as a
            // non-zero decimal.
            if (sale.IsSold)
            {
                DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqd());

                decimal saleAmount;
                if (!string.IsNullOrEmpty(sale.SaleAmount) && decimal.TryParse(sale.SaleAmount, out saleAmount) && saleAmount != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BqE(), saleAmount);
            }

            // The mortgagee block is written when the mortgagee name is non-empty. The name and
            // optional agreement are added with AppendFormat directly on the builder, so they
            // continue the Bqe entry instead of starting a separated one. The owned-by price after
            // Bqf is added the same way.
            if (!string.IsNullOrEmpty(sale.MortgageeItem.Name))
            {
                DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqe());

                sb.AppendFormat(StringTable.Rw(), sale.MortgageeItem.Name);
                if (!string.IsNullOrEmpty(sale.MortgageeItem.Agreement))
                    sb.AppendFormat(StringTable.BqF(), sale.MortgageeItem.Agreement);

                if (sale.OwnedByMortgagee)
                {
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqf());

                    decimal ownedByPrice;
                    if (!string.IsNullOrEmpty(sale.OwnedByPrice) && decimal.TryParse(sale.OwnedByPrice, out ownedByPrice) && ownedByPrice != 0)
                        sb.AppendFormat(StringTable.BqG(), ownedByPrice);
                }
            }

            // If nothing was appended the result is empty, and WriteActionRecord then writes
            // nothing.
            return sb.ToString();
        }
        /// <summary>
        /// Describes what changed between previous and current, using two builders. sbChange
        /// collects one entry per differing field. sb collects selected unchanged, non-empty values
        /// that identify the item, such as the name. The branch is chosen by current.GroupId, and
        /// both ItemInfo strings are deserialized into that group's model. The result is empty
        /// whenever sbChange is empty, even if sb has content, so an edit that touches no tracked
        /// field logs nothing.
        /// </summary>
        private static string BuildChangedText(PersonalPropertyItem current, PersonalPropertyItem previous)
        {
            StringBuilder sb = new StringBuilder();
            StringBuilder sbChange = new StringBuilder();

            // previous is deserialized with the current group's model. If the group itself changed
            // between the two states, the old JSON is still read as the new group's type.
            if (current.GroupId == GroupIds.ImmovableGroupId) //Недвижимость
            {
                ImmovableItem itemBefore = JsonConvert.DeserializeObject<ImmovableItem>(previous.ItemInfo);
                ImmovableItem itemAfter = JsonConvert.DeserializeObject<ImmovableItem>(current.ItemInfo);

                // Type texts are compared exactly as GetItemTypeText returns them, without the
                // null-to-empty step used for plain fields.
                string valueBefore = itemBefore.GetItemTypeText();
                string valueAfter = itemAfter.GetItemTypeText();

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqH(), valueBefore, valueAfter);

                // Null and empty are both mapped to string.Empty before comparing, so a field
                // going from null to "" is not reported. Whitespace is kept, so " " versus ""
                // still counts as a change.
                valueBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                valueAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                // The pattern for identifying fields: a changed value goes to sbChange with the
                // Bqg format, the field label and the old and new values. An unchanged non-empty
                // value goes to sb as context, under the label BuildCreatedText uses.
                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), valueAfter);

                decimal priceByManagerBefore, priceByManagerAfter;
                // TryParse results are ignored, so an unparseable, null or empty string leaves 0.
                // "" and "0" therefore compare equal and no change is logged between them. Decimal
                // equality ignores scale, so "10" and "10.00" are also equal.
                decimal.TryParse(itemBefore.PriceByManager, out priceByManagerBefore);
                decimal.TryParse(itemAfter.PriceByManager, out priceByManagerAfter);

                // Money changes use the BqI format instead of Bqg and pass the decimals
                // themselves, so the values stay numeric for formatting.
                if (priceByManagerBefore != priceByManagerAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), priceByManagerBefore, priceByManagerAfter);
                else if (priceByManagerAfter != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), priceByManagerAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.OwnershipKind) ? string.Empty : itemBefore.OwnershipKind;
                valueAfter = string.IsNullOrEmpty(itemAfter.OwnershipKind) ? string.Empty : itemAfter.OwnershipKind;

                // Ownership kind and address are reported only on change; unchanged values are not
                // added to sb.
                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqJ(), valueBefore, valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.Address.FullAddress) ? string.Empty : itemBefore.Address.FullAddress;
                valueAfter = string.IsNullOrEmpty(itemAfter.Address.FullAddress) ? string.Empty : itemAfter.Address.FullAddress;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqj(), valueBefore, valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.CadastralNumber) ? string.Empty : itemBefore.CadastralNumber;
                valueAfter = string.IsNullOrEmpty(itemAfter.CadastralNumber) ? string.Empty : itemAfter.CadastralNumber;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqK(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQK(), valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.Area) ? string.Empty : itemBefore.Area;
                valueAfter = string.IsNullOrEmpty(itemAfter.Area) ? string.Empty : itemAfter.Area;

                // Area is compared as text, so "50" and "50.0" count as a change. The change uses
                // the Bqk format with Bql as an extra trailing argument, and area is never added
                // as context.
                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqk(), StringTable.BqL(), valueBefore, valueAfter, StringTable.Bql());
            }
            else if (current.GroupId == GroupIds.MovableGroupId) //Движимое
            {
                // The movable branch mirrors the immovable one for type, name, price, ownership
                // and address, then compares the vehicle fields.
                MovableItem itemBefore = JsonConvert.DeserializeObject<MovableItem>(previous.ItemInfo);
                MovableItem itemAfter = JsonConvert.DeserializeObject<MovableItem>(current.ItemInfo);

                string valueBefore = itemBefore.GetItemTypeText();
                string valueAfter = itemAfter.GetItemTypeText();

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqM(), valueBefore, valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                valueAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), valueAfter);

                decimal priceByManagerBefore, priceByManagerAfter;
                decimal.TryParse(itemBefore.PriceByManager, out priceByManagerBefore);
                decimal.TryParse(itemAfter.PriceByManager, out priceByManagerAfter);

                if (priceByManagerBefore != priceByManagerAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), priceByManagerBefore, priceByManagerAfter);
                else if (priceByManagerAfter != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), priceByManagerAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.OwnershipKind) ? string.Empty : itemBefore.OwnershipKind;
                valueAfter = string.IsNullOrEmpty(itemAfter.OwnershipKind) ? string.Empty : itemAfter.OwnershipKind;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqJ(), valueBefore, valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.Address.FullAddress) ? string.Empty : itemBefore.Address.FullAddress;
                valueAfter = string.IsNullOrEmpty(itemAfter.Address.FullAddress) ? string.Empty : itemAfter.Address.FullAddress;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqm(), valueBefore, valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.VehicleBrand) ? string.Empty : itemBefore.VehicleBrand;
                valueAfter = string.IsNullOrEmpty(itemAfter.VehicleBrand) ? string.Empty : itemAfter.VehicleBrand;

                // The vehicle brand is an identifying field: when unchanged and non-empty, it is
                // added to sb under BQM.
                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqN(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQM(), valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.VehicleModel) ? string.Empty : itemBefore.VehicleModel;
                valueAfter = string.IsNullOrEmpty(itemAfter.VehicleModel) ? string.Empty : itemAfter.VehicleModel;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqn(), valueBefore, valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.MadeYear) ? string.Empty : itemBefore.MadeYear;
                valueAfter = string.IsNullOrEmpty(itemAfter.MadeYear) ? string.Empty : itemAfter.MadeYear;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqO(), valueBefore, valueAfter);

                // The normalised ItemType values only decide whether vehicle details are compared;
                // a change of ItemType itself is not written as an entry.
                valueBefore = string.IsNullOrEmpty(itemBefore.ItemType) ? string.Empty : itemBefore.ItemType;
                valueAfter = string.IsNullOrEmpty(itemAfter.ItemType) ? string.Empty : itemAfter.ItemType;

                // Vehicle fields are compared only when ItemType is non-empty and the same on both
                // sides. If ItemType changed or is empty, differences in number, passport or
                // GosRegNumber produce no entry.
                if (!string.IsNullOrEmpty(valueAfter) && valueBefore == valueAfter)
                {
                    // The same three StringTable values as in BuildCreatedText select the short
                    // form, which compares only VehicleNumber and uses it as context when
                    // unchanged.
                    if (itemAfter.ItemType == StringTable.rA() || itemAfter.ItemType == StringTable.awK() || itemAfter.ItemType == StringTable.Bpn())
                    {
                        valueBefore = string.IsNullOrEmpty(itemBefore.VehicleNumber) ? string.Empty : itemBefore.VehicleNumber;
                        valueAfter = string.IsNullOrEmpty(itemAfter.VehicleNumber) ? string.Empty : itemAfter.VehicleNumber;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqo(), valueBefore, valueAfter);
                        else if (!string.IsNullOrEmpty(valueAfter))
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQn(), valueAfter);
                    }
                    else
                    {
                        // For other types, the number and passport are reported only on change.
                        // GosRegNumber is also added to sb under BQP when it is unchanged.
                        valueBefore = string.IsNullOrEmpty(itemBefore.VehicleNumber) ? string.Empty : itemBefore.VehicleNumber;
                        valueAfter = string.IsNullOrEmpty(itemAfter.VehicleNumber) ? string.Empty : itemAfter.VehicleNumber;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqP(), valueBefore, valueAfter);

                        valueBefore = string.IsNullOrEmpty(itemBefore.VehiclePassport) ? string.Empty : itemBefore.VehiclePassport;
                        valueAfter = string.IsNullOrEmpty(itemAfter.VehiclePassport) ? string.Empty : itemAfter.VehiclePassport;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqp(), valueBefore, valueAfter);

                        valueBefore = string.IsNullOrEmpty(itemBefore.GosRegNumber) ? string.Empty : itemBefore.GosRegNumber;
                        valueAfter = string.IsNullOrEmpty(itemAfter.GosRegNumber) ? string.Empty : itemAfter.GosRegNumber;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqQ(), valueBefore, valueAfter);
                        else if (!string.IsNullOrEmpty(valueAfter))
                            DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQP(), valueAfter);
                    }
                }
            }
            else if (current.GroupId == GroupIds.AccountGroupId) //Счета
            {
                AccountItem itemBefore = JsonConvert.DeserializeObject<AccountItem>(previous.ItemInfo);
                AccountItem itemAfter = JsonConvert.DeserializeObject<AccountItem>(current.ItemInfo);

                // An unchanged subgroup goes into sb as context, while a changed one is reported
                // with the old and new subgroup texts.
                if (itemBefore.AccountItemSubGroup == itemAfter.AccountItemSubGroup)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQI(), itemAfter.GetItemSubGroupText());
                else
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqH(), itemBefore.GetItemSubGroupText(), itemAfter.GetItemSubGroupText());

                // The field set is chosen by the new subgroup, and the old model's same-named
                // fields are compared against it even when the subgroup changed.
                if (itemAfter.AccountItemSubGroup == (int)AccountItemSubGroup.BankAccount)
                {
                    string nameBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                    string nameAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                    if (nameBefore != nameAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), nameBefore, nameAfter);
                    else if (!string.IsNullOrEmpty(nameAfter))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), nameAfter);

                    // The StringTable.BPV() value is mapped to empty on both sides, so switching
                    // between it and an empty number is not a change.
                    string accountNumberBefore = string.IsNullOrEmpty(itemBefore.AccountNumber) || itemBefore.AccountNumber == StringTable.BPV() ? string.Empty : itemBefore.AccountNumber;
                    string accountNumberAfter = string.IsNullOrEmpty(itemAfter.AccountNumber) || itemAfter.AccountNumber == StringTable.BPV() ? string.Empty : itemAfter.AccountNumber;

                    if (accountNumberBefore != accountNumberAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqq(), accountNumberBefore, accountNumberAfter);
                    else if (!string.IsNullOrEmpty(accountNumberAfter))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQp(), accountNumberAfter);

                    string itemTypeBefore = string.IsNullOrEmpty(itemBefore.ItemType) ? string.Empty : itemBefore.ItemType;
                    string itemTypeAfter = string.IsNullOrEmpty(itemAfter.ItemType) ? string.Empty : itemAfter.ItemType;

                    if (itemTypeBefore != itemTypeAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqR(), itemTypeBefore, itemTypeAfter);
                    else if (!string.IsNullOrEmpty(itemTypeAfter))
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQQ(), itemTypeAfter);

                    DateTime dateOpeningBefore, dateOpeningAfter;
                    // An unparseable or missing date leaves default(DateTime), which then becomes
                    // an empty string. The comparison is on the short date text, so two times on
                    // the same day count as equal.
                    DateTime.TryParse(itemBefore.DateOpening, out dateOpeningBefore);
                    DateTime.TryParse(itemAfter.DateOpening, out dateOpeningAfter);

                    string stringDateOpeningBefore = dateOpeningBefore == new DateTime() ? string.Empty : dateOpeningBefore.ToShortDateString();
                    string stringDateOpeningAfter = dateOpeningAfter == new DateTime() ? string.Empty : dateOpeningAfter.ToShortDateString();

                    if (stringDateOpeningBefore != stringDateOpeningAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqr(), stringDateOpeningBefore, stringDateOpeningAfter);

                    decimal balanceBefore, balanceAfter;
                    decimal.TryParse(itemBefore.Balance, out balanceBefore);
                    decimal.TryParse(itemAfter.Balance, out balanceAfter);

                    // Bank balances are reported only on change and are never used as context.
                    if (balanceBefore != balanceAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BqS(), balanceBefore, balanceAfter);

                    string currencyBefore = string.IsNullOrEmpty(itemBefore.CurrencyName) ? string.Empty : itemBefore.CurrencyName;
                    string currencyAfter = string.IsNullOrEmpty(itemAfter.CurrencyName) ? string.Empty : itemAfter.CurrencyName;

                    if (currencyBefore != currencyAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqs(), currencyBefore, currencyAfter);
                }
                else
                {
                    string nameBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                    string nameAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                    if (nameBefore != nameAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), nameBefore, nameAfter);

                    decimal balanceBefore, balanceAfter;
                    decimal.TryParse(itemBefore.Balance, out balanceBefore);
                    decimal.TryParse(itemAfter.Balance, out balanceAfter);

                    // For non-bank subgroups, an unchanged non-zero balance is added to sb as
                    // context under Bqt.
                    if (balanceBefore != balanceAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BqT(), balanceBefore, balanceAfter);
                    else if (balanceAfter != 0)
                        DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqt(), balanceAfter);

                    string currencyBefore = string.IsNullOrEmpty(itemBefore.CurrencyName) ? string.Empty : itemBefore.CurrencyName;
                    string currencyAfter = string.IsNullOrEmpty(itemAfter.CurrencyName) ? string.Empty : itemAfter.CurrencyName;

                    if (currencyBefore != currencyAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqs(), currencyBefore, currencyAfter);
                }
            }
            else if (current.GroupId == GroupIds.SharesGroupId) //Долей и акций
            {
                // Shares compare incorporation form, short name, manager's price, capital sum,
                // portion, nominal and stock, in that order.
                SharesItem itemBefore = JsonConvert.DeserializeObject<SharesItem>(previous.ItemInfo);
                SharesItem itemAfter = JsonConvert.DeserializeObject<SharesItem>(current.ItemInfo);

                string valueBefore = itemBefore.GetFormIncorporationText();
                string valueAfter = itemAfter.GetFormIncorporationText();

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqU(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQs(), valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.ShortName) ? string.Empty : itemBefore.ShortName;
                valueAfter = string.IsNullOrEmpty(itemAfter.ShortName) ? string.Empty : itemAfter.ShortName;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqu(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQT(), valueAfter);

                // The two decimals are reused for four field pairs. Each pair of TryParse calls
                // sets both anew before its comparison, with failures resetting to 0.
                decimal valueBeforeDecimal, valueAfterDecimal;

                decimal.TryParse(itemBefore.PriceByManager, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.PriceByManager, out valueAfterDecimal);

                // The manager's price is reported only on change and is not added as context in
                // this branch.
                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), valueBeforeDecimal, valueAfterDecimal);

                decimal.TryParse(itemBefore.CapitalSum, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.CapitalSum, out valueAfterDecimal);

                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BqV(), valueBeforeDecimal, valueAfterDecimal);
                else if (valueAfterDecimal != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQt(), valueAfterDecimal);

                valueBefore = string.IsNullOrEmpty(itemBefore.ProportionPortion) ? string.Empty : itemBefore.ProportionPortion;
                valueAfter = string.IsNullOrEmpty(itemAfter.ProportionPortion) ? string.Empty : itemAfter.ProportionPortion;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqv(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQU(), valueAfter);

                decimal.TryParse(itemBefore.ProportionNominal, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.ProportionNominal, out valueAfterDecimal);

                // ProportionNominal is compared as a decimal, while ProportionPortion and
                // ProportionStock are compared as text.
                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BqW(), valueBeforeDecimal, valueAfterDecimal);

                valueBefore = string.IsNullOrEmpty(itemBefore.ProportionStock) ? string.Empty : itemBefore.ProportionStock;
                valueAfter = string.IsNullOrEmpty(itemAfter.ProportionStock) ? string.Empty : itemAfter.ProportionStock;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqw(), valueBefore, valueAfter);
            }
            else if (current.GroupId == GroupIds.OtherSecuritiesGroupId) //Ценных бумаг
            {
                OtherSecuritiesItem itemBefore = JsonConvert.DeserializeObject<OtherSecuritiesItem>(previous.ItemInfo);
                OtherSecuritiesItem itemAfter = JsonConvert.DeserializeObject<OtherSecuritiesItem>(current.ItemInfo);

                string valueBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                string valueAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqX(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQv(), valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.PersonReleasedSecurity) ? string.Empty : itemBefore.PersonReleasedSecurity;
                valueAfter = string.IsNullOrEmpty(itemAfter.PersonReleasedSecurity) ? string.Empty : itemAfter.PersonReleasedSecurity;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqx(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQW(), valueAfter);

                decimal valueBeforeDecimal, valueAfterDecimal;

                decimal.TryParse(itemBefore.Nominal, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.Nominal, out valueAfterDecimal);

                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BqY(), valueBeforeDecimal, valueAfterDecimal);
                else if (valueAfterDecimal != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQw(), valueAfterDecimal);

                decimal.TryParse(itemBefore.Total, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.Total, out valueAfterDecimal);

                // Total uses the Bqg format with decimal arguments, whereas the other numeric
                // fields here use BqI.
                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqy(), valueBeforeDecimal, valueAfterDecimal);

                decimal.TryParse(itemBefore.PriceByManager, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.PriceByManager, out valueAfterDecimal);

                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), valueBeforeDecimal, valueAfterDecimal);
            }
            else if (current.GroupId == GroupIds.ValuableGroupId) //Ценностей
            {
                ValueableItem itemBefore = JsonConvert.DeserializeObject<ValueableItem>(previous.ItemInfo);
                ValueableItem itemAfter = JsonConvert.DeserializeObject<ValueableItem>(current.ItemInfo);

                string valueBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                string valueAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), valueAfter);

                decimal decimalValueBefore, decimalValueAfter;
                decimal.TryParse(itemBefore.PriceByManager, out decimalValueBefore);
                decimal.TryParse(itemAfter.PriceByManager, out decimalValueAfter);

                if (decimalValueBefore != decimalValueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), decimalValueBefore, decimalValueAfter);

                // A type text change is reported, but an unchanged type text is not added as
                // context.
                valueBefore = itemBefore.GetItemTypeText();
                valueAfter = itemAfter.GetItemTypeText();

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqH(), valueBefore, valueAfter);

                // Storage details are compared only when the storage type text is the same on both
                // sides. Which fields are compared depends on itemAfter.StorageType.
                valueBefore = itemBefore.GetStorageTypeText();
                valueAfter = itemAfter.GetStorageTypeText();

                if (valueBefore == valueAfter)
                {
                    if (itemAfter.StorageType == StorageType.Self)
                    {
                        valueBefore = string.IsNullOrEmpty(itemBefore.StorageAddress.FullAddress) ? string.Empty : itemBefore.StorageAddress.FullAddress;
                        valueAfter = string.IsNullOrEmpty(itemAfter.StorageAddress.FullAddress) ? string.Empty : itemAfter.StorageAddress.FullAddress;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BqZ(), valueBefore, valueAfter);
                    }
                    else
                    {
                        valueBefore = string.IsNullOrEmpty(itemBefore.StorageCreditInstitution) ? string.Empty : itemBefore.StorageCreditInstitution;
                        valueAfter = string.IsNullOrEmpty(itemAfter.StorageCreditInstitution) ? string.Empty : itemAfter.StorageCreditInstitution;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqz(), valueBefore, valueAfter);

                        valueBefore = string.IsNullOrEmpty(itemBefore.StorageRequisitet) ? string.Empty : itemBefore.StorageRequisitet;
                        valueAfter = string.IsNullOrEmpty(itemAfter.StorageRequisitet) ? string.Empty : itemAfter.StorageRequisitet;

                        if (valueBefore != valueAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRA(), valueBefore, valueAfter);
                    }
                }
                else
                {
                    // When the storage type text changed, that change is logged first. The new
                    // storage details then go into sbChange as plain labelled values, without the
                    // old values, using BuildCreatedText's labels.
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRa(), valueBefore, valueAfter);

                    if (itemAfter.StorageType == StorageType.Self)
                    {
                        if (!string.IsNullOrEmpty(itemAfter.StorageAddress.FullAddress))
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BQY(), itemAfter.StorageAddress.FullAddress);
                    }
                    else
                    {
                        if (!string.IsNullOrEmpty(itemAfter.StorageCreditInstitution))
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BQy(), itemAfter.StorageCreditInstitution);

                        if (!string.IsNullOrEmpty(itemAfter.StorageRequisitet))
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BQZ(), itemAfter.StorageRequisitet);
                    }
                }
            }
            else if (current.GroupId == GroupIds.DebtorsDebtGroupId) //Дебитор
            {
                DebtorsDebtItem itemBefore = JsonConvert.DeserializeObject<DebtorsDebtItem>(previous.ItemInfo);
                DebtorsDebtItem itemAfter = JsonConvert.DeserializeObject<DebtorsDebtItem>(current.ItemInfo);

                string valueBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                string valueAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRB(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQz(), valueAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.Foundation) ? string.Empty : itemBefore.Foundation;
                valueAfter = string.IsNullOrEmpty(itemAfter.Foundation) ? string.Empty : itemAfter.Foundation;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRb(), valueBefore, valueAfter);

                decimal valueBeforeDecimal, valueAfterDecimal;

                decimal.TryParse(itemBefore.Price, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.Price, out valueAfterDecimal);

                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRC(), valueBeforeDecimal, valueAfterDecimal);
                else if (valueAfterDecimal != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.Bqa(), valueAfterDecimal);

                decimal.TryParse(itemBefore.PriceByManager, out valueBeforeDecimal);
                decimal.TryParse(itemAfter.PriceByManager, out valueAfterDecimal);

                if (valueBeforeDecimal != valueAfterDecimal)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), valueBeforeDecimal, valueAfterDecimal);

                // A toggled creditor-claim flag adds a label-only entry: BqB when the flag became
                // set, BRc when it was cleared.
                if (itemBefore.IsCreditorClaimMade != itemAfter.IsCreditorClaimMade)
                {
                    if (itemAfter.IsCreditorClaimMade)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqB());
                    else
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BRc());
                }

                // When the receivable status is unchanged, only the fields belonging to that
                // status are compared. A status not listed in the switch compares nothing further.
                if (itemBefore.AccountsReceivableStatus == itemAfter.AccountsReceivableStatus)
                {
                    // All switch sections share one scope in C#, so each case declares its own
                    // distinct local names. Reusing a name from another case would not compile.
                    switch (itemAfter.AccountsReceivableStatus)
                    {
                        case AccountsReceivableStatuses.Collected:
                            DateTime collectedDateBefore, collectedDateAfter;
                            // Collected, written-off and sold receivables all keep their date in
                            // ObjectSaleDateDogovor, and each status reports it under its own
                            // label: BRD, BRE or BRF.
                            DateTime.TryParse(itemBefore.ObjectSaleDateDogovor, out collectedDateBefore);
                            DateTime.TryParse(itemAfter.ObjectSaleDateDogovor, out collectedDateAfter);

                            string collectedValueBefore = collectedDateBefore == new DateTime() ? string.Empty : collectedDateBefore.ToShortDateString();
                            string collectedValueAfter = collectedDateAfter == new DateTime() ? string.Empty : collectedDateAfter.ToShortDateString();

                            if (collectedValueBefore != collectedValueAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRD(), collectedValueBefore, collectedValueAfter);

                            decimal collectedAmountBefore, collectedAmountAfter;
                            decimal.TryParse(itemBefore.SaleAmount, out collectedAmountBefore);
                            decimal.TryParse(itemAfter.SaleAmount, out collectedAmountAfter);

                            if (collectedAmountBefore != collectedAmountAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRd(), collectedAmountBefore, collectedAmountAfter);
                            break;
                        case AccountsReceivableStatuses.WrittenOff:
                            DateTime writtenOffDateBefore, writtenOffDateAfter;
                            DateTime.TryParse(itemBefore.ObjectSaleDateDogovor, out writtenOffDateBefore);
                            DateTime.TryParse(itemAfter.ObjectSaleDateDogovor, out writtenOffDateAfter);

                            string writtenOffValueBefore = writtenOffDateBefore == new DateTime() ? string.Empty : writtenOffDateBefore.ToShortDateString();
                            string writtenOffValueAfter = writtenOffDateAfter == new DateTime() ? string.Empty : writtenOffDateAfter.ToShortDateString();

                            if (writtenOffValueBefore != writtenOffValueAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRE(), writtenOffValueBefore, writtenOffValueAfter);

                            // The document number uses the BRe label for both written-off and sold
                            // receivables.
                            string writtenOffNumBefore = string.IsNullOrEmpty(itemBefore.DocumentNumber) ? string.Empty : itemBefore.DocumentNumber;
                            string writtenOffNumAfter = string.IsNullOrEmpty(itemAfter.DocumentNumber) ? string.Empty : itemAfter.DocumentNumber;

                            if (writtenOffNumBefore != writtenOffNumAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRe(), writtenOffNumBefore, writtenOffNumAfter);
                            break;
                        case AccountsReceivableStatuses.Sold:
                            DateTime soldDateBefore, soldDateAfter;
                            DateTime.TryParse(itemBefore.ObjectSaleDateDogovor, out soldDateBefore);
                            DateTime.TryParse(itemAfter.ObjectSaleDateDogovor, out soldDateAfter);

                            string soldValueBefore = soldDateBefore == new DateTime() ? string.Empty : soldDateBefore.ToShortDateString();
                            string soldValueAfter = soldDateAfter == new DateTime() ? string.Empty : soldDateAfter.ToShortDateString();

                            if (soldValueBefore != soldValueAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRF(), soldValueBefore, soldValueAfter);

                            string soldDocBefore = string.IsNullOrEmpty(itemBefore.DocumentNumber) ? string.Empty : itemBefore.DocumentNumber;
                            string soldDocAfter = string.IsNullOrEmpty(itemAfter.DocumentNumber) ? string.Empty : itemAfter.DocumentNumber;

                            if (soldDocBefore != soldDocAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRe(), soldDocBefore, soldDocAfter);

                            decimal soldAmountBefore, soldAmountAfter;
                            decimal.TryParse(itemBefore.SaleAmount, out soldAmountBefore);
                            decimal.TryParse(itemAfter.SaleAmount, out soldAmountAfter);

                            if (soldAmountBefore != soldAmountAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRf(), soldAmountBefore, soldAmountAfter);
                            break;
                        case AccountsReceivableStatuses.OwnedByMortgagee:
                            // For a receivable kept by the mortgagee, the price and the reason are
                            // compared; dates and document numbers are not.
                            decimal mortgageeBefore, mortgageeAfter;
                            decimal.TryParse(itemBefore.OwnedByPrice, out mortgageeBefore);
                            decimal.TryParse(itemAfter.OwnedByPrice, out mortgageeAfter);

                            if (mortgageeBefore != mortgageeAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRG(), mortgageeBefore, mortgageeAfter);

                            string mortgageeReasonBefore = string.IsNullOrEmpty(itemBefore.OwnedByReason) ? string.Empty : itemBefore.OwnedByReason;
                            string mortgageeReasonAfter = string.IsNullOrEmpty(itemAfter.OwnedByReason) ? string.Empty : itemAfter.OwnedByReason;

                            if (mortgageeReasonBefore != mortgageeReasonAfter)
                                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRg(), mortgageeReasonBefore, mortgageeReasonAfter);
                            break;
                    }
                }
                else
                {
                    // A changed status is reported as one entry holding both full summaries from
                    // BuildDebtorStatus, instead of comparing the individual status fields.
                    string statusBefore = DebtorStatusExtensions.BuildDebtorStatus(itemBefore);
                    string statusAfter = DebtorStatusExtensions.BuildDebtorStatus(itemAfter);

                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRH(), statusBefore, statusAfter);
                }
            }
            else if (current.GroupId == GroupIds.MeansGroupId) //Иные активы
            {
                // Other assets compare the PersonalPropertyItem's own Name and PriceByManager
                // rather than anything in ItemInfo.
                string valueBefore = string.IsNullOrEmpty(previous.Name) ? string.Empty : previous.Name;
                string valueAfter = string.IsNullOrEmpty(current.Name) ? string.Empty : current.Name;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), valueAfter);

                // PriceByManager is a double compared exactly, so the values passed with BqI here
                // are doubles, not decimals.
                if (previous.PriceByManager != current.PriceByManager)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), previous.PriceByManager, current.PriceByManager);
            }
            else //custom
            {
                CustomItem itemBefore = JsonConvert.DeserializeObject<CustomItem>(previous.ItemInfo);
                CustomItem itemAfter = JsonConvert.DeserializeObject<CustomItem>(current.ItemInfo);

                string valueBefore = string.IsNullOrEmpty(itemBefore.Name) ? string.Empty : itemBefore.Name;
                string valueAfter = string.IsNullOrEmpty(itemAfter.Name) ? string.Empty : itemAfter.Name;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqh(), valueBefore, valueAfter);
                else if (!string.IsNullOrEmpty(valueAfter))
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQi(), valueAfter);

                int quantityBefore, quantityAfter;
                // Quantities are ints, and a failed parse gives 0. So "" and "0" are equal, and
                // "1.5" versus "" is not a change.
                int.TryParse(itemBefore.Quantity, out quantityBefore);
                int.TryParse(itemAfter.Quantity, out quantityAfter);

                // A quantity change uses Bqk with BRI as a trailing argument, the same argument
                // shape as the area change.
                if (quantityBefore != quantityAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqk(), StringTable.BRh(), quantityBefore, quantityAfter, StringTable.BRI());
                else if (quantityAfter != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BqC(), quantityAfter);

                valueBefore = string.IsNullOrEmpty(itemBefore.Address.FullAddress) ? string.Empty : itemBefore.Address.FullAddress;
                valueAfter = string.IsNullOrEmpty(itemAfter.Address.FullAddress) ? string.Empty : itemAfter.Address.FullAddress;

                if (valueBefore != valueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.Bqj(), valueBefore, valueAfter);

                decimal decimalValueBefore, decimalValueAfter;
                decimal.TryParse(itemBefore.PriceByManager, out decimalValueBefore);
                decimal.TryParse(itemAfter.PriceByManager, out decimalValueAfter);

                if (decimalValueBefore != decimalValueAfter)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.Bqi(), decimalValueBefore, decimalValueAfter);
                else if (decimalValueAfter != 0)
                    DebtorStatusExtensions.AppendSeparated(sb, StringTable.BQJ(), decimalValueAfter);
            }

            // From here on the checks apply to every group. A toggled exclusion flag adds Bqc when
            // the item became excluded and BRi when it was included again.
            if (previous.IsExcluded != current.IsExcluded)
            {
                if (current.IsExcluded)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqc());
                else
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BRi());
            }

            // The exclusion reason is compared separately from the flag, with the same
            // null-to-empty normalisation as the other text fields.
            string valueString1 = string.IsNullOrEmpty(previous.ReasonForExcluded) ? string.Empty : previous.ReasonForExcluded;
            string valueString2 = string.IsNullOrEmpty(current.ReasonForExcluded) ? string.Empty : current.ReasonForExcluded;
            if (valueString1 != valueString2)
                DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqg(), StringTable.BRJ(), valueString1, valueString2);

            // Both ItemInfo strings are read again as PersonalPropertySale, as in
            // BuildCreatedText, to compare sale and mortgagee details.
            PersonalPropertySale saleBefore = JsonConvert.DeserializeObject<PersonalPropertySale>(previous.ItemInfo);
            PersonalPropertySale saleAfter = JsonConvert.DeserializeObject<PersonalPropertySale>(current.ItemInfo);

            // A change in the sold flag is reported as an event. Newly sold adds Bqd, plus the
            // amount if it is non-zero; no longer sold adds BRj. No before/after amount pair is
            // written at this point.
            if (saleBefore.IsSold != saleAfter.IsSold)
            {
                if (saleAfter.IsSold)
                {
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqd());

                    decimal saleAmount;
                    if (!string.IsNullOrEmpty(saleAfter.SaleAmount) && decimal.TryParse(saleAfter.SaleAmount, out saleAmount) && saleAmount != 0)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqE(), saleAmount);
                }
                else
                {
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BRj());
                }
            }
            else
            {
                // With the sold flag unchanged, the amount is compared here only for a sold item.
                // An unsold item's amount is compared only in the mortgagee block below, when both
                // states have a mortgagee.
                if (saleAfter.IsSold)
                {
                    decimal saleAmountBefore, saleAmountAfter;
                    decimal.TryParse(saleBefore.SaleAmount, out saleAmountBefore);
                    decimal.TryParse(saleAfter.SaleAmount, out saleAmountAfter);

                    if (saleAmountBefore != saleAmountAfter)
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRK(), saleAmountBefore, saleAmountAfter);
                }
            }

            // Mortgagee presence is decided by whether the name is non-empty on each side. Only
            // presence is compared, so renaming one non-empty mortgagee to another produces no
            // entry.
            if (!string.IsNullOrEmpty(saleAfter.MortgageeItem.Name) != !string.IsNullOrEmpty(saleBefore.MortgageeItem.Name))
            {
                // A newly added mortgagee is written as in BuildCreatedText: the name, agreement
                // and owned-by price continue the Bqe and Bqf entries through AppendFormat. A
                // removed mortgagee adds BRk.
                if (!string.IsNullOrEmpty(saleAfter.MortgageeItem.Name))
                {
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqe());

                    sbChange.AppendFormat(StringTable.Rw(), saleAfter.MortgageeItem.Name);
                    if (!string.IsNullOrEmpty(saleAfter.MortgageeItem.Agreement))
                        sbChange.AppendFormat(StringTable.BqF(), saleAfter.MortgageeItem.Agreement);

                    if (saleAfter.OwnedByMortgagee)
                    {
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqf());

                        decimal ownedByPrice;
                        if (!string.IsNullOrEmpty(saleAfter.OwnedByPrice) && decimal.TryParse(saleAfter.OwnedByPrice, out ownedByPrice) && ownedByPrice != 0)
                            sbChange.AppendFormat(StringTable.BqG(), ownedByPrice);
                    }
                }
                else
                {
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BRk());
                }
            }
            else if (!string.IsNullOrEmpty(saleAfter.MortgageeItem.Name))
            {
                // While a mortgagee stays set, SaleAmount is compared here only when the asset is not
                // sold; a sold asset's amount change is logged above.
                decimal saleAmountBefore, saleAmountAfter;
                decimal.TryParse(saleBefore.SaleAmount, out saleAmountBefore);
                decimal.TryParse(saleAfter.SaleAmount, out saleAmountAfter);

                if (saleAmountBefore != saleAmountAfter && !saleAfter.IsSold)
                    DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRK(), saleAmountBefore, saleAmountAfter);

                // A toggled owned-by-mortgagee flag adds Bqf, plus the price when non-zero, or BRL
                // when the flag was cleared. With the flag unchanged, the price is compared only
                // while the flag is set.
                if (saleBefore.OwnedByMortgagee != saleAfter.OwnedByMortgagee)
                {
                    if (saleAfter.OwnedByMortgagee)
                    {
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.Bqf());

                        decimal ownedByPrice;
                        if (!string.IsNullOrEmpty(saleAfter.OwnedByPrice) && decimal.TryParse(saleAfter.OwnedByPrice, out ownedByPrice) && ownedByPrice != 0)
                            sbChange.AppendFormat(StringTable.BqG(), ownedByPrice);
                    }
                    else
                    {
                        DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BRL());
                    }
                }
                else
                {
                    if (saleAfter.OwnedByMortgagee)
                    {
                        // The owned-by price uses BRG, the same label as the receivable's
                        // OwnedByPrice change, and a failed parse on either side counts as 0.
                        decimal ownedByPriceBefore, ownedByPriceAfter;
                        decimal.TryParse(saleBefore.OwnedByPrice, out ownedByPriceBefore);
                        decimal.TryParse(saleAfter.OwnedByPrice, out ownedByPriceAfter);

                        if (ownedByPriceBefore != ownedByPriceAfter)
                            DebtorStatusExtensions.AppendSeparated(sbChange, StringTable.BqI(), StringTable.BRG(), ownedByPriceBefore, ownedByPriceAfter);
                    }
                }
            }

            // The texts are combined only when something changed: sb and sbChange together fill
            // the BRl template, or sbChange alone fills BRM when there is no context. An empty
            // sbChange returns the empty string, which tells WriteActionRecord to skip the record.
            if (sbChange.Length > 0)
            {
                if (sb.Length > 0)
                    return string.Format(StringTable.BRl(), sb, sbChange);
                else
                    return string.Format(StringTable.BRM(), sbChange);
            }
            else
            {
                return string.Empty;
            }
        }

        #endregion

        #endregion

        #endregion

        #endregion
    }
}
