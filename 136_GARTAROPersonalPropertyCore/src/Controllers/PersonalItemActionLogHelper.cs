/*
 * Builds Russian-language text that describes a personal property item and stores it as one action
 * journal record through ActionLogController. TrySaveItemInfoInDB is the only public entry. With
 * no previous version it lists the item's filled fields; with one it compares the old and new
 * versions field by field. It writes a record only when that text is non-empty. Group-specific
 * details come from the JSON string ItemInfo, deserialized into a type picked by GroupId, while
 * sale and pledge details are read from the same JSON a second time as PersonalPropertySale.
 * Beyond a logger and the format constants the class keeps no state, and any exception raised on
 * the way is logged instead of thrown.
 */
using GARTARO.ActionLog.Controllers;
using GARTARO.ActionLog.Models;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Logs;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Data;
using System.Text;

namespace GARTARO.PersonalProperty.Core.Controllers
{
    /// <summary>
    /// All members are static, and each call builds its text in its own local StringBuilder
    /// instances. The only things shared between calls are the logger and the constant format
    /// strings.
    /// </summary>
    public class PersonalItemActionLogHelper
    {
        /// <summary>
        /// Used only by the catch block of TrySaveItemInfoInDB, which is where every failure to
        /// build or write a record ends up.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof(PersonalItemActionLogHelper));

        //oldValue на newValue
        public const string FORMAT_CHANGES = "{0} с \"{1}\" на \"{2}\"";
        //oldValue+unit на newValue+unit
        public const string FORMAT_CHANGES_WITH_UNIT = "{0} с \"{1}{3}\" на \"{2}{3}\"";
        /// <summary>
        /// Works like FORMAT_CHANGES_WITH_UNIT but gives each side its own unit: {0} is the field
        /// label, {1}{2} the old value and its unit, {3}{4} the new value and its unit. With
        /// "площадь", "1", " га", "10000", " кв.м." it yields площадь с "1 га" на "10000 кв.м.".
        /// FORMAT_CHANGES_WITH_UNIT instead repeats one unit, {3}, after both values.
        /// </summary>
        public const string FORMAT_CHANGES_WITH_DIFFRENT_UNIT = "{0} с \"{1}{2}\" на \"{3}{4}\"";
        //oldCurrency на newCurrency
        public const string FORMAT_CHANGES_CURRENCY = "{0} с \"{1:#,#0.00} руб.\" на \"{2:#,#0.00} руб.\"";

        /// <summary>
        /// Builds the journal's action title from the value GetDatabaseValue returns for the action
        /// type, followed by a fixed phrase naming a citizen's property item. Only the action part
        /// varies between records made here.
        /// </summary>
        private static string GetPersonalPropertyLogActionText(ActionType actionType)
        {
            return string.Format("{0} Объект имущества гражданина", actionType.GetDatabaseValue());
        }

        /// <summary>
        /// Создает запись в журнале действий процедуры об объекте имущества гражданина
        /// </summary>
        public static void TrySaveItemInfoInDB(IDbConnection conn, Guid userId, ActionType actionType, PersonalPropertyItem personalItem,
                                               PersonalPropertyItem oldPersonalItem = null)
        {
            // The whole body sits in one try block, including the JSON parsing inside the
            // description builders and the database write. A malformed ItemInfo, a null nested
            // object such as Address, or a failed insert therefore never reaches the caller. The
            // caller also gets no signal of whether a record was written.
            try
            {
                // Because && binds tighter than ||, this reads as "no user" or "an edit without
                // the previous version". An empty userId skips logging for every action type. An
                // EditRecord call with a null oldPersonalItem is skipped because there is nothing
                // to compare. Other action types with no old item go on to the plain listing.
                if (userId == Guid.Empty || actionType == ActionType.EditRecord && oldPersonalItem == null)
                {
                    // Leaves without logging anything, so a skipped call leaves no trace in either
                    // the journal or the log.
                    return;
                }

                // The choice between listing and comparing depends only on whether oldPersonalItem
                // was passed, not on actionType. A non-edit action that is given an old item still
                // produces change text, and an edit reaches this point only with an old item.
                string description = GetPersonalPropertyLogDescriptionText(personalItem, oldPersonalItem);
                // An empty string comes back when an edit shows no differences, or when a listed
                // item has no filled fields; in both cases no journal record is created. The
                // account and cash listings append one entry unconditionally, whatever the other
                // fields hold.
                if (!string.IsNullOrEmpty(description))
                {
                    // The record ties the description to the procedure through ManProcId and to
                    // the item through its ItemId, with the table name "ItemList". Every record
                    // made here, whatever the group or action, uses the section value of
                    // SectionType.BankruptcyEstate.
                    ActionLogDBModel actionLogModel = ActionLogController.GetDbModel(personalItem.ManProcId,
                                                            userId,
                                                            GetPersonalPropertyLogActionText(actionType),
                                                            SectionType.BankruptcyEstate.GetDatabaseValue(),
                                                            description,
                                                            tableName: "ItemList",
                                                            recordId: personalItem.ItemId);

                    // The connection comes from the caller and is neither opened nor closed here.
                    // Its state, and any transaction around the insert, stay under the caller's
                    // control.
                    ActionLogController.CreateNewRecordInDB(conn, actionLogModel);
                }
            }
            catch (Exception exc)
            {
                // Logs the exception with a fixed message and swallows it. Nothing is rethrown, so
                // a failed journal write cannot abort the calling operation.
                _log.Error("Произошла ошибка при попытки сохранить информацию об объекте ИГ в ЖДП", exc);
            }
        }

        /// <summary>
        /// Routes to one of two builders: a null oldPersonalItem means a listing of personalItem as
        /// it stands, otherwise a comparison of the two versions. personalItem must be non-null on
        /// both paths, since each builder reads its GroupId and ItemInfo straight away.
        /// </summary>
        private static string GetPersonalPropertyLogDescriptionText(PersonalPropertyItem personalItem, PersonalPropertyItem oldPersonalItem = null)
        {
            if (oldPersonalItem == null)
            {
                return GetNewOrDeletePersonalListLogDescriptionText(personalItem);
            }

            // Both versions must be non-null here; the edit builder dereferences oldPersonalItem
            // throughout, down to the sale and pledge part.
            return GetEditPersonalListLogDescriptionText(personalItem, oldPersonalItem);
        }

