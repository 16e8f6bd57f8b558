/*
 * Builds the Russian-language description texts that go into the action log when estate items,
 * debtor receivables, debtor bank accounts and cards, procedure action documents, templates and
 * procedure publication data are created, deleted or edited. Create/delete overloads walk one
 * data-set row and list its filled fields. Edit overloads take the new row first and the old row
 * second, and compare them field by field. Fields that changed go into one buffer, and unchanged
 * identifying fields go into another. Some overloads query business objects (item groups, creditor
 * claims, actions, documents, contacts) while building text, so they touch the data layer. Numbers
 * and dates are formatted with the current culture.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.ItemInfo;
using System;
using System.Linq;
using System.Text;
using OBVEVO.Data;
using static OBVEVO.Data.ItemListDS;
using static OBVEVO.Data.CreditorRegistryDS;
using static OBVEVO.Data.DeptorsDebtDS;
using static OBVEVO.Data.DeptorAccountDS;
using static OBVEVO.Data.DebtorBankCardDS;
using static OBVEVO.Data.ActionDocumentDS;
using static OBVEVO.Data.ActionDS;
using static OBVEVO.Data.DocumentDS;
using static OBVEVO.Data.ManagerProcedureDS;
using static OBVEVO.Data.ContactDS;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using OBVEVO.Common.CS.DataMap;
using GARTARO.Domain.DebtorDebt;
using GARTARO.Data.CS.ImportBankStatement.Model;
using BankStatementImport;
using AccountTypeEnum = OBVEVO.Data.DBCommon.AccountTypeEnum;

namespace GARTARO.Data.CS.ActionLog.Controllers
{
    /// <summary>
    /// Static, stateless helper with no fields besides format constants, so its methods can be
    /// called from any thread in any order. The edit overloads return an empty string when nothing
    /// differs, and callers can use that to decide whether anything was changed.
    /// </summary>
    public class ActionLogHelper
    {
        /// <summary>
        /// Change line for plain values. For example, "группа", "A", "B" produce: группа с "A" на
        /// "B".
        /// </summary>
        public const string FORMAT_CHANGES = "{0} с \"{1}\" на \"{2}\"";
        /// <summary>
        /// Change line where both values share one unit given as argument 3. For example, "площадь
        /// объекта", 40, 42, " кв. м." produce: площадь объекта с "40 кв. м." на "42 кв. м.".
        /// </summary>
        public const string FORMAT_CHANGES_WITH_UNIT = "{0} с \"{1}{3}\" на \"{2}{3}\"";
        /// <summary>
        /// Change line where each value carries its own unit, with arguments ordered name, old
        /// value, old unit, new value, new unit. For example, "количество", 2, " kg", 3, " t"
        /// produce: количество с "2 kg" на "3 t".
        /// </summary>
        public const string FORMAT_CHANGES_WITH_DIFFRENT_UNIT = "{0} с \"{1}{2}\" на \"{3}{4}\"";
        /// <summary>
        /// Money change line with thousands grouping and two decimals. The value 1234.5 renders
        /// with the current culture's separators, for example 1,234.50 or 1 234,50, followed by the
        /// rouble suffix.
        /// </summary>
        public const string FORMAT_CHANGES_CURRENCY = "{0} с \"{1:#,#0.00} руб.\" на \"{2:#,#0.00} руб.\"";

        /// <summary>
        /// Формирование текста создания и удаления объектов конкурсной масы
        /// </summary>
        /// <param name="itemRow">Строка из таблицы Item</param>
        public static string GetNewOrDeleteLogDescriptionText(ItemListRow itemRow)
        {
            // GetItemGroup maps the row's group id to a built-in group kind. None means the id is
            // not one of the built-in groups, so the code falls back to reading the group record
            // itself.
            SystemItemGroups currentType = DBCommon.GetItemGroup(itemRow.group_id);
            string currentGroupDescript = string.Empty;
            if (currentType == SystemItemGroups.None)
            {
                // For a custom group, the built-in kind is taken from the group's parent, and the
                // custom group's own name becomes the description. A user-made subgroup under the
                // dwelling group therefore yields type Жилое with the subgroup's name as the
                // label. If no record is found, the type stays None.
                ItemGroupDS groupInfo = ItemGroupBO.GetById(itemRow.group_id);
                if (groupInfo.ItemGroup.Any())
                {
                    currentType = DBCommon.GetItemGroup(groupInfo.ItemGroup[0].parent_group_id);
                    currentGroupDescript = groupInfo.ItemGroup[0].name;
                }
            }
            // When no custom name was found, the description comes from the enum's description
            // attribute. This also covers a lookup that found nothing, where the description of
            // None is used.
            if (string.IsNullOrEmpty(currentGroupDescript))
            {
                currentGroupDescript = CodeAndDescriptionAttribute.GetDescription(currentType);
            }

            StringBuilder sb = new StringBuilder();

            // The two deposit kinds get a short text of only the name and the sum, and return
            // early. Tags, prices, real-estate data and the status flags below are never reported
            // for them.
            if (currentType == SystemItemGroups.DEPOSITFINANCIAL || currentType == SystemItemGroups.DEPOSITSECURITIES)
            {
                if (!itemRow.IsnameNull() && !string.IsNullOrEmpty(itemRow.name))
                {
                    LogDescriptionHelper.AppendSeparated(sb, "Наименование: {0}", itemRow.name);
                }

                // Unit suffix with a leading space, empty when the currency is null or empty. An
                // item_sum of 500 with valuta "USD" gives "Сумма: 500 USD".
                string currentSumQuantityUnit = itemRow.IsvalutaNull() || string.IsNullOrEmpty(itemRow.valuta) ? string.Empty : " " + itemRow.valuta;
                // A zero sum is treated like a missing one and is left out.
                if (!itemRow.Isitem_sumNull() && itemRow.item_sum != 0)
                {
                    LogDescriptionHelper.AppendSeparated(sb, "Сумма: {0}{1}", itemRow.item_sum, currentSumQuantityUnit);
                }

                return sb.ToString();
            }

            if (!itemRow.IsnameNull() && !string.IsNullOrEmpty(itemRow.name))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Наименование: {0}", itemRow.name);
            }
            LogDescriptionHelper.AppendSeparated(sb, "Группа: {0}", currentGroupDescript);
            // The tag is turned into a string and parsed back into AssetsTag. Enum.TryParse
            // accepts member names and numeric strings, so a numeric tag maps to the member with
            // that value. AssetsTag.None is suppressed so that no empty subgroup is printed.
            AssetsTag assetsTag;
            if (Enum.TryParse(itemRow.tag.ToString(), out assetsTag) && assetsTag != AssetsTag.None)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Подгруппа: {0}", CodeAndDescriptionAttribute.GetDescription(assetsTag));
            }
            if (!itemRow.Isinventory_numberNull() && !string.IsNullOrEmpty(itemRow.inventory_number))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Инвентарный номер: {0}", itemRow.inventory_number);
            }
            // The year is printed whenever it is not null, including zero. Unlike the sum above,
            // the prices below are also printed when they are zero, as long as they are not null.
            if (!itemRow.Ismade_yearNull())
            {
                LogDescriptionHelper.AppendSeparated(sb, "Год выпуска: {0}", itemRow.made_year);
            }
            if (!itemRow.IsquantityNull())
            {
                // The unit here checks only for null. A non-null valuta is appended after a space
                // even when it is empty.
                LogDescriptionHelper.AppendSeparated(sb, "Количество: {0}{1}", itemRow.quantity, itemRow.IsvalutaNull() ? string.Empty : " " + itemRow.valuta);
            }
            if (!itemRow.Isprice_balanceNull())
            {
                LogDescriptionHelper.AppendSeparated(sb, "Первоначальная стоимость: {0:#,#0.00} руб.", itemRow.price_balance);
            }
            if (!itemRow.Isprice_permanentNull())
            {
                LogDescriptionHelper.AppendSeparated(sb, "Остаточная стоимость: {0:#,#0.00} руб.", itemRow.price_permanent);
            }
            if (!itemRow.Isprice_estimationNull())
            {
                LogDescriptionHelper.AppendSeparated(sb, "Рыночная стоимость: {0:#,#0.00} руб.", itemRow.price_estimation);
            }
            // The real-estate details stored as JSON are only read for the four real-estate kinds,
            // so JSON on other kinds is ignored.
            if (currentType == SystemItemGroups.Жилое
                || currentType == SystemItemGroups.Земельный_участок
                || currentType == SystemItemGroups.Здание_сооружение
                || currentType == SystemItemGroups.Помещение)
            {
                if (!itemRow.IsjsonNull() && !string.IsNullOrEmpty(itemRow.json))
                {
                    // Newtonsoft throws on malformed JSON. This method catches nothing, so a parse
                    // error reaches the caller and no text is produced.
                    RealEstateInfo newRealEstateInfo = JsonConvert.DeserializeObject<RealEstateInfo>(itemRow.json);
                    if (!string.IsNullOrEmpty(newRealEstateInfo.KadastrNumber))
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Кадастровый номер: {0}", newRealEstateInfo.KadastrNumber);
                    }
                    // A zero area counts as unknown and is omitted. The string fields are likewise
                    // skipped when null or empty.
                    if (newRealEstateInfo.SquareObject != 0)
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Площадь объекта: {0} кв. м.", newRealEstateInfo.SquareObject);
                    }
                    if (!string.IsNullOrEmpty(newRealEstateInfo.Appointment))
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Назначение: {0}", newRealEstateInfo.Appointment);
                    }
                    if (!string.IsNullOrEmpty(newRealEstateInfo.Address))
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Адрес объекта: {0}", newRealEstateInfo.Address);
                    }
                    if (!string.IsNullOrEmpty(newRealEstateInfo.VidRight))
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Вид права: {0}", newRealEstateInfo.VidRight);
                    }
                }
            }

            // Each set flag adds its own fragment with the same wording the edit method uses when
            // that flag is switched on, so create and edit entries read alike.
            if (itemRow.item_exclude)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Объект исключен из конкурсной массы");
            }
            if (!itemRow.Isreason_for_exclusionNull() && !string.IsNullOrEmpty(itemRow.reason_for_exclusion))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Основание исключения: {0}", itemRow.reason_for_exclusion);
            }
            if (itemRow.is_available)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Имеется в наличии");
            }
            if (itemRow.at_balance)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Состоит на балансе");
            }
            if (itemRow.is_write_off)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Объект списан");
                // The write-off date and reason are added with AppendFormat rather than
                // AppendSeparated. They are glued onto the "Объект списан" fragment as one piece
                // of text instead of becoming separate entries. A default DateTime counts as no
                // date.
                if (!itemRow.Iswrite_off_dateNull() && itemRow.write_off_date != default(DateTime))
                {
                    sb.AppendFormat(" Дата списания: {0}", itemRow.write_off_date.ToShortDateString());
                }
                if (!itemRow.Iswrite_off_reasonNull() && !string.IsNullOrEmpty(itemRow.write_off_reason))
                {
                    sb.AppendFormat(" Основание: {0}", itemRow.write_off_reason);
                }
            }
            if (itemRow.item_deposit)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Залог кредитора");
                // The claim is looked up only for a non-empty id, and a null result is skipped. A
                // claim without a number still prints its name, giving "№ " followed by the name.
                if (!itemRow.Isclaim_idNull() && itemRow.claim_id != default(Guid))
                {
                    CreditorClaimRow claimInfo = OBVEVO.Data.BO.CreditorClaimBO.GetById(itemRow.claim_id);
                    if(claimInfo != null)
                    {
                        // The claim number and name are attached straight after "Залог кредитора",
                        // in the same way as the write-off details.
                        sb.AppendFormat(" №{0} {1}", claimInfo.Isclaim_noNull() ? string.Empty : claimInfo.claim_no.ToString(), claimInfo._name);
                    }
                }
                // Being kept by the secured creditor is only reported inside the deposit branch,
                // so the flag is ignored when item_deposit is false. A zero price or an empty
                // reason is omitted.
                if (itemRow.owned_by_mortgagee)
                {
                    LogDescriptionHelper.AppendSeparated(sb, "Объект оставлен за залоговым кредитором");
                    if (!itemRow.Isowned_by_priceNull() && itemRow.owned_by_price != 0)
                    {
                        sb.AppendFormat(" по цене: {0} руб.", itemRow.owned_by_price);
                    }
                    if (!itemRow.Isowned_by_reasonNull() && !string.IsNullOrEmpty(itemRow.owned_by_reason))
                    {
                        sb.AppendFormat(" на основании: {0}", itemRow.owned_by_reason);
                    }
                }
            }
            // Sale details are added as separate fragments through AppendSeparated. A null sale
            // price is skipped, but a zero price is printed.
            if (itemRow.item_sold)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Объект продан");
                if (!itemRow.Isprice_soldNull())
                {
                    LogDescriptionHelper.AppendSeparated(sb, " Цена продажи: {0:#,#0.00} руб.", itemRow.price_sold);
                }
                if (!itemRow.Issold_contract_numberNull() && !string.IsNullOrEmpty(itemRow.sold_contract_number))
                {
                    LogDescriptionHelper.AppendSeparated(sb, " Номер договора: {0}", itemRow.sold_contract_number);
                }
                if (!itemRow.Isdate_soldNull() && itemRow.date_sold != default(DateTime))
                {
                    LogDescriptionHelper.AppendSeparated(sb, " Дата договора: {0}", itemRow.date_sold.ToShortDateString());
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Формирование текста изменения объектов конкурсной массы
        /// </summary>
        public static string GetEditLogDescriptionText(ItemListRow itemRow, ItemListRow oldItemRow)
        {
            // The same group resolution as in the create text runs for the new row. It then runs
            // again below for the old row with its own group id, so a move between groups is
            // detected from both resolved types and labels.
            SystemItemGroups currentType = DBCommon.GetItemGroup(itemRow.group_id);
            string currentGroupDescript = string.Empty;
            if (currentType == SystemItemGroups.None)
            {
                ItemGroupDS groupInfo = ItemGroupBO.GetById(itemRow.group_id);
                if (groupInfo.ItemGroup.Any())
                {
                    currentType = DBCommon.GetItemGroup(groupInfo.ItemGroup[0].parent_group_id);
                    currentGroupDescript = groupInfo.ItemGroup[0].name;
                }
            }
            if (string.IsNullOrEmpty(currentGroupDescript))
            {
                currentGroupDescript = CodeAndDescriptionAttribute.GetDescription(currentType);
            }

            SystemItemGroups oldType = DBCommon.GetItemGroup(oldItemRow.group_id);
            string oldGroupDescript = string.Empty;
            if (oldType == SystemItemGroups.None)
            {
                ItemGroupDS groupInfo = ItemGroupBO.GetById(oldItemRow.group_id);
                if (groupInfo.ItemGroup.Any())
                {
                    oldType = DBCommon.GetItemGroup(groupInfo.ItemGroup[0].parent_group_id);
                    oldGroupDescript = groupInfo.ItemGroup[0].name;
                }
            }
            if (string.IsNullOrEmpty(oldGroupDescript))
            {
                oldGroupDescript = CodeAndDescriptionAttribute.GetDescription(oldType);
            }

            // sbResult collects identifying fields that stayed the same, to give context.
            // sbChanges collects only differences. The final text is built from both, and only
            // when sbChanges is non-empty.
            StringBuilder sbResult = new StringBuilder();//неизменное
            StringBuilder sbChanges = new StringBuilder();//изменное

            // The deposit shortcut applies only when both rows resolve to the same deposit kind.
            // After a change of kind, the general comparison below runs instead.
            if (currentType == oldType)
            {
                if (currentType == SystemItemGroups.DEPOSITFINANCIAL || currentType == SystemItemGroups.DEPOSITSECURITIES)
                {
                    string oldName = oldItemRow.IsnameNull() ? string.Empty : oldItemRow.name;
                    string currentName = itemRow.IsnameNull() ? string.Empty : itemRow.name;
                    // In this branch an unchanged name goes to the context even when it is empty.
                    // That makes sbResult non-empty and gives the "context. Изменено:" form.
                    if (oldName == currentName)
                    {
                        LogDescriptionHelper.AppendSeparated(sbResult, "Наименование: {0}", currentName);
                    }
                    else
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "наименование", oldName, currentName);
                    }

                    // Null sums count as 0. A change from null to 0 is therefore not logged, while
                    // a change from null to 1500 logs "сумма" from 0.00 to 1,500.00 roubles.
                    var oldSum = oldItemRow.Isitem_sumNull() ? 0 : oldItemRow.item_sum;
                    var currentSum = itemRow.Isitem_sumNull() ? 0 : itemRow.item_sum;
                    if(oldSum != currentSum)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "сумма", oldSum, currentSum);
                    }
                    
                    string oldDepositValuta = oldItemRow.IsvalutaNull() ? string.Empty : oldItemRow.valuta;
                    string currentValuta = itemRow.IsvalutaNull() ? string.Empty : itemRow.valuta;
                    if (oldDepositValuta != currentValuta)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "валюта", oldDepositValuta, currentValuta);
                    }

                    // When nothing changed, the deposit branch returns an empty string here and
                    // never reaches the general comparison.
                    if (sbChanges.Length > 0)
                    {
                        if (sbResult.Length > 0)
                        {
                            return string.Format("{0}. Изменено: {1}", sbResult, sbChanges);
                        }
                        else
                        {
                            return string.Format("Изменено: {0}", sbChanges);
                        }
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
            }

            string oldItemName = oldItemRow.IsnameNull() ? string.Empty : oldItemRow.name;
            string itemName = itemRow.IsnameNull() ? string.Empty : itemRow.name;
            // Null names become empty strings before comparison. An unchanged name goes into the
            // context only when it is non-empty.
            if (oldItemName != itemName)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "наименование", oldItemName, itemName);
            }
            else if(!string.IsNullOrEmpty(itemName))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Наименование: {0}", itemName);
            }

            // The group is compared by its resolved label text, not by id. Two different groups
            // whose labels match are reported as unchanged.
            if (oldGroupDescript != currentGroupDescript)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "группа", oldGroupDescript, currentGroupDescript);
            }
            else if (!string.IsNullOrEmpty(currentGroupDescript))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Группа: {0}", currentGroupDescript);
            }
            AssetsTag oldAssetsTag;
            // A subgroup change is logged only when both tags parse and their values differ. If
            // either parse fails, nothing about the subgroup is written.
            if (Enum.TryParse(oldItemRow.tag.ToString(), out oldAssetsTag))
            {
                AssetsTag currentAssetsTag;
                if (Enum.TryParse(itemRow.tag.ToString(), out currentAssetsTag) && oldAssetsTag != currentAssetsTag)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "подгруппа", CodeAndDescriptionAttribute.GetDescription(oldAssetsTag), CodeAndDescriptionAttribute.GetDescription(currentAssetsTag));
                }
            }

            string oldInventoryReport = oldItemRow.Isinventory_numberNull() ? string.Empty : oldItemRow.inventory_number;
            string inventoryReport = itemRow.Isinventory_numberNull() ? string.Empty : itemRow.inventory_number;
            if (oldInventoryReport != inventoryReport)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "инвентарный номер", oldInventoryReport, inventoryReport);
            }
            else if (!string.IsNullOrEmpty(inventoryReport))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Инвентарный номер: {0}", inventoryReport);
            }
            // A null year counts as 0. Filling in a year of 2015 logs год выпуска с "0" на "2015".
            int oldMadeYear = oldItemRow.Ismade_yearNull() ? 0 : oldItemRow.made_year;
            int madeYear = itemRow.Ismade_yearNull() ? 0 : itemRow.made_year;
            if (oldMadeYear != madeYear)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "год выпуска", oldMadeYear, madeYear);
            }
            // Quantity and unit are compared together, and a change in either logs one line with
            // both. Quantity 2 " kg" becoming 2 " t" is reported even though the number did not
            // change.
            var oldQuantity = oldItemRow.IsquantityNull() ? 0 : oldItemRow.quantity;
            var quantity = itemRow.IsquantityNull() ? 0 : itemRow.quantity;
            var oldValuta = oldItemRow.IsvalutaNull() ? string.Empty : " " + oldItemRow.valuta;
            var valuta = itemRow.IsvalutaNull() ? string.Empty : " " + itemRow.valuta;
            if (oldQuantity != quantity || oldValuta != valuta)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_WITH_DIFFRENT_UNIT, "количество", oldQuantity, oldValuta, quantity, valuta);
            }

            // The three prices each treat null as 0 and use the money format. Clearing a price of
            // 100 logs it as going from 100.00 to 0.00.
            var oldPriceBalance = oldItemRow.Isprice_balanceNull() ? 0 : oldItemRow.price_balance;
            var priceBalance = itemRow.Isprice_balanceNull() ? 0 : itemRow.price_balance;
            if (oldPriceBalance != priceBalance)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "первоначальная стоимость", oldPriceBalance, priceBalance);
            }
            
            var oldPricePermanent = oldItemRow.Isprice_permanentNull() ? 0 : oldItemRow.price_permanent;
            var pricePermanent = itemRow.Isprice_permanentNull() ? 0 : itemRow.price_permanent;
            if (oldPricePermanent != pricePermanent)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "остаточная стоимость", oldPricePermanent, pricePermanent);
            }

            var oldPriceEstimation = oldItemRow.Isprice_estimationNull() ? 0 : oldItemRow.price_estimation;
            var priceEstimation = itemRow.Isprice_estimationNull() ? 0 : itemRow.price_estimation;
            if (oldPriceEstimation != priceEstimation)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "рыночная стоимость", oldPriceEstimation, priceEstimation);
            }

            // Real-estate details are compared only when the kind did not change and both rows
            // carry non-empty JSON. If the kind changed or either row has no JSON, no real-estate
            // changes are reported at all.
            if (currentType == oldType)
            {
                if (currentType == SystemItemGroups.Жилое
                    || currentType == SystemItemGroups.Земельный_участок
                    || currentType == SystemItemGroups.Здание_сооружение
                    || currentType == SystemItemGroups.Помещение)
                {
                    if (
                        !itemRow.IsjsonNull() && !oldItemRow.IsjsonNull()
                        && !string.IsNullOrEmpty(itemRow.json) && !string.IsNullOrEmpty(oldItemRow.json)
                        )
                    {
                        RealEstateInfo newRealEstateInfo = JsonConvert.DeserializeObject<RealEstateInfo>(itemRow.json);
                        RealEstateInfo oldRealEstateInfo = JsonConvert.DeserializeObject<RealEstateInfo>(oldItemRow.json);

                        // Null and empty JSON strings are treated as the same empty value, so
                        // changing null to an empty string is not logged. An unchanged cadastral
                        // number is added to the context.
                        string oldKadastr = string.IsNullOrEmpty(oldRealEstateInfo.KadastrNumber) ? string.Empty : oldRealEstateInfo.KadastrNumber;
                        string kadstr = string.IsNullOrEmpty(newRealEstateInfo.KadastrNumber) ? string.Empty : newRealEstateInfo.KadastrNumber;
                        if (oldKadastr != kadstr)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "кадастровый номер", oldKadastr, kadstr);
                        }
                        else if (!string.IsNullOrEmpty(kadstr))
                        {
                            LogDescriptionHelper.AppendSeparated(sbResult, "Кадастровый номер: {0}", kadstr);
                        }

                        var oldSquareObject = oldRealEstateInfo.SquareObject;
                        var squareObject = newRealEstateInfo.SquareObject;
                        // The area is compared as a number. A change from 40 to 42 logs площадь
                        // объекта с "40 кв. м." на "42 кв. м.".
                        if (oldSquareObject != squareObject)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_WITH_UNIT, "площадь объекта", oldSquareObject, squareObject, " кв. м.");
                        }

                        string oldAddress = string.IsNullOrEmpty(oldRealEstateInfo.Address) ? string.Empty : oldRealEstateInfo.Address;
                        string address = string.IsNullOrEmpty(newRealEstateInfo.Address) ? string.Empty : newRealEstateInfo.Address;
                        if (oldAddress != address)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "адрес объекта", oldAddress, address);
                        }

                        string oldVidRigth = string.IsNullOrEmpty(oldRealEstateInfo.VidRight) ? string.Empty : oldRealEstateInfo.VidRight;
                        string vidRigth = string.IsNullOrEmpty(newRealEstateInfo.VidRight) ? string.Empty : newRealEstateInfo.VidRight;
                        if (oldVidRigth != vidRigth)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "вид права", oldVidRigth, vidRigth);
                        }
                    }
                }
            }

            // Flags are logged only on a toggle. Switching on reuses the create text, and
            // switching off reports that the parameter was turned off.
            if (oldItemRow.item_exclude != itemRow.item_exclude)
            {
                if(itemRow.item_exclude)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Объект исключен из конкурсной массы");
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект исключен из конкурсной массы» отключен");
                }
            }
            // The exclusion reason is compared whatever the state of the exclusion flag, so
            // clearing the reason is logged even when the flag itself did not change.
            string oldReasonExclusion = oldItemRow.Isreason_for_exclusionNull() ? string.Empty : oldItemRow.reason_for_exclusion;
            string reasonExclusion = itemRow.Isreason_for_exclusionNull() ? string.Empty : itemRow.reason_for_exclusion;
            if (oldReasonExclusion != reasonExclusion)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "основание исключения", oldReasonExclusion, reasonExclusion);
            }

            if (oldItemRow.is_available != itemRow.is_available)
            {
                if (itemRow.is_available)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Имеется в наличии");
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Имеется в наличии» отключен");
                }
            }

            if (oldItemRow.at_balance != itemRow.at_balance)
            {
                if (itemRow.at_balance)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Состоит на балансе");
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Состоит на балансе» отключен");
                }
            }

            // When write-off is switched on, the date and reason are attached straight to the
            // "Объект списан" fragment, as in the create text. Switching it off does not report
            // the old date or reason.
            if (oldItemRow.is_write_off != itemRow.is_write_off)
            {
                if (itemRow.is_write_off)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Объект списан");
                    if (!itemRow.Iswrite_off_dateNull() && itemRow.write_off_date != default(DateTime))
                    {
                        sbChanges.AppendFormat(" Дата списания: {0}", itemRow.write_off_date.ToShortDateString());
                    }
                    if (!itemRow.Iswrite_off_reasonNull() && !string.IsNullOrEmpty(itemRow.write_off_reason))
                    {
                        sbChanges.AppendFormat(" Основание: {0}", itemRow.write_off_reason);
                    }
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект списан» отключен");
                }
            }
            else if (itemRow.is_write_off)
            {
                var oldWriteOffDate = oldItemRow.Iswrite_off_dateNull() ? string.Empty : oldItemRow.write_off_date.ToShortDateString();
                var writeOffDate = itemRow.Iswrite_off_dateNull() ? string.Empty : itemRow.write_off_date.ToShortDateString();
                if (oldWriteOffDate != writeOffDate)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата списания", oldWriteOffDate, writeOffDate);
                }
                string oldWriteOffReason = oldItemRow.Iswrite_off_reasonNull() ? string.Empty : oldItemRow.write_off_reason;
                string writeOffReason = itemRow.Iswrite_off_reasonNull() ? string.Empty : itemRow.write_off_reason;
                if (oldWriteOffReason != writeOffReason)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "основание списания", oldWriteOffReason, writeOffReason);
                }
            }

            // The claim and creditor-ownership details are listed only when the deposit flag is
            // switched on. Switching it off writes just the turned-off notice.
            if (oldItemRow.item_deposit != itemRow.item_deposit)
            {
                if (itemRow.item_deposit)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Залог кредитора");
                    if (!itemRow.Isclaim_idNull() && itemRow.claim_id != default(Guid))
                    {
                        CreditorClaimRow claimInfo = OBVEVO.Data.BO.CreditorClaimBO.GetById(itemRow.claim_id);
                        if (claimInfo != null)
                        {
                            sbChanges.AppendFormat(" №{0} {1}", claimInfo.Isclaim_noNull() ? string.Empty : claimInfo.claim_no.ToString(), claimInfo._name);
                        }
                    }
                    if (itemRow.owned_by_mortgagee)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, "Объект оставлен за залоговым кредитором");
                        if (!itemRow.Isowned_by_priceNull() && itemRow.owned_by_price != 0)
                        {
                            sbChanges.AppendFormat(" по цене: {0} руб.", itemRow.owned_by_price);
                        }
                        if (!itemRow.Isowned_by_reasonNull() && itemRow.owned_by_reason != null)
                        {
                            sbChanges.AppendFormat(" на основании: {0}", itemRow.owned_by_reason);
                        }
                    }
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект залога» отключен");
                }
            }
            else if (itemRow.item_deposit)
            {
                // When the deposit flag stays on, null claim ids count as Guid.Empty. Claims are
                // looked up when the ids differ or when a claim is set, and no lookup is made for
                // an empty id.
                Guid oldClaimId = oldItemRow.Isclaim_idNull() ? Guid.Empty : oldItemRow.claim_id;
                Guid claimId = itemRow.Isclaim_idNull() ? Guid.Empty : itemRow.claim_id;
                if (oldClaimId != claimId || claimId != Guid.Empty)
                {
                    string oldClaimInfo = string.Empty;
                    string claimInfo = string.Empty;
                    CreditorClaimRow oldnfo = oldClaimId == Guid.Empty ? null : OBVEVO.Data.BO.CreditorClaimBO.GetById(oldClaimId);
                    if (oldnfo != null)
                    {
                        oldClaimInfo = string.Format(" №{0} {1}", oldnfo.Isclaim_noNull() ? string.Empty : oldnfo.claim_no.ToString(), oldnfo._name);
                    }
                    CreditorClaimRow newInfo = claimId == Guid.Empty ? null : OBVEVO.Data.BO.CreditorClaimBO.GetById(claimId);
                    if (newInfo != null)
                    {
                        claimInfo = string.Format(" №{0} {1}", newInfo.Isclaim_noNull() ? string.Empty : newInfo.claim_no.ToString(), newInfo._name);
                    }

                    // The claims are compared by their formatted text. Two claim ids whose number
                    // and name render the same are not reported, and an id whose claim no longer
                    // resolves renders as empty.
                    if(oldClaimInfo != claimInfo)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "залог кредитора", oldClaimInfo, claimInfo);
                    }
                }

                // Ownership by the secured creditor follows the same pattern: on a toggle, report
                // switching on with details or switching off. When it stays on, compare the price
                // and the reason.
                if (oldItemRow.owned_by_mortgagee != itemRow.owned_by_mortgagee)
                {
                    if (itemRow.owned_by_mortgagee)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, "Объект оставлен за залоговым кредитором");
                        if (!itemRow.Isowned_by_priceNull() && itemRow.owned_by_price != 0)
                        {
                            sbChanges.AppendFormat(" по цене: {0} руб.", itemRow.owned_by_price);
                        }
                        if (!itemRow.Isowned_by_reasonNull() && itemRow.owned_by_reason != null)
                        {
                            sbChanges.AppendFormat(" на основании: {0}", itemRow.owned_by_reason);
                        }
                    }
                    else
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект оставлен за залоговым кредитором» отключен");
                    }
                }
                else if(itemRow.owned_by_mortgagee)
                {
                    // A null price counts as 0. The price is written with plain FORMAT_CHANGES, so
                    // no money format or currency suffix is applied here.
                    var oldPrice = oldItemRow.Isowned_by_priceNull() ? 0 : oldItemRow.owned_by_price;
                    var price = itemRow.Isowned_by_priceNull() ? 0 : itemRow.owned_by_price;
                    if (oldPrice != price)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "цена залога", oldPrice, price);
                    }

                    // The reasons keep null for a null column and are compared as they are.
                    string oldOwnedByReason = oldItemRow.Isowned_by_reasonNull() ? null : oldItemRow.owned_by_reason;
                    string ownedByReason = itemRow.Isowned_by_reasonNull() ? null : itemRow.owned_by_reason;
                    if (oldOwnedByReason != ownedByReason)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "основание залога", oldOwnedByReason, ownedByReason);
                    }
                }
            }

            // The sale follows the same toggle pattern. Switching it on lists the price, contract
            // number and contract date as separate fragments.
            if(oldItemRow.item_sold != itemRow.item_sold)
            {
                if(itemRow.item_sold)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Объект продан");
                    if (!itemRow.Isprice_soldNull())
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, " Цена продажи: {0:#,#0.00} руб.", itemRow.price_sold);
                    }
                    if (!itemRow.Issold_contract_numberNull() && !string.IsNullOrEmpty(itemRow.sold_contract_number))
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, " Номер договора: {0}", itemRow.sold_contract_number);
                    }
                    if (!itemRow.Isdate_soldNull() && itemRow.date_sold != default(DateTime))
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, " Дата договора: {0}", itemRow.date_sold.ToShortDateString());
                    }
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект продан» отключен");
                }
            }
            else if(itemRow.item_sold)
            {
                // When the item stays sold, the price is compared with null as 0 in the money
                // format. The contract number and date are compared as strings, with dates at
                // short-date precision.
                var oldPrice = oldItemRow.Isprice_soldNull() ? 0 : oldItemRow.price_sold;
                var price = itemRow.Isprice_soldNull() ? 0 : itemRow.price_sold;
                if (oldPrice != price)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "цена продажи", oldPrice, price);
                }

                string oldSoldContractNumber = oldItemRow.Issold_contract_numberNull() ? string.Empty : oldItemRow.sold_contract_number;
                string soldContractNumber = itemRow.Issold_contract_numberNull() ? string.Empty : itemRow.sold_contract_number;
                if (oldSoldContractNumber != soldContractNumber)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер договора о продаже", oldSoldContractNumber, soldContractNumber);
                }
                var oldDateSold = oldItemRow.Isdate_soldNull() ? string.Empty : oldItemRow.date_sold.ToShortDateString();
                var dateSold = itemRow.Isdate_soldNull() ? string.Empty : itemRow.date_sold.ToShortDateString();
                if (oldDateSold != dateSold)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата продажи", oldDateSold, dateSold);
                }
            }

            // Result assembly: the context followed by ". Изменено: " and the changes, or just
            // "Изменено: " and the changes when there is no context. Unchanged context alone never
            // produces output.
            if (sbChanges.Length > 0)
            {
                if (sbResult.Length > 0)
                {
                    return string.Format("{0}. Изменено: {1}", sbResult, sbChanges);
                }
                else
                {
                    return string.Format("Изменено: {0}", sbChanges);
                }
            }

            return string.Empty;
        }

        #region Должник.  Дебиторская задолженность

        /// <summary>
        /// Формирование текста создания и удаления записи о дебиторской задолженности должника
        /// </summary>
        /// <param name="debtorDebtRow">Запись о дебиторской задолженности должника</param>
        public static string GetNewOrDeleteLogDescriptionText(DeptorsDebtRow debtorDebtRow)
        {
            // The text lists the filled fields of one receivable. The debt sum is printed whenever
            // it is not null, while market value and the repaid, exacted and written-off amounts
            // are omitted when they are zero.
            StringBuilder sb = new StringBuilder();
            if (!debtorDebtRow.IsDebitorNameNull() && !string.IsNullOrEmpty(debtorDebtRow.DebitorName))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Наименование дебитора: {0}", debtorDebtRow.DebitorName);
            }
            if (!debtorDebtRow.IsSummNull())
            {
                LogDescriptionHelper.AppendSeparated(sb, "Сумма задолженности: {0:#,#0.00} руб.", debtorDebtRow.Summ);
            }
            // The origin date and the document date are skipped when they are null or equal to
            // default(DateTime).
            if (!debtorDebtRow.IsDebtDateNull() && debtorDebtRow.DebtDate != default(DateTime))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Дата возникновения: {0}", debtorDebtRow.DebtDate.ToShortDateString());
            }
            if (!debtorDebtRow.Isdebt_document_reasonNull() && !string.IsNullOrEmpty(debtorDebtRow.debt_document_reason))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Вид документа: {0}", debtorDebtRow.debt_document_reason);
            }
            if (!debtorDebtRow.Isdebt_number_reasonNull() && !string.IsNullOrEmpty(debtorDebtRow.debt_number_reason))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Номер документа: {0}", debtorDebtRow.debt_number_reason);
            }
            if (!debtorDebtRow.Isdebt_date_reasonNull() && debtorDebtRow.debt_date_reason != default(DateTime))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Дата документа: {0}", debtorDebtRow.debt_date_reason.ToShortDateString());
            }
            // Both estate flags are printed only when set, with the same wording the edit method
            // uses when they are switched on.
            if (debtorDebtRow.not_included)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Объект не включен в конкурсную массу");
            }
            if (debtorDebtRow.item_exclude)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Объект исключен из конкурсной массы");
            }
            if (!debtorDebtRow.IsDebtValueNull() && debtorDebtRow.DebtValue != 0)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Рыночная стоимость: {0:#,#0.00} руб.", debtorDebtRow.DebtValue);
            }
            if (!debtorDebtRow.Issum_repaid_debtorNull() && debtorDebtRow.sum_repaid_debtor != 0)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Сумма погашения: {0:#,#0.00} руб.", debtorDebtRow.sum_repaid_debtor);
            }
            if (!debtorDebtRow.Issum_exactedNull() && debtorDebtRow.sum_exacted != 0)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Сумма взыскания: {0:#,#0.00} руб.", debtorDebtRow.sum_exacted);
            }
            if (!debtorDebtRow.Issum_debitedNull() && debtorDebtRow.sum_debited != 0)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Сумма списания: {0:#,#0.00} руб.", debtorDebtRow.sum_debited);
            }

            // The sale data lives as JSON in debt_sale. A null or empty column yields no sale
            // data, and malformed JSON throws from DeserializeObject.
            DebtSaleData saleData = debtorDebtRow.Isdebt_saleNull() || string.IsNullOrEmpty(debtorDebtRow.debt_sale)
                        ? null
                        : JsonConvert.DeserializeObject<DebtSaleData>(debtorDebtRow.debt_sale);
            if (saleData != null && saleData.IsSold)
            {
                LogDescriptionHelper.AppendSeparated(sb, "Объект продан");
                decimal sum;
                // The sale sum is stored as a string and parsed with decimal.TryParse under the
                // current culture. Text that does not parse, or that parses to zero, is left out.
                // For example, "1500,50" parses only where a comma is the decimal separator.
                if (!string.IsNullOrEmpty(saleData.SoldSum) && decimal.TryParse(saleData.SoldSum, out sum)) 
                {
                    if (sum != decimal.Zero)
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Цена продажи: {0:#,#0.00} руб.", sum);
                    }
                }
                if (!string.IsNullOrEmpty(saleData.SoldDocNum))
                {
                    LogDescriptionHelper.AppendSeparated(sb, "Номер договора: {0}", saleData.SoldDocNum);
                }
                DateTime date;
                // The sale date string is parsed with DateTime.TryParse under the current culture.
                // It is printed as a short date only when it parses to a value other than the
                // default.
                if (!string.IsNullOrEmpty(saleData.SoldDate) && DateTime.TryParse(saleData.SoldDate, out date))
                {
                    if (date != default(DateTime))
                    {
                        LogDescriptionHelper.AppendSeparated(sb, "Дата договора: {0}", date.ToShortDateString());
                    }
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Формирование текста изменения записи о дебиторской задолженности должника
        /// </summary>
        public static string GetEditLogDescriptionText(DeptorsDebtRow debtorDebtRow, DeptorsDebtRow oldDebtorDebtRow)
        {
            // This uses the same two-buffer scheme as the item edit. Only the debtor name, debt
            // sum and origin date can appear as unchanged context.
            StringBuilder sbResult = new StringBuilder();//неизменное
            StringBuilder sbChanges = new StringBuilder();//изменное
            string oldDebitorName = oldDebtorDebtRow.IsDebitorNameNull() ? string.Empty : oldDebtorDebtRow.DebitorName;
            string debitorName = debtorDebtRow.IsDebitorNameNull() ? string.Empty : debtorDebtRow.DebitorName;
            if (oldDebitorName != debitorName)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "наименование дебитора", oldDebitorName, debitorName);
            }
            else if(!string.IsNullOrEmpty(debitorName))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Наименование дебитора: {0}", debitorName);
            }
            // Debt sums are doubles with null as 0. An unchanged non-zero sum goes into the
            // context, and an unchanged zero is left out.
            double oldSumm = oldDebtorDebtRow.IsSummNull() ? 0 : oldDebtorDebtRow.Summ;
            double summ = debtorDebtRow.IsSummNull() ? 0 : debtorDebtRow.Summ;
            if (oldSumm != summ)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "сумма задолженности", oldSumm, summ);
            }
            else if(summ != 0)
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Сумма задолженности: {0:#,#0.00} руб.", summ);
            }

            // Dates are compared as short-date strings, with null as empty. Setting a date that
            // was null logs it as going from "" to the new date.
            string oldDebtDate = oldDebtorDebtRow.IsDebtDateNull() ? string.Empty : oldDebtorDebtRow.DebtDate.ToShortDateString();
            string debtDate = debtorDebtRow.IsDebtDateNull() ? string.Empty : debtorDebtRow.DebtDate.ToShortDateString();
            if (oldDebtDate != debtDate)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата возникновения", oldDebtDate, debtDate);
            }
            else if(!string.IsNullOrEmpty(debtDate))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Дата возникновения: {0}", debtDate);
            }
            // The document type, number and date are reported only when they change, and never go
            // into the context.
            string oldDebtDocumentReason = oldDebtorDebtRow.Isdebt_document_reasonNull() ? string.Empty : oldDebtorDebtRow.debt_document_reason;
            string debtDocumentReason = debtorDebtRow.Isdebt_document_reasonNull() ? string.Empty : debtorDebtRow.debt_document_reason;
            if (oldDebtDocumentReason != debtDocumentReason)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "вид документа", oldDebtDocumentReason, debtDocumentReason);
            }
            string oldDebtNumberReason = oldDebtorDebtRow.Isdebt_number_reasonNull() ? string.Empty : oldDebtorDebtRow.debt_number_reason;
            string debtNumberReason = debtorDebtRow.Isdebt_number_reasonNull() ? string.Empty : debtorDebtRow.debt_number_reason;
            if (oldDebtNumberReason != debtNumberReason)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер документа", oldDebtNumberReason, debtNumberReason);
            }
            string oldDebtDateReason = oldDebtorDebtRow.Isdebt_date_reasonNull() ? string.Empty : oldDebtorDebtRow.debt_date_reason.ToShortDateString();
            string debtDateReason = debtorDebtRow.Isdebt_date_reasonNull() ? string.Empty : debtorDebtRow.debt_date_reason.ToShortDateString();
            if (oldDebtDateReason != debtDateReason)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата документа", oldDebtDateReason, debtDateReason);
            }

            // Both estate flags are logged only when they toggle, using the on text or the
            // turned-off text.
            if (oldDebtorDebtRow.not_included != debtorDebtRow.not_included)
            {
                if(debtorDebtRow.not_included)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Объект не включен в конкурсную массу");
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект не включен в конкурсную массу» отключен");
                }
            }

            if (oldDebtorDebtRow.item_exclude != debtorDebtRow.item_exclude)
            {
                if (debtorDebtRow.item_exclude)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Объект исключен из конкурсной массы");
                }
                else
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект исключен из конкурсной массы» отключен");
                }
            }

            // The four amounts treat null as 0 and use the money format. A change from null to 0
            // is therefore not reported.
            double oldDebtValue = oldDebtorDebtRow.IsDebtValueNull() ? 0 : oldDebtorDebtRow.DebtValue;
            double debtValue = debtorDebtRow.IsDebtValueNull() ? 0 : debtorDebtRow.DebtValue;
            if (oldDebtValue != debtValue)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "рыночная стоимость", oldDebtValue, debtValue);
            }
            double oldSumRepaidDebtor = oldDebtorDebtRow.Issum_repaid_debtorNull() ? 0 : oldDebtorDebtRow.sum_repaid_debtor;
            double sumRepaidDebtor = debtorDebtRow.Issum_repaid_debtorNull() ? 0 : debtorDebtRow.sum_repaid_debtor;
            if (oldSumRepaidDebtor != sumRepaidDebtor)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "сумма погашения", oldSumRepaidDebtor, sumRepaidDebtor);
            }
            double oldSumExacted = oldDebtorDebtRow.Issum_exactedNull() ? 0 : oldDebtorDebtRow.sum_exacted;
            double sumExacted = debtorDebtRow.Issum_exactedNull() ? 0 : debtorDebtRow.sum_exacted;
            if (oldSumExacted != sumExacted)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "сумма взыскания", oldSumExacted, sumExacted);
            }
            double oldSumDebited = oldDebtorDebtRow.Issum_debitedNull() ? 0 : oldDebtorDebtRow.sum_debited;
            double sumDebited = debtorDebtRow.Issum_debitedNull() ? 0 : debtorDebtRow.sum_debited;
            if (oldSumDebited != sumDebited)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "сумма списания", oldSumDebited, sumDebited);
            }

            // The sale JSON of both rows is parsed up front, with a null or empty column giving
            // null.
            DebtSaleData oldSaleData = oldDebtorDebtRow.Isdebt_saleNull() || string.IsNullOrEmpty(oldDebtorDebtRow.debt_sale)
                        ? null
                        : JsonConvert.DeserializeObject<DebtSaleData>(oldDebtorDebtRow.debt_sale);

            DebtSaleData saleData = debtorDebtRow.Isdebt_saleNull() || string.IsNullOrEmpty(debtorDebtRow.debt_sale)
                        ? null
                        : JsonConvert.DeserializeObject<DebtSaleData>(debtorDebtRow.debt_sale);

            // Sale changes are considered only when the new row carries sale data. If the new row
            // has none, nothing about the sale is written.
            if (saleData != null) 
            {
                if (oldSaleData != null)
                {
                    // A change in the sold flag is reported like a creation when it turns on, or
                    // as turned off. Details of the old sale are not listed.
                    if (oldSaleData.IsSold != saleData.IsSold)
                    {
                        if (saleData.IsSold)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, "Объект продан");
                            decimal sum;
                            if (!string.IsNullOrEmpty(saleData.SoldSum) && decimal.TryParse(saleData.SoldSum, out sum))
                            {
                                if (sum != decimal.Zero)
                                {
                                    LogDescriptionHelper.AppendSeparated(sbChanges, "Цена продажи: {0:#,#0.00} руб.", sum);
                                }
                            }
                            if (!string.IsNullOrEmpty(saleData.SoldDocNum))
                            {
                                LogDescriptionHelper.AppendSeparated(sbChanges, "Номер договора: {0}", saleData.SoldDocNum);
                            }
                            DateTime date;
                            if (!string.IsNullOrEmpty(saleData.SoldDate) && DateTime.TryParse(saleData.SoldDate, out date))
                            {
                                if (date != default(DateTime))
                                {
                                    LogDescriptionHelper.AppendSeparated(sbChanges, "Дата договора: {0}", date.ToShortDateString());
                                }
                            }
                        }
                        else
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, "параметр «Объект продан» отключен");
                        }
                    }
                    else if (saleData.IsSold)
                    {
                        // The TryParse results are not checked. An empty or unparseable sum leaves
                        // 0 and an unparseable date leaves default(DateTime), so an "abc" sum
                        // compares as 0.
                        decimal oldSoldSum, saleSoldSum;
                        decimal.TryParse(oldSaleData.SoldSum, out oldSoldSum);
                        decimal.TryParse(saleData.SoldSum, out saleSoldSum);
                        if (oldSoldSum != saleSoldSum)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES_CURRENCY, "цена продажи", oldSoldSum, saleSoldSum);
                        }

                        string oldSoldDocNum = string.IsNullOrEmpty(oldSaleData.SoldDocNum) ? string.Empty : oldSaleData.SoldDocNum;
                        string saleSoldDocNum = string.IsNullOrEmpty(saleData.SoldDocNum) ? string.Empty : saleData.SoldDocNum;
                        if (oldSoldDocNum != saleSoldDocNum)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер договора о продаже", oldSoldDocNum, saleSoldDocNum);
                        }

                        DateTime oldSoldDate, saleSoldDate;
                        DateTime.TryParse(oldSaleData.SoldDate, out oldSoldDate);
                        DateTime.TryParse(saleData.SoldDate, out saleSoldDate);
                        // The default date maps to an empty string, so a date that did not parse
                        // on both sides is not reported as a change.
                        var tempOldSoldDate = oldSoldDate == default(DateTime) ? string.Empty : oldSoldDate.ToShortDateString();
                        var tempSaleSoldDate = saleSoldDate == default(DateTime) ? string.Empty : saleSoldDate.ToShortDateString();
                        if (tempOldSoldDate != tempSaleSoldDate)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата продажи", tempOldSoldDate, tempSaleSoldDate);
                        }
                    }
                }
                else if(saleData.IsSold)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Объект продан");
                    decimal sum;
                    if (!string.IsNullOrEmpty(saleData.SoldSum) && decimal.TryParse(saleData.SoldSum, out sum))
                    {
                        if (sum != decimal.Zero)
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, "Цена продажи: {0:#,#0.00} руб.", sum);
                        }
                    }
                    if (!string.IsNullOrEmpty(saleData.SoldDocNum))
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, "Номер договора: {0}", saleData.SoldDocNum);
                    }
                    DateTime date;
                    if (!string.IsNullOrEmpty(saleData.SoldDate) && DateTime.TryParse(saleData.SoldDate, out date))
                    {
                        if (date != default(DateTime))
                        {
                            LogDescriptionHelper.AppendSeparated(sbChanges, "Дата договора: {0}", date.ToShortDateString());
                        }
                    }
                }
            }

            if (sbChanges.Length > 0)
            {
                if (sbResult.Length > 0)
                {
                    return string.Format("{0}. Изменено: {1}", sbResult, sbChanges);
                }
                else
                {
                    return string.Format("Изменено: {0}", sbChanges);
                }
            }

            return string.Empty;
        }

        #endregion

        #region Должник. Счет должника

        /// <summary>
        /// Создание записи в логах о факте добавления нового счета
        /// </summary>
        /// <param name="newInfo">Данные нового счета</param>
        public static string GetNewOrDeleteLogDescriptionText(DeptorAccountRow newInfo)
        {
            // The text lists the filled fields of one account. The status is always written,
            // because GetStatus returns text for every row.
            StringBuilder sb = new StringBuilder();
            if (!newInfo.Isbank_fullnameNull() && !string.IsNullOrEmpty(newInfo.bank_fullname))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Наименование банка: {0}", newInfo.bank_fullname);
            }
            if (!newInfo.IsaccountNull() && !string.IsNullOrEmpty(newInfo.account))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Номер счёта: {0}", newInfo.account);
            }
            if (!newInfo.Isaccount_formNull() && !string.IsNullOrEmpty(newInfo.account_form))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Вид счёта: {0}", newInfo.account_form);
            }
            if (!newInfo.Isopen_dateNull() && newInfo.open_date != default(DateTime))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Дата открытия: {0}", newInfo.open_date.ToShortDateString());
            }
            LogDescriptionHelper.AppendSeparated(sb, "Статус счёта: {0}", GetStatus(newInfo));
            // Only the date matching the status is shown: the closing date for a closed account,
            // otherwise the blocking date for a blocked one. This mirrors the priority used in
            // GetStatus, and a default date is skipped.
            if (newInfo.is_close)
            {
                if (!newInfo.Isclose_dateNull() && newInfo.close_date != default(DateTime))
                {
                    LogDescriptionHelper.AppendSeparated(sb, "Дата закрытия: {0}", newInfo.close_date.ToShortDateString());
                }
            }
            else if (newInfo.is_blocked)
            {
                if (!newInfo.Isblocked_dateNull() && newInfo.blocked_date != default(DateTime))
                {
                    LogDescriptionHelper.AppendSeparated(sb, "Дата блокировки: {0}", newInfo.blocked_date.ToShortDateString());
                }
            }
            if (!newInfo.Isaccount_typeNull())
            {
                // The account type is passed through its string form so GetAccountType can parse
                // it into AccountTypeEnum.
                LogDescriptionHelper.AppendSeparated(sb, "Назначение счёта: {0}", GetAccountType(newInfo.account_type.ToString()));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Создание строки лога об изменении данных счета
        /// </summary>
        /// <param name="newInfo">измененные данные счета</param>
        /// <param name="oldInfo">старые данные счета</param>
        public static string GetEditLogDescriptionText(DeptorAccountRow newInfo, DeptorAccountRow oldInfo)
        {
            StringBuilder sbResult = new StringBuilder();//неизменное
            StringBuilder sbChanges = new StringBuilder();//изменное
            // Only the bank name and account number can appear as unchanged context. The form and
            // the opening date are reported only when they change.
            string oldBankFullname = oldInfo.Isbank_fullnameNull() ? string.Empty : oldInfo.bank_fullname;
            string bankFullname = newInfo.Isbank_fullnameNull() ? string.Empty : newInfo.bank_fullname;
            if (oldBankFullname != bankFullname)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "наименование банка", oldBankFullname, bankFullname);
            }
            else if(!string.IsNullOrEmpty(bankFullname))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Наименование банка: {0}", bankFullname);
            }
            string oldAccount = oldInfo.IsaccountNull() ? string.Empty : oldInfo.account;
            string account = newInfo.IsaccountNull() ? string.Empty : newInfo.account;
            if (oldAccount != account)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер счёта", oldAccount, account);
            }
            else if(!string.IsNullOrEmpty(account))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Номер счёта: {0}", account);
            }
            string oldAccountForm = oldInfo.Isaccount_formNull() ? string.Empty : oldInfo.account_form;
            string accountForm = newInfo.Isaccount_formNull() ? string.Empty : newInfo.account_form;
            if (oldAccountForm != accountForm)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "вид счёта", oldAccountForm, accountForm);
            }
            string oldOpenDate = oldInfo.Isopen_dateNull() ? string.Empty : oldInfo.open_date.ToShortDateString();
            string openDate = newInfo.Isopen_dateNull() ? string.Empty : newInfo.open_date.ToShortDateString();
            if (oldOpenDate != openDate)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата открытия", oldOpenDate, openDate);
            }
            // The status is compared by its text. When it changes, the date of the new state is
            // added as its own fragment, with close taking priority over blocked.
            string oldStatus = GetStatus(oldInfo);
            string status = GetStatus(newInfo);
            if (oldStatus != status)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "статус счёта", oldStatus, status);
                if (newInfo.is_close && !newInfo.Isclose_dateNull() && newInfo.close_date != default(DateTime))
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Дата закрытия: {0}", newInfo.close_date.ToShortDateString());
                }
                else if (newInfo.is_blocked && !newInfo.Isblocked_dateNull() && newInfo.blocked_date != default(DateTime))
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, "Дата блокировки: {0}", newInfo.blocked_date.ToShortDateString());
                }
            }
            else if (!string.IsNullOrEmpty(status))
            {
                if (newInfo.is_close)
                {
                    var oldCloseDate = oldInfo.Isclose_dateNull() ? string.Empty : oldInfo.close_date.ToShortDateString();
                    var closeDate = newInfo.Isclose_dateNull() ? string.Empty : newInfo.close_date.ToShortDateString();
                    if (oldCloseDate != closeDate)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата закрытия", oldCloseDate, closeDate);
                    }
                }
                else if (newInfo.is_blocked)
                {
                    var oldCloseDate = oldInfo.Isblocked_dateNull() ? string.Empty : oldInfo.blocked_date.ToShortDateString();
                    var closeDate = newInfo.Isblocked_dateNull() ? string.Empty : newInfo.blocked_date.ToShortDateString();
                    if (oldCloseDate != closeDate)
                    {
                        LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата блокировки", oldCloseDate, closeDate);
                    }
                }
            }
            // accountType holds the old row's text and newAccountType the new one's. A null type
            // becomes empty rather than the default label, so null versus an unparseable value is
            // reported as a change.
            var accountType = oldInfo.Isaccount_typeNull() ? string.Empty : GetAccountType(oldInfo.account_type.ToString());
            var newAccountType = newInfo.Isaccount_typeNull() ? string.Empty : GetAccountType(newInfo.account_type.ToString());
            if (accountType != newAccountType)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "назначение счёта", accountType, newAccountType);
            }
            if (sbChanges.Length > 0)
            {
                if (sbResult.Length > 0)
                {
                    return string.Format("{0}. Изменено: {1}", sbResult, sbChanges);
                }
                else
                {
                    return string.Format("Изменено: {0}", sbChanges);
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Получение статуса счета в текстовом формате
        /// </summary>
        /// <param name="account">Информация о счете</param>
        private static string GetStatus(DeptorAccountRow account)
        {
            // Closed takes priority over blocked: a row with both flags set reports "Закрыт", and
            // a row with neither reports "Открыт".
            if (account.is_close)
            {
                return "Закрыт";
            }
            else
            {
                if (account.is_blocked)
                {
                    return "Заблокирован";
                }
                else
                {
                    return "Открыт";
                }
            }
        }
        /// <summary>
        /// Получение назначения счета в текстовом формате
        /// </summary>
        /// <param name="accountPurpose">Назначение счета</param>
        private static string GetAccountType(string accountPurpose)
        {
            // The TryParse result is not checked, so text that fails to parse leaves the enum's
            // zero value. That value is then mapped by the switch like any other, and every value
            // not listed falls to "Без назначения".
            AccountTypeEnum type;
            Enum.TryParse(accountPurpose, out type);
            switch (type)
            {
                case AccountTypeEnum.Main:
                    return "Основной";
                case AccountTypeEnum.Earnest:
                    return "Задатки";
                case AccountTypeEnum.Pledge:
                    return "Залоговый";
                case AccountTypeEnum.RewardAU:
                    return "Вознаграждение АУ";
                case AccountTypeEnum.ClaimsRepayments:
                    return "УТК";
                case AccountTypeEnum.ConfiscatedBuilding:
                    return "Изъятое жильё";
                default:
                    return "Без назначения";
            }
        }

        #endregion

        #region Должник.Банковские карты

        /// <summary>
        /// Создание записи в логах о факте добавления информации о карте 
        /// </summary>
        /// <param name="newInfo">Данные о карте</param>
        public static string GetNewOrDeleteLogDescriptionText(DebtorBankCardRow newInfo)
        {
            // The text lists the filled card fields. The status is written whenever the status
            // column is not null, through GetCardStatus.
            StringBuilder sb = new StringBuilder();
            if (!newInfo.Isbank_nameNull() && !string.IsNullOrEmpty(newInfo.bank_name))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Наименование банка: {0}", newInfo.bank_name);
            }
            if (!newInfo.Isaccount_numNull() && !string.IsNullOrEmpty(newInfo.account_num))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Банковский счёт: {0}", newInfo.account_num);
            }
            if (!newInfo.Iscard_numNull() && !string.IsNullOrEmpty(newInfo.card_num))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Номер карты: {0}", newInfo.card_num);
            }
            if (!newInfo.Iscard_exp_dateNull() && !string.IsNullOrEmpty(newInfo.card_exp_date))
            {
                LogDescriptionHelper.AppendSeparated(sb, "Срок действия: {0}", newInfo.card_exp_date);
            }
            if (!newInfo.Iscard_statusNull())
            {
                LogDescriptionHelper.AppendSeparated(sb, "Состояние карты: {0}", GetCardStatus(newInfo.card_status.ToString()));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Создание записи в логах об изменении данных по банковской карте 
        /// </summary>
        public static string GetEditLogDescriptionText(DebtorBankCardRow newInfo, DebtorBankCardRow oldInfo)
        {
            StringBuilder sbResult = new StringBuilder();//неизменное
            StringBuilder sbChanges = new StringBuilder();//изменное

            // Only the bank name and card number can appear as unchanged context. The account
            // number and expiry date are reported only when they change.
            string oldBankName = oldInfo.Isbank_nameNull() ? string.Empty : oldInfo.bank_name;
            string bankName = newInfo.Isbank_nameNull() ? string.Empty : newInfo.bank_name;
            if (oldBankName != bankName)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "наименование банка", oldBankName, bankName);
            }
            else if(!string.IsNullOrEmpty(bankName))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Наименование банка: {0}", bankName);
            }
            string oldAccountNum = oldInfo.Isaccount_numNull() ? string.Empty : oldInfo.account_num;
            string accountNum = newInfo.Isaccount_numNull() ? string.Empty : newInfo.account_num;
            if (oldAccountNum != accountNum)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "банковский счёт", oldAccountNum, accountNum);
            }
            string oldCardNum = oldInfo.Iscard_numNull() ? string.Empty : oldInfo.card_num;
            string cardNum = newInfo.Iscard_numNull() ? string.Empty : newInfo.card_num;
            if (oldCardNum != cardNum)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер карты", oldCardNum, cardNum);
            }
            else if(!string.IsNullOrEmpty(cardNum))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Номер карты: {0}", cardNum);
            }
            string oldCardExpDate = oldInfo.Iscard_exp_dateNull() ? string.Empty : oldInfo.card_exp_date;
            string cardExpDate = newInfo.Iscard_exp_dateNull() ? string.Empty : newInfo.card_exp_date;
            if (oldCardExpDate != cardExpDate)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "срок действия", oldCardExpDate, cardExpDate);
            }
            // The status is compared after mapping to text, with null as empty. Two raw values
            // that map to the same label are not reported.
            string oldCardStatus = oldInfo.Iscard_statusNull() ? string.Empty : GetCardStatus(oldInfo.card_status.ToString());
            string cardStatus = newInfo.Iscard_statusNull() ? string.Empty : GetCardStatus(newInfo.card_status.ToString());
            if (oldCardStatus != cardStatus)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "состояние карты", oldCardStatus, cardStatus);
            }

            if (sbChanges.Length > 0)
            {
                if (sbResult.Length > 0)
                {
                    return string.Format("{0}. Изменено: {1}", sbResult, sbChanges);

                }
                else
                {
                    return string.Format("Изменено: {0}", sbChanges);
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Получение статуса состояния карты
        /// </summary>
        /// <param name="cardStatus">статус карты</param>
        private static string GetCardStatus(string cardStatus)
        {
            // The TryParse result is not checked. Anything other than Close or Blocked, including
            // the zero value left by a failed parse, reads as active unless that zero value is
            // Close or Blocked.
            CardStatus status;
            Enum.TryParse(cardStatus, out status);
            switch (status)
            {
                case CardStatus.Close:
                    return "Закрыта";
                case CardStatus.Blocked:
                    return "Заблокирована";
                default:
                    return "Активна";
            }
        }

        #endregion

        #region Должник.Мероприятие процедуры

        /// <summary>
        /// Создание записи в логах об факте добавления/удаления документа мероприятия процедуры
        /// </summary>
        /// <param name="actionDocumentRow">Запись из таблицы Action_document</param>
        public static string GetNewOrDeleteLogDescriptionText(ActionDocumentRow actionDocumentRow)
        {
            StringBuilder sbTextRow = new StringBuilder();

            // The action and the document are each loaded by id, and FirstOrDefault yields null
            // when no row comes back. A missing or unnamed record simply adds no fragment.
            ActionRow actionRow = ActionBO.GetById(actionDocumentRow.action_id).Action.FirstOrDefault();
            if (actionRow != null && !actionRow.IsnameNull() && !string.IsNullOrEmpty(actionRow.name))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Название мероприятия: {0}", actionRow.name);
            }

            DocumentRow documentRow = DocumentBO.GetById(actionDocumentRow.document_id).Document.FirstOrDefault();
            if (documentRow != null && !documentRow.IsnameNull() && !string.IsNullOrEmpty(documentRow.name))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Наименование сопроводительного документа: {0}", documentRow.name);
            }

            return sbTextRow.ToString();
        }

        /// <summary>
        /// Создание записи в логах об факте добавления/удаления шаблона
        /// </summary>
        /// <param name="documentRow">Данные добавленного/удаленного шаблона</param>
        public static string GetNewOrDeleteLogDescriptionText(DocumentRow documentRow)
        {
            StringBuilder sbTextRow = new StringBuilder();

            // The template name, elems (labelled as the category) and description are each printed
            // only when non-empty.
            if (!documentRow.IsnameNull() && !string.IsNullOrEmpty(documentRow.name))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Шаблон: {0}", documentRow.name);
            }
            if (!documentRow.IselemsNull() && !string.IsNullOrEmpty(documentRow.elems))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Категория: {0}", documentRow.elems);
            }
            if (!documentRow.IsdescriptionNull() && !string.IsNullOrEmpty(documentRow.description))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Описание: {0}", documentRow.description);
            }

            return sbTextRow.ToString();
        }

        #endregion

        #region Мероприятие процедуры.Общие сведения

        /// <summary>
        /// Создание записи в логах об факте добавления
        /// </summary>
        /// <param name="newInfo">Данные добавленного мероприятия</param>
        public static string GetNewOrDeleteLogDescriptionText(ManagerProcedureRow newInfo)
        {
            StringBuilder sbTextRow = new StringBuilder();

            // The newspaper and publication numbers are printed only when non-empty. The
            // publication date is printed when it is neither null nor default.
            if (!newInfo.Isnewspaper_noNull() && !string.IsNullOrEmpty(newInfo.newspaper_no))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Номер газеты: {0}", newInfo.newspaper_no);
            }
            if (!newInfo.Isposter_noNull() && !string.IsNullOrEmpty(newInfo.poster_no))
            {
                LogDescriptionHelper.AppendSeparated(sbTextRow, "Номер публикации: {0}", newInfo.poster_no);
            }
            if (!newInfo.Ispublication_dateNull())
            {
                if (newInfo.publication_date != default(DateTime))
                {
                    // The date is passed without ToShortDateString, so it uses DateTime's default
                    // string form under the current culture.
                    LogDescriptionHelper.AppendSeparated(sbTextRow, "Дата публикации: {0}", newInfo.publication_date);
                }
            }
            if (!newInfo.Iscontact_idNull())
            {
                // The contact is loaded only for a non-empty id, and its short name is printed
                // when present.
                if (newInfo.contact_id != default(Guid))
                {
                    ContactRow claim = ContactBO.GetById(newInfo.contact_id).Contact[0];
                    if (claim != null && !claim.IsshortnameNull() && !string.IsNullOrEmpty(claim.shortname))
                    {
                        LogDescriptionHelper.AppendSeparated(sbTextRow, "Наименование контрагента: {0}", claim.shortname);
                    }
                }
            }

            return sbTextRow.ToString();
        }

        /// <summary>
        /// Формирование записи в журнале действий - факт внесения изменений в сведения
        /// </summary>
        /// <param name="newData">Новые значения</param>
        /// <param name="oldData">Текущие данные</param>
        public static string GetEditLogDescriptionText(ManagerProcedureRow newData, ManagerProcedureRow oldData)
        {
            // Only the newspaper number can appear as unchanged context. The publication number
            // and date are reported only when they change, and dates are compared at short-date
            // precision.
            StringBuilder sbResult = new StringBuilder();//неизменное
            StringBuilder sbChanges = new StringBuilder();//изменное
            string oldNewspaperNo = oldData.Isnewspaper_noNull() ? string.Empty : oldData.newspaper_no;
            string newspaperNo = newData.Isnewspaper_noNull() ? string.Empty : newData.newspaper_no;
            if (oldNewspaperNo != newspaperNo)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер газеты", oldNewspaperNo, newspaperNo);
            }
            else if(!string.IsNullOrEmpty(newspaperNo))
            {
                LogDescriptionHelper.AppendSeparated(sbResult, "Номер газеты: {0}", newspaperNo);
            }
            string oldPosterNo = oldData.Isposter_noNull() ? string.Empty : oldData.poster_no;
            string posterNo = newData.Isposter_noNull() ? string.Empty : newData.poster_no;
            if (oldPosterNo != posterNo)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "номер публикации", oldPosterNo, posterNo);
            }
            var oldPublicationDate = (oldData.Ispublication_dateNull() ? string.Empty : oldData.publication_date.ToShortDateString());
            var publicationDate = (newData.Ispublication_dateNull() ? string.Empty : newData.publication_date.ToShortDateString());
            if (oldPublicationDate != publicationDate)
            {
                LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "дата публикации", oldPublicationDate, publicationDate);
            }

            // Null contact ids count as Guid.Empty. Contacts are looked up when the ids differ or
            // when a contact is set, and the comparison below is done on the formatted contact
            // text.
            Guid oldNewspaperContactId = oldData.Isnewspaper_contact_idNull() ? Guid.Empty : oldData.newspaper_contact_id;
            Guid newspaperContactId = newData.Isnewspaper_contact_idNull() ? Guid.Empty : newData.newspaper_contact_id;
            if (oldNewspaperContactId != newspaperContactId
                || newspaperContactId != Guid.Empty)
            {
                string oldDisplayTextRow = string.Empty;
                string displayTextRow = string.Empty;

                // FirstOrDefault gives null when no contact row comes back, which leaves that
                // side's text empty.
                ContactRow claimOld = ContactBO.GetById(oldNewspaperContactId).Contact.FirstOrDefault();
                if (claimOld != null)
                {
                    oldDisplayTextRow = string.Format("наименование контрагента: {0}", claimOld.IsshortnameNull() ? string.Empty : claimOld.shortname);
                }
                ContactRow claim = ContactBO.GetById(newspaperContactId).Contact.FirstOrDefault();
                if (claim != null)
                {
                    displayTextRow = string.Format("наименование контрагента: {0}", claim.IsshortnameNull() ? string.Empty : claim.shortname);
                }

                // Only a difference in the rendered text is reported, so two contact ids with the
                // same short name count as unchanged.
                if (oldDisplayTextRow != displayTextRow)
                {
                    LogDescriptionHelper.AppendSeparated(sbChanges, FORMAT_CHANGES, "наименование контрагента", oldDisplayTextRow, displayTextRow);
                }
            }

            // Same assembly as the other edit methods: context plus changes, changes alone, or an
            // empty string when nothing differs.
            if (sbChanges.Length > 0)
            {
                if (sbResult.Length > 0)
                {
                    return string.Format("{0}. Изменено: {1}", sbResult, sbChanges);
                }
                else
                {
                    return string.Format("Изменено: {0}", sbChanges);
                }
            }
            return string.Empty;
        }

        #endregion
    }
}