        /// <summary>
        /// Формирует описание объекта имущества гражданина для журнала действий (новый или удален объект)
        /// </summary>
        private static string GetNewOrDeletePersonalListLogDescriptionText(PersonalPropertyItem personalItem)
        {
            // Collects one entry per filled field through AppendFormatWithSeparator. Fields that
            // are empty or unparsable, and for some fields zero, are skipped, so the listing shows
            // only values that were actually entered.
            StringBuilder description = new StringBuilder();

            // Groups are matched by comparing GroupId with the PersonalPropertyGroupsHelper
            // constants in order. A GroupId that matches none of them falls through to the final
            // branch and is read as a CustomItem.
            if (personalItem.GroupId == PersonalPropertyGroupsHelper.IMMOVABLE_GROUP)
            {
                // Json.NET throws on a null ItemInfo and on malformed JSON. Under default
                // settings, JSON properties the target type lacks are ignored and absent ones keep
                // the type's defaults, so a partial object deserializes without error.
                ImmovableItem item = JsonConvert.DeserializeObject<ImmovableItem>(personalItem.ItemInfo);

                // The type text comes from ImmovableItem itself; an empty result leaves the entry
                // out.
                string itemType = item.GetItemTypeText();
                if (!string.IsNullOrEmpty(itemType))
                {
                    description.AppendFormatWithSeparator("Вид имущества: {0}", itemType);
                }

                if (!string.IsNullOrEmpty(item.Name))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", item.Name);
                }

                // PriceByManager is stored as a string, so it is first parsed with the current
                // culture. Unparsable text and a value of zero are both left out. Under a culture
                // with comma grouping and a dot decimal point, "1500.5" prints as "1,500.50 руб.",
                // while "0" and "abc" add nothing.
                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager) && priceByManager != 0M)
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }

                if (!string.IsNullOrEmpty(item.OwnershipKind))
                {
                    description.AppendFormatWithSeparator("Вид собственности: {0}", item.OwnershipKind);
                }

                // FullAddress is read through the nested Address object, so the JSON must yield a
                // non-null Address. Otherwise the exception ends in the catch of
                // TrySaveItemInfoInDB and no record is written.
                if (!string.IsNullOrEmpty(item.Address.FullAddress))
                {
                    description.AppendFormatWithSeparator("Адрес: {0}", item.Address.FullAddress);
                }

                if (!string.IsNullOrEmpty(item.CadastralNumber))
                {
                    description.AppendFormatWithSeparator("Кадастровый номер: {0}", item.CadastralNumber);
                }

                // Area is shown verbatim with the unit appended and is never parsed, so "45,5" and
                // "45.5" appear exactly as typed.
                if (!string.IsNullOrEmpty(item.Area))
                {
                    description.AppendFormatWithSeparator("Площадь: {0} кв.м.", item.Area);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.MOVABLE_GROUP)
            {
                // The vehicle branch follows the immovable pattern and adds brand, model, year and
                // the identification numbers chosen by ItemType.
                MovableItem item = JsonConvert.DeserializeObject<MovableItem>(personalItem.ItemInfo);

                string itemType = item.GetItemTypeText();
                if (!string.IsNullOrEmpty(itemType))
                {
                    description.AppendFormatWithSeparator("Вид транспортного средства: {0}", itemType);
                }

                if (!string.IsNullOrEmpty(item.Name))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", item.Name);
                }

                // Unlike the immovable branch, a parsed price of zero is still listed here,
                // printed as "0.00 руб." because the pattern keeps the leading zero.
                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager))
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }

                if (!string.IsNullOrEmpty(item.OwnershipKind))
                {
                    description.AppendFormatWithSeparator("Вид собственности: {0}", item.OwnershipKind);
                }

                if (!string.IsNullOrEmpty(item.Address.FullAddress))
                {
                    // For vehicles the address carries the label "Место нахождения" instead of
                    // "Адрес".
                    description.AppendFormatWithSeparator("Место нахождения: {0}", item.Address.FullAddress);
                }

                if (!string.IsNullOrEmpty(item.VehicleBrand))
                {
                    description.AppendFormatWithSeparator("Марка: {0}", item.VehicleBrand);
                }

                if (!string.IsNullOrEmpty(item.VehicleModel))
                {
                    description.AppendFormatWithSeparator("Модель: {0}", item.VehicleModel);
                }

                // MadeYear is shown as typed and is not parsed or checked as a year.
                if (!string.IsNullOrEmpty(item.MadeYear))
                {
                    description.AppendFormatWithSeparator("Год изготовления: {0}", item.MadeYear);
                }

                // Without an ItemType none of the identification entries below are listed, even
                // when VehicleNumber or the other fields are filled.
                if (!string.IsNullOrEmpty(item.ItemType))
                {
                    // ItemType codes "4", "5" and "6" list VehicleNumber under "Идентификационный
                    // номер" and skip the passport and registration number. Any other non-empty
                    // code lists the same VehicleNumber under "ВИН", together with VehiclePassport
                    // and GosRegNumber.
                    if (item.ItemType == "4" || item.ItemType == "5" || item.ItemType == "6")
                    {
                        if (!string.IsNullOrEmpty(item.VehicleNumber))
                        {
                            description.AppendFormatWithSeparator("Идентификационный номер: {0}", item.VehicleNumber);
                        }
                    }
                    else
                    {
                        if (!string.IsNullOrEmpty(item.VehicleNumber))
                        {
                            description.AppendFormatWithSeparator("ВИН: {0}", item.VehicleNumber);
                        }

                        if (!string.IsNullOrEmpty(item.VehiclePassport))
                        {
                            description.AppendFormatWithSeparator("ПТС: {0}", item.VehiclePassport);
                        }

                        if (!string.IsNullOrEmpty(item.GosRegNumber))
                        {
                            description.AppendFormatWithSeparator("Гос. рег. номер: {0}", item.GosRegNumber);
                        }
                    }
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_GROUP)
            {
                // In the account branch the sub-group decides which fields are listed.
                AccountItem item = JsonConvert.DeserializeObject<AccountItem>(personalItem.ItemInfo);

                // Appended unconditionally, even when GetItemSubGroupText returns an empty string.
                description.AppendFormatWithSeparator("Вид имущества: {0}", item.GetItemSubGroupText());

                // Sub-group 0 lists the full set of account fields; every other sub-group lists
                // only name, amount and currency.
                if (item.AccountItemSubGroup == 0)
                {
                    if (!string.IsNullOrEmpty(item.Name))
                    {
                        description.AppendFormatWithSeparator("Наименование: {0}", item.Name);
                    }

                    // An AccountNumber of "-1" is treated like an empty one and left out; the edit
                    // builder normalizes it the same way before comparing.
                    if (!string.IsNullOrEmpty(item.AccountNumber) && item.AccountNumber != "-1")
                    {
                        description.AppendFormatWithSeparator("Номер счёта: {0}", item.AccountNumber);
                    }

                    if (!string.IsNullOrEmpty(item.ItemType))
                    {
                        description.AppendFormatWithSeparator("Вид счёта: {0}", item.ItemType);
                    }

                    // The date is parsed with the current culture and reprinted in its short date
                    // form. Unparsable text is skipped, and so is a value equal to
                    // default(DateTime), i.e. DateTime.MinValue.
                    if (!string.IsNullOrEmpty(item.DateOpening) && DateTime.TryParse(item.DateOpening, out DateTime dateOpening))
                    {
                        if (dateOpening != default)
                        {
                            description.AppendFormatWithSeparator("Дата открытия счёта: {0}", dateOpening.ToShortDateString());
                        }
                    }

                    // A zero balance is still listed here. The amount carries no "руб." suffix
                    // because the currency is listed as a separate entry.
                    if (!string.IsNullOrEmpty(item.Balance) && decimal.TryParse(item.Balance, out decimal accountBalance))
                    {
                        description.AppendFormatWithSeparator("Остаток на счёте: {0:#,#0.00}", accountBalance);
                    }

                    if (!string.IsNullOrEmpty(item.CurrencyName))
                    {
                        description.AppendFormatWithSeparator("Валюта: {0}", item.CurrencyName);
                    }
                }
                else
                {
                    if (!string.IsNullOrEmpty(item.Name))
                    {
                        description.AppendFormatWithSeparator("Наименование: {0}", item.Name);
                    }

                    // In these sub-groups a zero amount is left out, unlike the balance of
                    // sub-group 0.
                    if (!string.IsNullOrEmpty(item.Balance) && decimal.TryParse(item.Balance, out decimal balance) && balance != 0M)
                    {
                        description.AppendFormatWithSeparator("Сумма: {0:#,#0.00}", balance);
                    }

                    if (!string.IsNullOrEmpty(item.CurrencyName))
                    {
                        description.AppendFormatWithSeparator("Валюта: {0}", item.CurrencyName);
                    }
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.SHARES_GROUP)
            {
                // The shares branch takes the form of incorporation from SharesItem; the money
                // fields are parsed and skipped when zero.
                SharesItem item = JsonConvert.DeserializeObject<SharesItem>(personalItem.ItemInfo);

                string formIncorporation = item.GetFormIncorporationText();
                if (!string.IsNullOrEmpty(formIncorporation))
                {
                    description.AppendFormatWithSeparator("Организационно-правовая форма организации: {0}", formIncorporation);
                }

                if (!string.IsNullOrEmpty(item.ShortName))
                {
                    description.AppendFormatWithSeparator("Сокращенное наименование: {0}", item.ShortName);
                }

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager) && priceByManager != 0M)
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }

                if (!string.IsNullOrEmpty(item.CapitalSum) && decimal.TryParse(item.CapitalSum, out decimal capitalSum) && capitalSum != 0M)
                {
                    description.AppendFormatWithSeparator("Уставный капитал: {0:#,#0.00} руб.", capitalSum);
                }

                // ProportionPortion and ProportionStock are shown verbatim; only the money fields
                // are parsed.
                if (!string.IsNullOrEmpty(item.ProportionPortion))
                {
                    description.AppendFormatWithSeparator("Доля участия: {0}", item.ProportionPortion);
                }

                if (!string.IsNullOrEmpty(item.ProportionNominal) && decimal.TryParse(item.ProportionNominal, out decimal proportionNominal) && proportionNominal != 0M)
                {
                    description.AppendFormatWithSeparator("Номинальная стоимость: {0:#,#0.00} руб.", proportionNominal);
                }

                if (!string.IsNullOrEmpty(item.ProportionStock))
                {
                    description.AppendFormatWithSeparator("Количество акций: {0}", item.ProportionStock);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.OTHER_SECURITIES_GROUP)
            {
                // In the other-securities branch all three numeric fields are parsed, and none of
                // them is skipped when zero.
                OtherSecuritiesItem item = JsonConvert.DeserializeObject<OtherSecuritiesItem>(personalItem.ItemInfo);

                if (!string.IsNullOrEmpty(item.Name))
                {
                    description.AppendFormatWithSeparator("Вид ценной бумаги: {0}", item.Name);
                }

                if (!string.IsNullOrEmpty(item.PersonReleasedSecurity))
                {
                    description.AppendFormatWithSeparator("Лицо, выпустившее ценную бумагу: {0}", item.PersonReleasedSecurity);
                }

                if (!string.IsNullOrEmpty(item.Nominal) && decimal.TryParse(item.Nominal, out decimal nominal))
                {
                    description.AppendFormatWithSeparator("Номинальная величина обязательства: {0:#,#0.00} руб.", nominal);
                }

                // Total is a count, but it is parsed as decimal and printed without a format, so
                // the decimal keeps the scale of the input: "12" prints as 12 and "12.50" as
                // 12.50.
                if (!string.IsNullOrEmpty(item.Total) && decimal.TryParse(item.Total, out decimal total))
                {
                    description.AppendFormatWithSeparator("Общее количество: {0}", total);
                }

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager))
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.CASH_GROUP)
            {
                // The cash and valuables branch picks its storage entries according to
                // StorageType.
                ValueableItem item = JsonConvert.DeserializeObject<ValueableItem>(personalItem.ItemInfo);

                if (!string.IsNullOrEmpty(item.Name))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", item.Name);
                }

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager))
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }

                string itemType = item.GetItemTypeText();
                if (!string.IsNullOrEmpty(itemType))
                {
                    description.AppendFormatWithSeparator("Вид имущества: {0}", itemType);
                }

                // The storage kind is always listed, followed by the details for whichever kind is
                // set.
                description.AppendFormatWithSeparator("Место хранения: {0}", item.GetStorageTypeText());
                // Address storage lists StorageAddress, which must be non-null on this path. Every
                // other storage type lists the institution and the contract requisites instead.
                if (item.StorageType == ValueableStorageType.Address)
                {
                    if (!string.IsNullOrEmpty(item.StorageAddress.FullAddress))
                    {
                        description.AppendFormatWithSeparator("Адрес хранения: {0}", item.StorageAddress.FullAddress);
                    }
                }
                else
                {
                    if (!string.IsNullOrEmpty(item.StorageCreditInstitution))
                    {
                        description.AppendFormatWithSeparator("Организация, с которой заключен договор хранения: {0}", item.StorageCreditInstitution);
                    }

                    if (!string.IsNullOrEmpty(item.StorageRequisitet))
                    {
                        description.AppendFormatWithSeparator("Реквизиты договора хранения: {0}", item.StorageRequisitet);
                    }
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
            {
                // The receivables branch lists debtor, basis, debt amount, valuation, claim flag
                // and status.
                DebtorsDebtItem item = JsonConvert.DeserializeObject<DebtorsDebtItem>(personalItem.ItemInfo);

                if (!string.IsNullOrEmpty(item.Name))
                {
                    description.AppendFormatWithSeparator("Дебитор: {0}", item.Name);
                }

                if (!string.IsNullOrEmpty(item.Foundation))
                {
                    description.AppendFormatWithSeparator("Основание возникновения: {0}", item.Foundation);
                }

                if (!string.IsNullOrEmpty(item.Price) && decimal.TryParse(item.Price, out decimal price))
                {
                    description.AppendFormatWithSeparator("Сумма задолженности: {0:#,#0.00} руб.", price);
                }

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager))
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }

                // A set flag adds a bare phrase with no value; an unset flag adds nothing.
                if (item.IsCreditorClaimMade)
                {
                    description.AppendFormatWithSeparator("Требование предъявлено");
                }

                // The status text comes from DebtorsDebtItem. The status-specific dates, document
                // number and amounts, which the edit builder does compare, are not listed here.
                string accountsReceivableStatus = item.GetAccountsReceivableStatusText();
                if (!string.IsNullOrEmpty(accountsReceivableStatus))
                {
                    description.AppendFormatWithSeparator("Статус задолженности: {0}", accountsReceivableStatus);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.MEANS_GROUP)
            {
                // This group is described from PersonalPropertyItem's own Name and numeric
                // PriceByManager rather than from ItemInfo. ItemInfo is still parsed further down
                // for the sale and pledge part.
                if (!string.IsNullOrEmpty(personalItem.Name))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", personalItem.Name);
                }
                // Compared with 0D because this PriceByManager is a double; only an exact zero is
                // left out.
                if (personalItem.PriceByManager != 0D)
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", personalItem.PriceByManager);
                }
            }
            else
            {
                // Catch-all for any GroupId not matched above, read as a CustomItem.
                CustomItem item = JsonConvert.DeserializeObject<CustomItem>(personalItem.ItemInfo);

                if (!string.IsNullOrEmpty(item.Name))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", item.Name);
                }

                // Quantity must parse as a whole number: "3" lists "3 шт.", while "2.5", "abc" and
                // "0" list nothing.
                if (!string.IsNullOrEmpty(item.Quantity) && int.TryParse(item.Quantity, out int quantity) && quantity != 0)
                {
                    description.AppendFormatWithSeparator("Количество: {0} шт.", quantity);
                }

                // Address must be non-null here, as in the other branches that read an address.
                if (!string.IsNullOrEmpty(item.Address.FullAddress))
                {
                    description.AppendFormatWithSeparator("Адрес: {0}", item.Address.FullAddress);
                }

                if (!string.IsNullOrEmpty(item.PriceByManager) && decimal.TryParse(item.PriceByManager, out decimal priceByManager) && priceByManager != 0M)
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", priceByManager);
                }
            }

            // From here on the entries apply to every group: exclusion, sale and pledge are read
            // the same way whichever branch ran above.
            if (personalItem.IsExcluded)
            {
                description.AppendFormatWithSeparator("Объект исключен из конкурсной массы");
            }

            // The reason is listed whenever it is filled, independently of IsExcluded.
            if (!string.IsNullOrEmpty(personalItem.ReasonForExcluded))
            {
                description.AppendFormatWithSeparator("Основание исключения: {0}", personalItem.ReasonForExcluded);
            }

            // The same ItemInfo JSON is parsed again, this time into PersonalPropertySale, which
            // reads the shared sale and pledge properties and ignores the group-specific ones. A
            // null ItemInfo fails here even for the MEANS_GROUP branch, which did not read it
            // above.
            PersonalPropertySale personalPropertySales = JsonConvert.DeserializeObject<PersonalPropertySale>(personalItem.ItemInfo);
            // The sale price is listed only for a sold item, and only when it parses to a non-zero
            // value.
            if (personalPropertySales.IsSold)
            {
                description.AppendFormatWithSeparator("Объект продан");

                if (!string.IsNullOrEmpty(personalPropertySales.SaleAmount) && decimal.TryParse(personalPropertySales.SaleAmount, out decimal saleAmount) && saleAmount != 0M)
                {
                    description.AppendFormatWithSeparator("Цена продажи: {0:#,#0.00} руб.", saleAmount);
                }
            }

            // A pledge counts as present when MortgageeItem.Name is non-empty, so MortgageeItem
            // itself must come back non-null from every item's JSON.
            if (!string.IsNullOrEmpty(personalPropertySales.MortgageeItem.Name))
            {
                description.AppendFormatWithSeparator("Залог кредитора");

                // Plain AppendFormat continues the "Залог кредитора" entry instead of starting a
                // new one. A pledgee X with agreement Y therefore gives "Залог кредитора X договор
                // залога: Y" as a single entry.
                description.AppendFormat(" {0}", personalPropertySales.MortgageeItem.Name);

                if (!string.IsNullOrEmpty(personalPropertySales.MortgageeItem.Agreement))
                {
                    description.AppendFormat(" договор залога: {0}", personalPropertySales.MortgageeItem.Agreement);
                }

                // Retention by the pledgee is reported only when a pledge exists, because this
                // check sits inside the pledge block.
                if (personalPropertySales.OwnedByMortgagee)
                {
                    description.AppendFormatWithSeparator("Объект оставлен за залоговым кредитором");

                    if (!string.IsNullOrEmpty(personalPropertySales.OwnedByPrice) && decimal.TryParse(personalPropertySales.OwnedByPrice, out decimal ownedByPrice) && ownedByPrice != 0M)
                    {
                        // Also appended to the previous entry, so the price reads as part of the
                        // retention phrase.
                        description.AppendFormat(" по цене: {0:#,#0.00} руб.", ownedByPrice);
                    }
                }
            }

            // May return an empty string, which tells TrySaveItemInfoInDB to write nothing.
            return description.ToString();
        }

        /// <summary>
        /// Compares two versions of the item. Changes go into modificationInfo in the
        /// FORMAT_CHANGES style. Identifying fields that stayed the same, such as name or cadastral
        /// number, go into description as context. Output is produced only when at least one change
        /// is found, and both arguments must be non-null.
        /// </summary>
        private static string GetEditPersonalListLogDescriptionText(PersonalPropertyItem personalItem, PersonalPropertyItem oldPersonalItem)
        {
            // Holds context entries: identifying values that did not change, shown so a reader can
            // tell which item was edited.
            StringBuilder description = new StringBuilder();
            // Holds change entries; their length alone decides whether anything is returned.
            StringBuilder modificationInfo = new StringBuilder();

            // Dispatch uses only the new version's GroupId, and the old ItemInfo is parsed into
            // the same type. A change of group between the versions is therefore never reported as
            // such.
            if (personalItem.GroupId == PersonalPropertyGroupsHelper.IMMOVABLE_GROUP)
            {
                ImmovableItem oldItem = JsonConvert.DeserializeObject<ImmovableItem>(oldPersonalItem.ItemInfo);
                ImmovableItem newItem = JsonConvert.DeserializeObject<ImmovableItem>(personalItem.ItemInfo);

                // The type texts are compared as produced, without null normalization. A change is
                // reported; an unchanged type adds no context entry.
                string oldValue = oldItem.GetItemTypeText();
                string newValue = newItem.GetItemTypeText();
                if (oldValue != newValue)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид имущества", oldValue, newValue);
                }

                // Null and empty are both mapped to string.Empty before comparing. A field going
                // from null to "" is therefore not reported, while "" to "Дом" reports
                // наименование с "" на "Дом".
                string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    // An unchanged non-empty name is shown as context; an unchanged empty one adds
                    // nothing.
                    description.AppendFormatWithSeparator("Наименование: {0}", newName);
                }

                // TryParse's result is ignored, so a missing or unparsable string leaves 0. As a
                // result "", "abc" and "0" all compare equal, and switching between them is not
                // reported. Under a culture with comma grouping, "1000" to "1500" reports
                // стоимость с "1,000.00 руб." на "1,500.00 руб.".
                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }
                else if (newPriceByManager != 0M)
                {
                    // An unchanged non-zero price is shown as context, formatted as in the
                    // listing.
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", newPriceByManager);
                }

                // Ownership kind never appears as context; only its change is reported. The same
                // holds for address and area below.
                string oldOwnershipKind = string.IsNullOrEmpty(oldItem.OwnershipKind) ? string.Empty : oldItem.OwnershipKind;
                string newOwnershipKind = string.IsNullOrEmpty(newItem.OwnershipKind) ? string.Empty : newItem.OwnershipKind;
                if (oldOwnershipKind != newOwnershipKind)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид собственности", oldOwnershipKind, newOwnershipKind);
                }

                string oldAddress = string.IsNullOrEmpty(oldItem.Address.FullAddress) ? string.Empty : oldItem.Address.FullAddress;
                string newAddress = string.IsNullOrEmpty(newItem.Address.FullAddress) ? string.Empty : newItem.Address.FullAddress;
                if (oldAddress != newAddress)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "адрес", oldAddress, newAddress);
                }

                string oldCadastralNumber = string.IsNullOrEmpty(oldItem.CadastralNumber) ? string.Empty : oldItem.CadastralNumber;
                string newCadastralNumber = string.IsNullOrEmpty(newItem.CadastralNumber) ? string.Empty : newItem.CadastralNumber;
                if (oldCadastralNumber != newCadastralNumber)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "кадастровый номер", oldCadastralNumber, newCadastralNumber);
                }
                else if (!string.IsNullOrEmpty(newCadastralNumber))
                {
                    description.AppendFormatWithSeparator("Кадастровый номер: {0}", newCadastralNumber);
                }

                string oldArea = string.IsNullOrEmpty(oldItem.Area) ? string.Empty : oldItem.Area;
                string newArea = string.IsNullOrEmpty(newItem.Area) ? string.Empty : newItem.Area;
                if (oldArea != newArea)
                {
                    // The unit fills {3} and is repeated after both values, so "50" to "60" reads
                    // площадь с "50 кв.м." на "60 кв.м.". The area strings are compared as text,
                    // so "50" and "50.0" count as different.
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_WITH_UNIT, "площадь", oldArea, newArea, " кв.м.");
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.MOVABLE_GROUP)
            {
                // The vehicle comparison follows the immovable pattern, with brand and
                // registration number as extra context candidates.
                MovableItem oldItem = JsonConvert.DeserializeObject<MovableItem>(oldPersonalItem.ItemInfo);
                MovableItem newItem = JsonConvert.DeserializeObject<MovableItem>(personalItem.ItemInfo);

                string oldValue = oldItem.GetItemTypeText();
                string newValue = newItem.GetItemTypeText();
                if (oldValue != newValue)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид транспортного средства", oldValue, newValue);
                }

                string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", newName);
                }

                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }
                else if (newPriceByManager != 0M)
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", newPriceByManager);
                }

                string oldOwnershipKind = string.IsNullOrEmpty(oldItem.OwnershipKind) ? string.Empty : oldItem.OwnershipKind;
                string newOwnershipKind = string.IsNullOrEmpty(newItem.OwnershipKind) ? string.Empty : newItem.OwnershipKind;
                if (oldOwnershipKind != newOwnershipKind)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид собственности", oldOwnershipKind, newOwnershipKind);
                }

                string oldAddress = string.IsNullOrEmpty(oldItem.Address.FullAddress) ? string.Empty : oldItem.Address.FullAddress;
                string newAddress = string.IsNullOrEmpty(newItem.Address.FullAddress) ? string.Empty : newItem.Address.FullAddress;
                if (oldAddress != newAddress)
                {
                    // Uses the same label as the listing: "место нахождения" instead of "адрес".
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "место нахождения", oldAddress, newAddress);
                }

                string oldVehicleBrand = string.IsNullOrEmpty(oldItem.VehicleBrand) ? string.Empty : oldItem.VehicleBrand;
                string newVehicleBrand = string.IsNullOrEmpty(newItem.VehicleBrand) ? string.Empty : newItem.VehicleBrand;
                if (oldVehicleBrand != newVehicleBrand)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "марка", oldVehicleBrand, newVehicleBrand);
                }
                else if (!string.IsNullOrEmpty(newVehicleBrand))
                {
                    description.AppendFormatWithSeparator("Марка: {0}", newVehicleBrand);
                }

                // Model and year are compared as normalized text and never shown as context.
                string oldVehicleModel = string.IsNullOrEmpty(oldItem.VehicleModel) ? string.Empty : oldItem.VehicleModel;
                string newVehicleModel = string.IsNullOrEmpty(newItem.VehicleModel) ? string.Empty : newItem.VehicleModel;
                if (oldVehicleModel != newVehicleModel)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "модель", oldVehicleModel, newVehicleModel);
                }

                string oldMadeYear = string.IsNullOrEmpty(oldItem.MadeYear) ? string.Empty : oldItem.MadeYear;
                string newMadeYear = string.IsNullOrEmpty(newItem.MadeYear) ? string.Empty : newItem.MadeYear;
                if (oldMadeYear != newMadeYear)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "год изготовления", oldMadeYear, newMadeYear);
                }

                // Identification numbers are compared only when ItemType is filled and unchanged.
                // When the type differs between versions, no identification number, VIN, passport
                // or registration number changes are reported.
                string oldItemType = string.IsNullOrEmpty(oldItem.ItemType) ? string.Empty : oldItem.ItemType;
                string newItemType = string.IsNullOrEmpty(newItem.ItemType) ? string.Empty : newItem.ItemType;
                if (!string.IsNullOrEmpty(newItemType) && oldItemType == newItemType)
                {
                    // Uses the same code split as the listing. Codes "4", "5" and "6" compare
                    // VehicleNumber as "идентификационный номер"; other codes compare it as "ВИН",
                    // along with passport and registration number.
                    if (newItem.ItemType == "4" || newItem.ItemType == "5" || newItem.ItemType == "6")
                    {
                        string oldVehicleNumber = string.IsNullOrEmpty(oldItem.VehicleNumber) ? string.Empty : oldItem.VehicleNumber;
                        string newVehicleNumber = string.IsNullOrEmpty(newItem.VehicleNumber) ? string.Empty : newItem.VehicleNumber;
                        if (oldVehicleNumber != newVehicleNumber)
                        {
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "идентификационный номер", oldVehicleNumber, newVehicleNumber);
                        }
                        else if (!string.IsNullOrEmpty(newVehicleNumber))
                        {
                            description.AppendFormatWithSeparator("Идентификационный номер: {0}", newVehicleNumber);
                        }
                    }
                    else
                    {
                        string oldVehicleNumberVIN = string.IsNullOrEmpty(oldItem.VehicleNumber) ? string.Empty : oldItem.VehicleNumber;
                        string newVehicleNumberVIN = string.IsNullOrEmpty(newItem.VehicleNumber) ? string.Empty : newItem.VehicleNumber;
                        if (oldVehicleNumberVIN != newVehicleNumberVIN)
                        {
                            // An unchanged VIN or passport adds no context; in this branch only
                            // the registration number is shown as context.
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "ВИН", oldVehicleNumberVIN, newVehicleNumberVIN);
                        }

                        string oldVehiclePassport = string.IsNullOrEmpty(oldItem.VehiclePassport) ? string.Empty : oldItem.VehiclePassport;
                        string newVehiclePassport = string.IsNullOrEmpty(newItem.VehiclePassport) ? string.Empty : newItem.VehiclePassport;
                        if (oldVehiclePassport != newVehiclePassport)
                        {
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "ПТС", oldVehiclePassport, newVehiclePassport);
                        }

                        string oldGosRegNumber = string.IsNullOrEmpty(oldItem.GosRegNumber) ? string.Empty : oldItem.GosRegNumber;
                        string newGosRegNumber = string.IsNullOrEmpty(newItem.GosRegNumber) ? string.Empty : newItem.GosRegNumber;
                        if (oldGosRegNumber != newGosRegNumber)
                        {
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "гос. рег. номер", oldGosRegNumber, newGosRegNumber);
                        }
                        else if (!string.IsNullOrEmpty(newGosRegNumber))
                        {
                            description.AppendFormatWithSeparator("Гос. рег. номер: {0}", newGosRegNumber);
                        }
                    }
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_GROUP)
            {
                // The account comparison covers the sub-group and the fields that belong to it.
                AccountItem oldItem = JsonConvert.DeserializeObject<AccountItem>(oldPersonalItem.ItemInfo);
                AccountItem newItem = JsonConvert.DeserializeObject<AccountItem>(personalItem.ItemInfo);

                // An unchanged sub-group is shown as context; a changed one is reported with both
                // texts.
                if (oldItem.AccountItemSubGroup == newItem.AccountItemSubGroup)
                {
                    description.AppendFormatWithSeparator("Вид имущества: {0}", newItem.GetItemSubGroupText());
                }
                else
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид имущества", oldItem.GetItemSubGroupText(), newItem.GetItemSubGroupText());
                }

                // The field set follows the new sub-group, and the old item's values are read from
                // the same properties whatever its own sub-group was.
                if (newItem.AccountItemSubGroup == 0)
                {
                    string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                    string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                    if (oldName != newName)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                    }
                    else if (!string.IsNullOrEmpty(newName))
                    {
                        description.AppendFormatWithSeparator("Наименование: {0}", newName);
                    }

                    // "-1" and empty both become string.Empty before comparing, so replacing "-1"
                    // with "" or null is not reported.
                    string oldAccountNumber = string.IsNullOrEmpty(oldItem.AccountNumber) || oldItem.AccountNumber == "-1" ? string.Empty : oldItem.AccountNumber;
                    string newAccountNumber = string.IsNullOrEmpty(newItem.AccountNumber) || newItem.AccountNumber == "-1" ? string.Empty : newItem.AccountNumber;
                    if (oldAccountNumber != newAccountNumber)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "номер счёта", oldAccountNumber, newAccountNumber);
                    }
                    else if (!string.IsNullOrEmpty(newAccountNumber))
                    {
                        description.AppendFormatWithSeparator("Номер счёта: {0}", newAccountNumber);
                    }

                    string oldItemType = string.IsNullOrEmpty(oldItem.ItemType) ? string.Empty : oldItem.ItemType;
                    string newItemType = string.IsNullOrEmpty(newItem.ItemType) ? string.Empty : newItem.ItemType;
                    if (oldItemType != newItemType)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид счёта", oldItemType, newItemType);
                    }
                    else if (!string.IsNullOrEmpty(newItemType))
                    {
                        description.AppendFormatWithSeparator("Вид счёта: {0}", newItemType);
                    }

                    // Dates are compared through their short-date text. Two strings naming the
                    // same day in different forms compare equal, and an unparsable value matches
                    // an empty one because both become "".
                    DateTime.TryParse(oldItem.DateOpening, out DateTime oldDateOpening);
                    DateTime.TryParse(newItem.DateOpening, out DateTime newDateOpening);
                    string oldValue = oldDateOpening == default ? string.Empty : oldDateOpening.ToShortDateString();
                    string newValue = newDateOpening == default ? string.Empty : newDateOpening.ToShortDateString();
                    if (oldValue != newValue)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "дата открытия счёта", oldValue, newValue);
                    }

                    // Balance changes use the currency format with "руб.", although the listing
                    // prints the balance without it. An unchanged balance adds no context.
                    decimal.TryParse(oldItem.Balance, out decimal oldBalance);
                    decimal.TryParse(newItem.Balance, out decimal newBalance);
                    if (oldBalance != newBalance)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "остаток на счёте", oldBalance, newBalance);
                    }

                    string oldCurrencyName = string.IsNullOrEmpty(oldItem.CurrencyName) ? string.Empty : oldItem.CurrencyName;
                    string newCurrencyName = string.IsNullOrEmpty(newItem.CurrencyName) ? string.Empty : newItem.CurrencyName;
                    if (oldCurrencyName != newCurrencyName)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "валюта", oldCurrencyName, newCurrencyName);
                    }
                }
                else
                {
                    // For the other sub-groups the name is compared, but unlike sub-group 0 it is
                    // not shown as context when unchanged.
                    string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                    string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                    if (oldName != newName)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                    }

                    decimal.TryParse(oldItem.Balance, out decimal oldBalance);
                    decimal.TryParse(newItem.Balance, out decimal newBalance);
                    if (oldBalance != newBalance)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "сумма", oldBalance, newBalance);
                    }
                    else if (newBalance != 0M)
                    {
                        // This context entry carries "руб.", which the listing of the same
                        // sub-group leaves out.
                        description.AppendFormatWithSeparator("Сумма: {0:#,#0.00} руб.", newBalance);
                    }

                    string oldCurrencyName = string.IsNullOrEmpty(oldItem.CurrencyName) ? string.Empty : oldItem.CurrencyName;
                    string newCurrencyName = string.IsNullOrEmpty(newItem.CurrencyName) ? string.Empty : newItem.CurrencyName;
                    if (oldCurrencyName != newCurrencyName)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "валюта", oldCurrencyName, newCurrencyName);
                    }
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.SHARES_GROUP)
            {
                // In the shares comparison, form of incorporation, short name, capital and stake
                // are the context candidates.
                SharesItem oldItem = JsonConvert.DeserializeObject<SharesItem>(oldPersonalItem.ItemInfo);
                SharesItem newItem = JsonConvert.DeserializeObject<SharesItem>(personalItem.ItemInfo);

                string oldFormIncorporation = oldItem.GetFormIncorporationText();
                string newFormIncorporation = newItem.GetFormIncorporationText();
                if (oldFormIncorporation != newFormIncorporation)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "организационно-правовая форма организации", oldFormIncorporation, newFormIncorporation);
                }
                else if (!string.IsNullOrEmpty(newFormIncorporation))
                {
                    description.AppendFormatWithSeparator("Организационно-правовая форма организации: {0}", newFormIncorporation);
                }

                string oldShortName = string.IsNullOrEmpty(oldItem.ShortName) ? string.Empty : oldItem.ShortName;
                string newShortName = string.IsNullOrEmpty(newItem.ShortName) ? string.Empty : newItem.ShortName;
                if (oldShortName != newShortName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "сокращенное наименование", oldShortName, newShortName);
                }
                else if (!string.IsNullOrEmpty(newShortName))
                {
                    description.AppendFormatWithSeparator("Сокращенное наименование: {0}", newShortName);
                }

                // Valuation changes are reported, but an unchanged valuation is not shown as
                // context in this group.
                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }

                decimal.TryParse(oldItem.CapitalSum, out decimal oldCapitalSum);
                decimal.TryParse(newItem.CapitalSum, out decimal newCapitalSum);
                if (oldCapitalSum != newCapitalSum)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "уставный капитал", oldCapitalSum, newCapitalSum);
                }
                else if (newCapitalSum != 0M)
                {
                    description.AppendFormatWithSeparator("Уставный капитал: {0:#,#0.00} руб.", newCapitalSum);
                }

                // The stake is compared as text, so a value rewritten in a different form counts
                // as a change.
                string oldProportionPortion = string.IsNullOrEmpty(oldItem.ProportionPortion) ? string.Empty : oldItem.ProportionPortion;
                string newProportionPortion = string.IsNullOrEmpty(newItem.ProportionPortion) ? string.Empty : newItem.ProportionPortion;
                if (oldProportionPortion != newProportionPortion)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "доля участия", oldProportionPortion, newProportionPortion);
                }
                else if (!string.IsNullOrEmpty(newProportionPortion))
                {
                    description.AppendFormatWithSeparator("Доля участия: {0}", newProportionPortion);
                }

                decimal.TryParse(oldItem.ProportionNominal, out decimal oldProportionNominal);
                decimal.TryParse(newItem.ProportionNominal, out decimal newProportionNominal);
                if (oldProportionNominal != newProportionNominal)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "номинальная стоимость", oldProportionNominal, newProportionNominal);
                }

                // The share count is also compared as text and adds no context.
                string oldProportionStock = string.IsNullOrEmpty(oldItem.ProportionStock) ? string.Empty : oldItem.ProportionStock;
                string newProportionStock = string.IsNullOrEmpty(newItem.ProportionStock) ? string.Empty : newItem.ProportionStock;
                if (oldProportionStock != newProportionStock)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "количество акций", oldProportionStock, newProportionStock);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.OTHER_SECURITIES_GROUP)
            {
                // The other-securities comparison uses name, issuer and nominal as context
                // candidates.
                OtherSecuritiesItem oldItem = JsonConvert.DeserializeObject<OtherSecuritiesItem>(oldPersonalItem.ItemInfo);
                OtherSecuritiesItem newItem = JsonConvert.DeserializeObject<OtherSecuritiesItem>(personalItem.ItemInfo);

                string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид ценной бумаги", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    description.AppendFormatWithSeparator("Вид ценной бумаги: {0}", newName);
                }

                string oldPersonReleasedSecurity = string.IsNullOrEmpty(oldItem.PersonReleasedSecurity) ? string.Empty : oldItem.PersonReleasedSecurity;
                string newPersonReleasedSecurity = string.IsNullOrEmpty(newItem.PersonReleasedSecurity) ? string.Empty : newItem.PersonReleasedSecurity;
                if (oldPersonReleasedSecurity != newPersonReleasedSecurity)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "лицо, выпустившее ценную бумагу", oldPersonReleasedSecurity, newPersonReleasedSecurity);
                }
                else if (!string.IsNullOrEmpty(newPersonReleasedSecurity))
                {
                    description.AppendFormatWithSeparator("Лицо, выпустившее ценную бумагу: {0}", newPersonReleasedSecurity);
                }

                decimal.TryParse(oldItem.Nominal, out decimal oldNominal);
                decimal.TryParse(newItem.Nominal, out decimal newNominal);
                if (oldNominal != newNominal)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "номинальная величина обязательства", oldNominal, newNominal);
                }
                else if (newNominal != 0M)
                {
                    description.AppendFormatWithSeparator("Номинальная величина обязательства: {0:#,#0.00} руб.", newNominal);
                }

                // Total is compared as decimal, so "10" and "10.0" are equal. A change is printed
                // with FORMAT_CHANGES, where the decimals appear unformatted, e.g. общее
                // количество с "10" на "12".
                decimal.TryParse(oldItem.Total, out decimal oldTotal);
                decimal.TryParse(newItem.Total, out decimal newTotal);
                if (oldTotal != newTotal)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "общее количество", oldTotal, newTotal);
                }

                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.CASH_GROUP)
            {
                // The cash and valuables comparison follows.
                ValueableItem oldItem = JsonConvert.DeserializeObject<ValueableItem>(oldPersonalItem.ItemInfo);
                ValueableItem newItem = JsonConvert.DeserializeObject<ValueableItem>(personalItem.ItemInfo);

                string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", newName);
                }

                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }

                // The type texts are compared directly and add no context entry.
                string oldItemType = oldItem.GetItemTypeText();
                string newItemType = newItem.GetItemTypeText();
                if (oldItemType != newItemType)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "вид имущества", oldItemType, newItemType);
                }

                // The storage kind is compared by its text, and the details are compared field by
                // field only when the kind is unchanged.
                string oldStorage = oldItem.GetStorageTypeText();
                string newStorage = newItem.GetStorageTypeText();
                if (oldStorage == newStorage)
                {
                    // The detail fields compared follow the new StorageType, as in the listing.
                    if (newItem.StorageType == ValueableStorageType.Address)
                    {
                        string oldStorageAddress = string.IsNullOrEmpty(oldItem.StorageAddress.FullAddress) ? string.Empty : oldItem.StorageAddress.FullAddress;
                        string newStorageAddress = string.IsNullOrEmpty(newItem.StorageAddress.FullAddress) ? string.Empty : newItem.StorageAddress.FullAddress;
                        if (oldStorageAddress != newStorageAddress)
                        {
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "адрес хранения", oldStorageAddress, newStorageAddress);
                        }
                    }
                    else
                    {
                        string oldStorageCreditInstitution = string.IsNullOrEmpty(oldItem.StorageCreditInstitution) ? string.Empty : oldItem.StorageCreditInstitution;
                        string newStorageCreditInstitution = string.IsNullOrEmpty(newItem.StorageCreditInstitution) ? string.Empty : newItem.StorageCreditInstitution;
                        if (oldStorageCreditInstitution != newStorageCreditInstitution)
                        {
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "организация, с которой заключен договор хранения", oldStorageCreditInstitution, newStorageCreditInstitution);
                        }

                        string oldStorageRequisitet = string.IsNullOrEmpty(oldItem.StorageRequisitet) ? string.Empty : oldItem.StorageRequisitet;
                        string newStorageRequisitet = string.IsNullOrEmpty(newItem.StorageRequisitet) ? string.Empty : newItem.StorageRequisitet;
                        if (oldStorageRequisitet != newStorageRequisitet)
                        {
                            modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "реквизиты договора хранения", oldStorageRequisitet, newStorageRequisitet);
                        }
                    }
                }
                else
                {
                    // A changed storage kind is reported together with the new kind's details.
                    // These go into modificationInfo as plain "label: value" entries rather than
                    // old-to-new pairs, because the old details belong to a different kind.
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "место хранения", oldStorage, newStorage);

                    if (newItem.StorageType == ValueableStorageType.Address)
                    {
                        if (!string.IsNullOrEmpty(newItem.StorageAddress.FullAddress))
                        {
                            modificationInfo.AppendFormatWithSeparator("Адрес хранения: {0}", newItem.StorageAddress.FullAddress);
                        }
                    }
                    else
                    {
                        if (!string.IsNullOrEmpty(newItem.StorageCreditInstitution))
                        {
                            modificationInfo.AppendFormatWithSeparator("Организация, с которой заключен договор хранения: {0}", newItem.StorageCreditInstitution);
                        }

                        if (!string.IsNullOrEmpty(newItem.StorageRequisitet))
                        {
                            modificationInfo.AppendFormatWithSeparator("Реквизиты договора хранения: {0}", newItem.StorageRequisitet);
                        }
                    }
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
            {
                // The receivables comparison follows.
                DebtorsDebtItem oldItem = JsonConvert.DeserializeObject<DebtorsDebtItem>(oldPersonalItem.ItemInfo);
                DebtorsDebtItem newItem = JsonConvert.DeserializeObject<DebtorsDebtItem>(personalItem.ItemInfo);

                string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "дебитор", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    description.AppendFormatWithSeparator("Дебитор: {0}", newName);
                }

                string oldFoundation = string.IsNullOrEmpty(oldItem.Foundation) ? string.Empty : oldItem.Foundation;
                string newFoundation = string.IsNullOrEmpty(newItem.Foundation) ? string.Empty : newItem.Foundation;
                if (oldFoundation != newFoundation)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "основание возникновения", oldFoundation, newFoundation);
                }

                // The debt amount uses the usual parse rule: blank, unparsable and zero all
                // compare equal.
                decimal.TryParse(oldItem.Price, out decimal oldPrice);
                decimal.TryParse(newItem.Price, out decimal newPrice);
                if (oldPrice != newPrice)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "сумма задолженности", oldPrice, newPrice);
                }
                else if (newPrice != 0M)
                {
                    description.AppendFormatWithSeparator("Сумма задолженности: {0:#,#0.00} руб.", newPrice);
                }

                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }

                // The claim flag is reported in both directions. Setting it adds "Требование
                // предъявлено"; clearing it adds a phrase saying that parameter was switched off.
                if (oldItem.IsCreditorClaimMade != newItem.IsCreditorClaimMade)
                {
                    if (newItem.IsCreditorClaimMade)
                    {
                        modificationInfo.AppendFormatWithSeparator("Требование предъявлено");
                    }
                    else
                    {
                        modificationInfo.AppendFormatWithSeparator("параметр «Требование предъявлено» отключен");
                    }
                }

                // Status-specific fields are compared only when the status is unchanged. After a
                // status change, only the pair of status texts is reported.
                if (oldItem.AccountsReceivableStatus == newItem.AccountsReceivableStatus)
                {
                    // Each status reads the same DebtorsDebtItem properties. ObjectSaleDateDogovor
                    // holds the collection, write-off or sale date, and SaleAmount holds the
                    // collected or sale amount, so only the labels differ between cases.
                    switch (newItem.AccountsReceivableStatus)
                    {
                        case AccountsReceivableStatuses.Collected:
                            {
                                DateTime.TryParse(oldItem.ObjectSaleDateDogovor, out DateTime oldDebtCollectionDate);
                                DateTime.TryParse(newItem.ObjectSaleDateDogovor, out DateTime newDebtCollectionDate);
                                string oldValue = oldDebtCollectionDate == default ? string.Empty : oldDebtCollectionDate.ToShortDateString();
                                string newValue = newDebtCollectionDate == default ? string.Empty : newDebtCollectionDate.ToShortDateString();
                                if (oldValue != newValue)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "дата взыскания", oldValue, newValue);
                                }

                                // The collected amount follows the same parse rule, with blank and
                                // zero equal.
                                decimal.TryParse(oldItem.SaleAmount, out decimal oldCollectionAmount);
                                decimal.TryParse(newItem.SaleAmount, out decimal newCollectionAmount);
                                if (oldCollectionAmount != newCollectionAmount)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "сумма взыскания", oldCollectionAmount, newCollectionAmount);
                                }
                            }
                            break;
                        // Write-off compares date and document number but no amount.
                        case AccountsReceivableStatuses.WrittenOff:
                            {
                                DateTime.TryParse(oldItem.ObjectSaleDateDogovor, out DateTime oldWriteOffDate);
                                DateTime.TryParse(newItem.ObjectSaleDateDogovor, out DateTime newWriteOffDate);
                                string oldValue = oldWriteOffDate == default ? string.Empty : oldWriteOffDate.ToShortDateString();
                                string newValue = newWriteOffDate == default ? string.Empty : newWriteOffDate.ToShortDateString();
                                if (oldValue != newValue)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "дата списания", oldValue, newValue);
                                }

                                string oldDocumentNumber = string.IsNullOrEmpty(oldItem.DocumentNumber) ? string.Empty : oldItem.DocumentNumber;
                                string newDocumentNumber = string.IsNullOrEmpty(newItem.DocumentNumber) ? string.Empty : newItem.DocumentNumber;
                                if (oldDocumentNumber != newDocumentNumber)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "номер договора", oldDocumentNumber, newDocumentNumber);
                                }
                            }
                            break;
                        // Sale compares date, document number and amount.
                        case AccountsReceivableStatuses.Sold:
                            {
                                DateTime.TryParse(oldItem.ObjectSaleDateDogovor, out DateTime oldSaleDate);
                                DateTime.TryParse(newItem.ObjectSaleDateDogovor, out DateTime newSaleDate);
                                string oldValue = oldSaleDate == default ? string.Empty : oldSaleDate.ToShortDateString();
                                string newValue = newSaleDate == default ? string.Empty : newSaleDate.ToShortDateString();
                                if (oldValue != newValue)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "дата продажи", oldValue, newValue);
                                }

                                string oldDocumentNumber = string.IsNullOrEmpty(oldItem.DocumentNumber) ? string.Empty : oldItem.DocumentNumber;
                                string newDocumentNumber = string.IsNullOrEmpty(newItem.DocumentNumber) ? string.Empty : newItem.DocumentNumber;
                                if (oldDocumentNumber != newDocumentNumber)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "номер договора", oldDocumentNumber, newDocumentNumber);
                                }

                                decimal.TryParse(oldItem.SaleAmount, out decimal oldPriceSale);
                                decimal.TryParse(newItem.SaleAmount, out decimal newPriceSale);
                                if (oldPriceSale != newPriceSale)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "сумма продажи", oldPriceSale, newPriceSale);
                                }
                            }
                            break;
                        // Retention compares OwnedByPrice and OwnedByReason, properties separate
                        // from the sale fields.
                        case AccountsReceivableStatuses.OwnedByMortgagee:
                            {
                                decimal.TryParse(oldItem.OwnedByPrice, out decimal oldOwnedByPrice);
                                decimal.TryParse(newItem.OwnedByPrice, out decimal newOwnedByPrice);
                                if (oldOwnedByPrice != newOwnedByPrice)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "цена сохранения за залоговым кредитором", oldOwnedByPrice, newOwnedByPrice);
                                }

                                string oldOwnedByReason = string.IsNullOrEmpty(oldItem.OwnedByReason) ? string.Empty : oldItem.OwnedByReason;
                                string newOwnedByReason = string.IsNullOrEmpty(newItem.OwnedByReason) ? string.Empty : newItem.OwnedByReason;
                                if (oldOwnedByReason != newOwnedByReason)
                                {
                                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "основание сохранения за залоговым кредитором", oldOwnedByReason, newOwnedByReason);
                                }
                            }
                            break;
                        // Any other status compares nothing further.
                        default:
                            break;
                    }
                }
                else
                {
                    // The pair is appended without checking whether the two texts differ.
                    string oldAccountsReceivableStatusText = oldItem.GetAccountsReceivableStatusText();
                    string newAccountsReceivableStatusText = newItem.GetAccountsReceivableStatusText();
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "статус задолженности", oldAccountsReceivableStatusText, newAccountsReceivableStatusText);
                }
            }
            else if (personalItem.GroupId == PersonalPropertyGroupsHelper.MEANS_GROUP)
            {
                // The means group reads Name and PriceByManager from PersonalPropertyItem itself,
                // not from ItemInfo.
                string oldName = string.IsNullOrEmpty(oldPersonalItem.Name) ? string.Empty : oldPersonalItem.Name;
                string newName = string.IsNullOrEmpty(personalItem.Name) ? string.Empty : personalItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", newName);
                }

                // PriceByManager is a double here. It is compared exactly and formatted with
                // FORMAT_CHANGES_CURRENCY, and an unchanged value adds no context.
                if (oldPersonalItem.PriceByManager != personalItem.PriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPersonalItem.PriceByManager, personalItem.PriceByManager);
                }
            }
            else
            {
                // Catch-all comparison for other groups, read as CustomItem.
                CustomItem oldItem = JsonConvert.DeserializeObject<CustomItem>(oldPersonalItem.ItemInfo);
                CustomItem newItem = JsonConvert.DeserializeObject<CustomItem>(personalItem.ItemInfo);

                string oldName = string.IsNullOrEmpty(oldItem.Name) ? string.Empty : oldItem.Name;
                string newName = string.IsNullOrEmpty(newItem.Name) ? string.Empty : newItem.Name;
                if (oldName != newName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "наименование", oldName, newName);
                }
                else if (!string.IsNullOrEmpty(newName))
                {
                    description.AppendFormatWithSeparator("Наименование: {0}", newName);
                }

                // Quantity is parsed as int with TryParse's result ignored, so "" and "2.5" both
                // become 0. "2" to "3" reads количество с "2 шт." на "3 шт.".
                int.TryParse(oldItem.Quantity, out int oldQuantity);
                int.TryParse(newItem.Quantity, out int newQuantity);
                if (oldQuantity != newQuantity)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_WITH_UNIT, "количество", oldQuantity, newQuantity, " шт.");
                }
                else if (newQuantity != 0)
                {
                    description.AppendFormatWithSeparator("Количество: {0} шт.", newQuantity);
                }

                string oldAddress = string.IsNullOrEmpty(oldItem.Address.FullAddress) ? string.Empty : oldItem.Address.FullAddress;
                string newAddress = string.IsNullOrEmpty(newItem.Address.FullAddress) ? string.Empty : newItem.Address.FullAddress;
                if (oldAddress != newAddress)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "адрес", oldAddress, newAddress);
                }

                decimal.TryParse(oldItem.PriceByManager, out decimal oldPriceByManager);
                decimal.TryParse(newItem.PriceByManager, out decimal newPriceByManager);
                if (oldPriceByManager != newPriceByManager)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "стоимость определенная АУ", oldPriceByManager, newPriceByManager);
                }
                else if (newPriceByManager != 0M)
                {
                    description.AppendFormatWithSeparator("Стоимость определенная АУ: {0:#,#0.00} руб.", newPriceByManager);
                }
            }

            // Exclusion and its reason are compared for every group, after the group-specific
            // part.
            if (oldPersonalItem.IsExcluded != personalItem.IsExcluded)
            {
                if (personalItem.IsExcluded)
                {
                    modificationInfo.AppendFormatWithSeparator("Объект исключен из конкурсной массы");
                }
                else
                {
                    modificationInfo.AppendFormatWithSeparator("параметр «Объект исключен из конкурсной массы» отключен");
                }
            }

            // The reason is normalized like the other strings and compared independently of the
            // flag.
            string oldReasonForExcluded = string.IsNullOrEmpty(oldPersonalItem.ReasonForExcluded) ? string.Empty : oldPersonalItem.ReasonForExcluded;
            string newReasonForExcluded = string.IsNullOrEmpty(personalItem.ReasonForExcluded) ? string.Empty : personalItem.ReasonForExcluded;
            if (oldReasonForExcluded != newReasonForExcluded)
            {
                modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "основание исключения", oldReasonForExcluded, newReasonForExcluded);
            }

            // Both versions' ItemInfo are parsed again for the sale and pledge fields. This also
            // runs for the means group, so its ItemInfo must be valid JSON too.
            PersonalPropertySale oldPersonalPropertySales = JsonConvert.DeserializeObject<PersonalPropertySale>(oldPersonalItem.ItemInfo);
            PersonalPropertySale newPersonalPropertySales = JsonConvert.DeserializeObject<PersonalPropertySale>(personalItem.ItemInfo);

            // Becoming sold reports the new price if it is non-zero, and becoming unsold reports
            // the switch-off phrase. Prices are compared as a pair only when both versions are
            // sold.
            if (oldPersonalPropertySales.IsSold != newPersonalPropertySales.IsSold)
            {
                if (newPersonalPropertySales.IsSold)
                {
                    modificationInfo.AppendFormatWithSeparator("Объект продан");

                    if (!string.IsNullOrEmpty(newPersonalPropertySales.SaleAmount) && decimal.TryParse(newPersonalPropertySales.SaleAmount, out decimal saleAmount) && saleAmount != 0M)
                    {
                        modificationInfo.AppendFormatWithSeparator("Цена продажи: {0:#,#0.00} руб.", saleAmount);
                    }
                }
                else
                {
                    modificationInfo.AppendFormatWithSeparator("параметр «Объект продан» отключен");
                }
            }
            else if (newPersonalPropertySales.IsSold)
            {
                // Both versions are sold: prices are compared with blank, unparsable and zero
                // treated as equal.
                decimal.TryParse(oldPersonalPropertySales.SaleAmount, out decimal oldSaleAmount);
                decimal.TryParse(newPersonalPropertySales.SaleAmount, out decimal newSaleAmount);
                if (oldSaleAmount != newSaleAmount)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "цена продажи", oldSaleAmount, newSaleAmount);
                }
            }

            // Pledge presence is again defined by a non-empty MortgageeItem.Name on each side.
            bool newMortgageeExist = !string.IsNullOrEmpty(newPersonalPropertySales.MortgageeItem.Name);
            // When presence changes, adding a pledge lists the new pledge in full, as the listing
            // does, and removing one adds a single phrase.
            if (!string.IsNullOrEmpty(oldPersonalPropertySales.MortgageeItem.Name) != newMortgageeExist)
            {
                if (newMortgageeExist)
                {
                    modificationInfo.AppendFormatWithSeparator("Залог кредитора");

                    // Joined to the previous entry with plain AppendFormat, as in the listing.
                    modificationInfo.AppendFormat(" {0}", newPersonalPropertySales.MortgageeItem.Name);

                    if (!string.IsNullOrEmpty(newPersonalPropertySales.MortgageeItem.Agreement))
                    {
                        modificationInfo.AppendFormat(" договор залога: {0}", newPersonalPropertySales.MortgageeItem.Agreement);
                    }

                    if (newPersonalPropertySales.OwnedByMortgagee)
                    {
                        modificationInfo.AppendFormatWithSeparator("Объект оставлен за залоговым кредитором");

                        if (!string.IsNullOrEmpty(newPersonalPropertySales.OwnedByPrice) && decimal.TryParse(newPersonalPropertySales.OwnedByPrice, out decimal ownedByPrice) && ownedByPrice != 0M)
                        {
                            modificationInfo.AppendFormat(" по цене: {0:#,#0.00} руб.", ownedByPrice);
                        }
                    }
                }
                else
                {
                    modificationInfo.AppendFormatWithSeparator("был убран «Залог кредитора»");
                }
            }
            else if (newMortgageeExist)
            {
                // With a pledge on both sides, the sale price is compared only when the new
                // version is unsold. Every sold case was already handled by the sale block above,
                // so this keeps the same price from being reported twice.
                decimal.TryParse(oldPersonalPropertySales.SaleAmount, out decimal oldSaleAmount);
                decimal.TryParse(newPersonalPropertySales.SaleAmount, out decimal newSaleAmount);
                if (oldSaleAmount != newSaleAmount && !newPersonalPropertySales.IsSold)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "цена продажи", oldSaleAmount, newSaleAmount);
                }

                // Both names are non-empty on this path, so no normalization is needed before
                // comparing.
                string oldMortgageeName = oldPersonalPropertySales.MortgageeItem.Name;
                string newMortgageeName = newPersonalPropertySales.MortgageeItem.Name;
                if (oldMortgageeName != newMortgageeName)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "залоговый кредитор", oldMortgageeName, newMortgageeName);
                }

                string oldAgreement = string.IsNullOrEmpty(oldPersonalPropertySales.MortgageeItem.Agreement) ? string.Empty : oldPersonalPropertySales.MortgageeItem.Agreement;
                string newAgreement = string.IsNullOrEmpty(newPersonalPropertySales.MortgageeItem.Agreement) ? string.Empty : newPersonalPropertySales.MortgageeItem.Agreement;
                if (oldAgreement != newAgreement)
                {
                    modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES, "договор залога", oldAgreement, newAgreement);
                }

                // The retention toggle mirrors the sale toggle, and the price is compared as a
                // pair only when both versions are retained.
                if (oldPersonalPropertySales.OwnedByMortgagee != newPersonalPropertySales.OwnedByMortgagee)
                {
                    if (newPersonalPropertySales.OwnedByMortgagee)
                    {
                        modificationInfo.AppendFormatWithSeparator("Объект оставлен за залоговым кредитором");

                        if (!string.IsNullOrEmpty(newPersonalPropertySales.OwnedByPrice) && decimal.TryParse(newPersonalPropertySales.OwnedByPrice, out decimal ownedByPrice) && ownedByPrice != 0M)
                        {
                            modificationInfo.AppendFormat(" по цене: {0:#,#0.00} руб.", ownedByPrice);
                        }
                    }
                    else
                    {
                        modificationInfo.AppendFormatWithSeparator("параметр «Объект оставлен за залоговым кредитором» отключен");
                    }
                }
                else if (newPersonalPropertySales.OwnedByMortgagee)
                {
                    // Retention price uses the usual parse rule, so blank and zero compare equal.
                    decimal.TryParse(oldPersonalPropertySales.OwnedByPrice, out decimal oldOwnedByPrice);
                    decimal.TryParse(newPersonalPropertySales.OwnedByPrice, out decimal newOwnedByPrice);
                    if (oldOwnedByPrice != newOwnedByPrice)
                    {
                        modificationInfo.AppendFormatWithSeparator(FORMAT_CHANGES_CURRENCY, "цена сохранения за залоговым кредитором", oldOwnedByPrice, newOwnedByPrice);
                    }
                }
            }

            // Nothing is returned unless a change was found; context alone never yields text.
            if (modificationInfo.Length > 0)
            {
                if (description.Length > 0)
                {
                    // string.Format turns both StringBuilders into strings. For example, context
                    // "Наименование: Дом" with the area change gives "Наименование: Дом. Изменено:
                    // площадь с "50 кв.м." на "60 кв.м."".
                    return string.Format("{0}. Изменено: {1}", description, modificationInfo);
                }
                else
                {
                    return string.Format("Изменено: {0}", modificationInfo);
                }
            }

            // An empty result means no change was found, and TrySaveItemInfoInDB then skips the
            // record.
            return string.Empty;
        }

    }
}
