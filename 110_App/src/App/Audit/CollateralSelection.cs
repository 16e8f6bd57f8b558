/*
 * Static helpers that turn a debtor's property rows into CollateralItem objects, let the user pick
 * among them in the modal selection dialog, and write the choice back as pledge links.
 * LoadCollateralItems converts each row through ToCollateralItem, which picks one of two private
 * describers to build the display text. The IsSelected and InDatabase flags on each item are the
 * state shared by the methods. SavePledges decides what to insert or delete by comparing
 * IsSelected with InDatabase, so InDatabase must reflect storage first, which SyncInDatabaseFlags
 * provides. SavePledges then updates both flags itself, and HasPendingChanges compares selections
 * against an earlier list by ItemId.
 */
#region System
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;
#endregion

#region GALRIRIX
using App.CreditorDemands;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Domain.ItemInfo;
#endregion


namespace App.Audit
{
    /// <summary>
    /// Класс методов формы выбора имущества
    /// </summary>
    public class CollateralSelection
    {
        /// <summary>
        /// Вызов формы выбора имущества должника
        /// </summary>
        /// <param name="selItems">Элементы для определения выбранных записей на форме</param>
        /// <param name="owner">Родительское окно</param>
        /// <returns>Коллекция элементов</returns>
        public static IEnumerable<CollateralItem> ShowSelectionDialog(IEnumerable<CollateralItem> selItems, IWin32Window owner = null)
        {
            // The dialog receives the items with the selected ones ordered first, and they are
            // read back only when the user confirms.
            using (CollateralSelectionDialog dialog = new CollateralSelectionDialog(selItems))
            {
                dialog.ShowDialog(owner);
                // Any result other than OK yields null rather than an empty list, so callers must
                // check for null before enumerating.
                if (dialog.DialogResult == DialogResult.OK)
                    return dialog.GetSelectedItems();
                return null;
            }
        }
        /// <summary>
        /// Получение данных
        /// </summary>
        /// <param name="debtorId">ID должника</param>
        /// <returns>Коллекция элементов</returns>
        public static IEnumerable<CollateralItem> LoadCollateralItems(Guid debtorId)
        {
            // Each row of the repository's A collection becomes one item; IsSelected and
            // InDatabase stay false until SyncInDatabaseFlags or a selection sets them.
            List<CollateralItem> items = new List<CollateralItem>();
            foreach (DebtAccount.ItemListRow row in DataAccess.RecordRepository2.LoadSummaryRows(debtorId).A)
                items.Add(ToCollateralItem(row));
            return items;
        }

        /// <summary>
        /// Отметить элементы, которые уже сохранены в базе
        /// </summary>
        /// <param name="source">Коллекция выбранных элементов</param>
        /// <param name="debtorId">ID должника</param>
        public static void SyncInDatabaseFlags(IEnumerable<CollateralItem> source, Guid debtorId)
        {
            // An empty source skips the repository load entirely.
            if (source.Any())
            {
                Accounting.PledgeInfo pledges = Accounting.RecordRepository2.LoadDataSet(debtorId);
                // When the loaded data has no entries, the loop is skipped and each item keeps
                // whatever InDatabase value it already had; otherwise each flag is overwritten.
                if (pledges.A.Any())
                {
                    foreach (CollateralItem item in source)
                    {
                        // An item counts as stored when some entry's A equals its ItemId; for
                        // example, items with ids X and Y checked against entries holding only X
                        // end with InDatabase true and false respectively.
                        Accounting.PledgeInfo.PledgeEntry entry = pledges.A.FirstOrDefault(x => x.A == item.ItemId);
                        item.InDatabase = entry != null;
                    }
                }
            }
        }

        /// <summary>
        /// Конвертер из строки имущества должника в элемент выбора
        /// </summary>
        /// <param name="row">Конвертируемое значение</param>
        /// <returns>Конвертированное значение</returns>
        public static CollateralItem ToCollateralItem(DebtAccount.ItemListRow row)
        {
            // ItemId comes from the row's A and ItemName from C; the U flag chooses the describer,
            // DescribePersonalProperty when true and DescribeOtherProperty otherwise. IsSelected
            // and InDatabase are left false.
            return new CollateralItem()
            {
                ItemId = row.A,
                ItemInfo = row.U ? DescribePersonalProperty(row) : DescribeOtherProperty(row),
                ItemName = row.C,
            };
        }
        /// <summary>
        /// Функция возвращает универсальную информацию об имуществе
        /// </summary>
        /// <param name="source">Коллекция выбранных элементов</param>
        /// <returns>Текст, или пустое значения</returns>
        public static string BuildItemsSummary(IEnumerable<CollateralItem> source)
        {
            // An empty source, or one with nothing selected, falls through to the Bgr text.
            if (source.Any())
            {
                if (source.Any(x => x.IsSelected))
                {
                    int count = source.Count(x => x.IsSelected);
                    // A single selected item is shown by its own name; if that name is null or
                    // empty, the code falls through to the counted format with count 1.
                    if (count == 1)
                    {
                        CollateralItem item = source.FirstOrDefault(x => x.IsSelected);
                        if (!string.IsNullOrEmpty(item?.ItemName))
                            return item.ItemName;
                    }
                    // The count sits between two plural-form choices driven by the same count; the
                    // first choice passes cFK for both the second and third forms, so those two
                    // cases produce the same word.
                    return string.Format(StringTable.CachedString710(), PluralForm.ChooseForm(count, StringTable.cFj(), StringTable.cFK(), StringTable.cFK()), count, PluralForm.ChooseForm(count, StringTable.CachedString984(), StringTable.CachedString985(), StringTable.CachedString986()));
                }
            }
            return StringTable.Bgr();
        }
        /// <summary>
        /// Проверка наличия указанного объекта в выбранных объектах
        /// </summary>
        /// <param name="source">Коллекция выбранных объектов</param>
        /// <param name="itemId">ID объекта</param>
        /// <returns>Признак наличия</returns>
        public static bool ContainsItem(IEnumerable<CollateralItem> source, Guid itemId)
        {
            // Only selected items are searched, so an item present in the source but unselected
            // gives false.
            IEnumerable<CollateralItem> selected = source.Where(x => x.IsSelected);
            if (!selected.Any())
                return false;
            return selected.FirstOrDefault(x => x.ItemId == itemId) != null;
        }

        /// <summary>
        /// Сохранение выбранной информации об имуществе
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="isMarryProperty">true - выбранное имущество является совместным имущество</param>
        /// <param name="source">Список информации о имуществе</param>
        /// <param name="transaction">Транзакция</param>
        public static void SavePledges(Guid debtorId, bool isMarryProperty, IEnumerable<CollateralItem> source, IDbTransaction transaction = null)
        {
            // With isMarryProperty set, each item is reconciled on its own; otherwise the whole
            // stored set for the debtor is handled at once below.
            if (isMarryProperty)
            {
                // Only items whose IsSelected differs from InDatabase need a write; items where
                // both agree are left alone, so a repeated call right after a save makes no
                // repository calls.
                if (source.Any(x => !(x.IsSelected == x.InDatabase)))
                {
                    foreach (CollateralItem item in source.Where(x => !(x.IsSelected == x.InDatabase)))
                    {
                        if (item.IsSelected)
                        {
                            // Selected but not yet stored: a link is inserted for the debtor and
                            // item, then the flag is set so the item matches storage.
                            Accounting.RecordRepository2.Insert(debtorId, item.ItemId, transaction);
                            item.InDatabase = true;
                        }
                        else
                        {
                            // Stored but deselected: only this item's link is removed. Every write
                            // passes the same transaction, so the caller can group them.
                            Accounting.RecordRepository2.DeleteLink(debtorId, item.ItemId, transaction);
                            item.InDatabase = false;
                        }
                    }
                }
            }
            else
            {
                // The bulk delete runs only if some item is marked as stored; all selections and
                // InDatabase flags are then cleared.
                if (source.Any(x => x.InDatabase))
                    Accounting.RecordRepository2.DeleteByKey(debtorId, transaction);
                foreach (CollateralItem item in source)
                {
                    item.IsSelected = false;
                    item.InDatabase = false;
                }
            }
        }

        /// <summary>
        /// Проверка наличия изменений
        /// </summary>
        /// <param name="source">Список информации о имуществе (найденная в форме)</param>
        /// <param name="originalSource">Список информации о имуществе присутствующих изначально</param>
        /// <returns>true - есть изменения</returns>
        public static bool HasPendingChanges(IEnumerable<CollateralItem> source, IEnumerable<CollateralItem> originalSource)
        {
            // Only items of source are visited; entries that exist solely in originalSource do not
            // affect the result.
            foreach (CollateralItem item in source)
            {
                // Matching is by ItemId with a linear search per item, so the cost grows with the
                // product of both list sizes.
                CollateralItem original = originalSource.FirstOrDefault(x => x.ItemId == item.ItemId);
                if (original == null)
                    return true;
                // For example, an item with IsSelected true whose original has false returns true
                // at once; the loop stops at the first difference found.
                if (item.IsSelected != original.IsSelected)
                    return true;
            }
            return false;
        }

        #region Private 

        /// <summary>
        /// Функция возвращает информацию по недвижимому/движимому имуществу
        /// </summary>
        /// <param name="source">Имущество должника</param>
        /// <returns>Текст, или пустое значения</returns>
        private static string DescribePersonalProperty(DebtAccount.ItemListRow source)
        {
            // The row's B picks the asset kind, and for most kinds T is deserialized as JSON into
            // the matching item type before its fields are formatted.
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            RecordHelper.AssetKind kind = RecordHelper.FindAssetKind(source.B);
            switch (kind)
            {
                case RecordHelper.AssetKind.ImmovableProperty:
                    // Immovable property: the name is written first, followed through the BIU
                    // format by a details string built from address, category, cadastral number,
                    // area and ownership amount.
                    ImmovableItem immovable = JsonConvert.DeserializeObject<ImmovableItem>(source.T);
                    text.Append(immovable.Name);
                    // Each part is added only when non-empty, and the LocalText487 separator goes
                    // in only if details already has text, so no leading separator appears.
                    // Example: empty address with category and area set gives cFk(category) +
                    // separator + cFl(area).
                    string details = string.Empty;
                    if (!string.IsNullOrEmpty(immovable.Address?.FullAddress))
                        details += string.Format(StringTable.bBx(), immovable.Address.FullAddress);
                    if (!string.IsNullOrEmpty(immovable.Category))
                    {
                        if (!string.IsNullOrEmpty(details))
                            details += StringTable.LocalText487();
                        details += string.Format(StringTable.cFk(), immovable.Category);
                    }
                    if (!string.IsNullOrEmpty(immovable.CadastralNumber))
                    {
                        if (!string.IsNullOrEmpty(details))
                            details += StringTable.LocalText487();
                        details += string.Format(StringTable.cFL(), immovable.CadastralNumber);
                    }
                    if (!string.IsNullOrEmpty(immovable.Area))
                    {
                        if (!string.IsNullOrEmpty(details))
                            details += StringTable.LocalText487();
                        details += string.Format(StringTable.cFl(), immovable.Area);
                    }
                    // The ownership amount is shown only when OwnershipType equals aGo(); other
                    // ownership types omit it even when an amount is set.
                    if (immovable.OwnershipType == StringTable.aGo())
                    {
                        if (!string.IsNullOrEmpty(immovable.OwnershipAmount))
                        {
                            if (!string.IsNullOrEmpty(details))
                                details += StringTable.LocalText487();
                            details += string.Format(StringTable.cFM(), immovable.OwnershipAmount);
                        }
                    }
                    // With no detail parts, only the name is output, without the BIU wrapper.
                    if (!string.IsNullOrEmpty(details))
                        text.AppendFormat(StringTable.BIU(), details);
                    break;
                case RecordHelper.AssetKind.MovableProperty:
                    MovableItem movable = JsonConvert.DeserializeObject<MovableItem>(source.T);
                    text.Append(movable.Name);
                    string movableDetails = string.Empty;
                    // Item types are matched with string equality in case guards, because the
                    // StringTable values are method results and cannot be constant case labels.
                    string itemType = movable.ItemType;
                    switch (itemType)
                    {
                        // These four item types get brand, model, year, registration number and
                        // colour, in that order, each joined by the separator only after an
                        // earlier part.
                        case var @case when @case == StringTable.LocalText511():
                        case var case1 when case1 == StringTable.aGo():
                        case var case2 when case2 == StringTable.Bpa():
                        case var case3 when case3 == StringTable.ra():
                            if (!string.IsNullOrEmpty(movable.VehicleBrand))
                                movableDetails += movable.VehicleBrand;
                            if (!string.IsNullOrEmpty(movable.VehicleModel))
                            {
                                if (!string.IsNullOrEmpty(movableDetails))
                                    movableDetails += StringTable.LocalText487();
                                movableDetails += movable.VehicleModel;
                            }
                            if (!string.IsNullOrEmpty(movable.MadeYear))
                            {
                                if (!string.IsNullOrEmpty(movableDetails))
                                    movableDetails += StringTable.LocalText487();
                                movableDetails += string.Format(StringTable.cFm(), movable.MadeYear);
                            }
                            if (!string.IsNullOrEmpty(movable.GosRegNumber))
                            {
                                if (!string.IsNullOrEmpty(movableDetails))
                                    movableDetails += StringTable.LocalText487();
                                movableDetails += string.Format(StringTable.cFN(), movable.GosRegNumber);
                            }
                            if (!string.IsNullOrEmpty(movable.Color))
                            {
                                if (!string.IsNullOrEmpty(movableDetails))
                                    movableDetails += StringTable.LocalText487();
                                movableDetails += string.Format(StringTable.cFn(), movable.Color);
                            }
                            break;
                        // These three types get only brand, model and year; a type matched by
                        // neither group adds no type-specific details, leaving just the ownership
                        // amount, if any.
                        case var case4 when case4 == StringTable.rA():
                        case var case5 when case5 == StringTable.awK():
                        case var case6 when case6 == StringTable.Bpn():
                            if (!string.IsNullOrEmpty(movable.VehicleBrand))
                                movableDetails += movable.VehicleBrand;
                            if (!string.IsNullOrEmpty(movable.VehicleModel))
                            {
                                if (!string.IsNullOrEmpty(movableDetails))
                                    movableDetails += StringTable.LocalText487();
                                movableDetails += movable.VehicleModel;
                            }
                            if (!string.IsNullOrEmpty(movable.MadeYear))
                            {
                                if (!string.IsNullOrEmpty(movableDetails))
                                    movableDetails += StringTable.LocalText487();
                                movableDetails += string.Format(StringTable.cFm(), movable.MadeYear);
                            }
                            break;
                    }
                    // Same ownership rule as for immovable property, appended after the type
                    // details.
                    if (movable.OwnershipType == StringTable.aGo())
                    {
                        if (!string.IsNullOrEmpty(movable.OwnershipAmount))
                        {
                            if (!string.IsNullOrEmpty(movableDetails))
                                movableDetails += StringTable.LocalText487();
                            movableDetails += string.Format(StringTable.cFM(), movable.OwnershipAmount);
                        }
                    }
                    if (!string.IsNullOrEmpty(movableDetails))
                        text.AppendFormat(StringTable.BIU(), movableDetails);
                    break;
                case RecordHelper.AssetKind.ValuableProperty:
                    // Valuable and intellectual property do not read T; the row's C text is used
                    // as is.
                    text.Append(source.C);
                    break;
                case RecordHelper.AssetKind.Shares:
                    SharesItem shares = JsonConvert.DeserializeObject<SharesItem>(source.T);
                    // itemType is the variable declared in the movable section; the switch body
                    // forms one scope, and the variable is assigned here before use.
                    itemType = shares.FormIncorporation;
                    switch (itemType)
                    {
                        // Each incorporation group writes its own prefix, then ShortName when
                        // present or else Name, then a proportion in its own format; the Bpn group
                        // adds no proportion and the default adds no prefix.
                        case var case7 when case7 == StringTable.LocalText511():
                        case var case8 when case8 == StringTable.aGo():
                            text.Append(StringTable.cFO());
                            if (string.IsNullOrEmpty(shares.ShortName))
                                text.Append(shares.Name);
                            else
                                text.Append(shares.ShortName);
                            // This group shows ProportionStock, while the next two groups show
                            // ProportionPortion with their own format strings.
                            if (!string.IsNullOrEmpty(shares.ProportionStock))
                                text.AppendFormat(StringTable.cFo(), shares.ProportionStock);
                            break;
                        case var case9 when case9 == StringTable.Bpa():
                            text.Append(StringTable.cFP());
                            if (string.IsNullOrEmpty(shares.ShortName))
                                text.Append(shares.Name);
                            else
                                text.Append(shares.ShortName);
                            if (!string.IsNullOrEmpty(shares.ProportionPortion))
                                text.AppendFormat(StringTable.cFp(), shares.ProportionPortion);
                            break;
                        case var case10 when case10 == StringTable.ra():
                        case var case11 when case11 == StringTable.rA():
                        case var case12 when case12 == StringTable.aGM():
                            text.Append(StringTable.cFQ());
                            if (string.IsNullOrEmpty(shares.ShortName))
                                text.Append(shares.Name);
                            else
                                text.Append(shares.ShortName);
                            if (!string.IsNullOrEmpty(shares.ProportionPortion))
                                text.AppendFormat(StringTable.cFq(), shares.ProportionPortion);
                            break;
                        case var case13 when case13 == StringTable.Bpn():
                            text.Append(StringTable.cFR());
                            if (string.IsNullOrEmpty(shares.ShortName))
                                text.Append(shares.Name);
                            else
                                text.Append(shares.ShortName);
                            break;
                        default:
                            if (string.IsNullOrEmpty(shares.ShortName))
                                text.Append(shares.Name);
                            else
                                text.Append(shares.ShortName);
                            break;
                    }
                    break;
                case RecordHelper.AssetKind.OtherSecurities:
                    OtherSecuritiesItem securities = JsonConvert.DeserializeObject<OtherSecuritiesItem>(source.T);
                    // Name is lowercased before comparing with cFr() and cFS(); a null Name would
                    // make ToLower throw.
                    switch (securities.Name.ToLower())
                    {
                        case var case15 when case15 == StringTable.cFr():
                            text.AppendFormat(StringTable.cFs(), securities.PersonReleasedSecurity);
                            if (!string.IsNullOrEmpty(securities.Total))
                                text.AppendFormat(StringTable.cFo(), securities.Total);
                            if (!string.IsNullOrEmpty(securities.Nominal))
                                text.AppendFormat(StringTable.cFT(), securities.Nominal);
                            break;
                        case var case16 when case16 == StringTable.cFS():
                            text.AppendFormat(StringTable.cFt(), securities.PersonReleasedSecurity);
                            if (!string.IsNullOrEmpty(securities.Nominal))
                                text.AppendFormat(StringTable.cFU(), securities.Nominal);
                            break;
                        // Unmatched names are written verbatim, followed by PersonReleasedSecurity
                        // through the Rw format.
                        default:
                            text.Append(securities.Name);
                            text.AppendFormat(StringTable.Rw(), securities.PersonReleasedSecurity);
                            break;
                    }
                    break;
                case RecordHelper.AssetKind.Receivables:
                    DebtorsDebtItem debt = JsonConvert.DeserializeObject<DebtorsDebtItem>(source.T);
                    // hasPrice records whether a price part was written, so the Pf joiner appears
                    // only between price and name and never before a lone name.
                    bool hasPrice = false;
                    text.Append(StringTable.atJ());
                    if (!string.IsNullOrEmpty(debt.Price))
                    {
                        text.AppendFormat(StringTable.cFu(), debt.Price);
                        hasPrice = true;
                    }
                    if (!string.IsNullOrEmpty(debt.Name))
                    {
                        if (hasPrice)
                            text.Append(StringTable.Pf());
                        text.AppendFormat(StringTable.cFV(), debt.Name);
                    }
                    break;
                case RecordHelper.AssetKind.IntellectualProperty:
                    text.Append(source.C);
                    break;
                default:
                    // Any other kind, including values not listed above, is read as a CustomItem:
                    // its name plus the quantity when present.
                    CustomItem custom = JsonConvert.DeserializeObject<CustomItem>(source.T);
                    text.Append(custom.Name);
                    if (!string.IsNullOrEmpty(custom.Quantity))
                        text.AppendFormat(StringTable.cFv(), custom.Quantity);
                    break;
            }

            return text.ToString();
        }

        /// <summary>
        /// Функция возвращает информацию по другому имуществу
        /// </summary>
        /// <param name="source">Имущество должника</param>
        /// <returns>Текст, или пустое значения</returns>
        private static string DescribeOtherProperty(DebtAccount.ItemListRow source)
        {
            // The output starts from the row's C text; the asset group derived from B decides
            // which extra details follow in the BIU wrapper, and groups not listed get C alone.
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            text.Append(source.C);

            RecordHelper.AssetGroup group = RecordHelper.FindAssetGroup(source.B);
            switch (group)
            {
                case RecordHelper.AssetGroup.Transport:
                case RecordHelper.AssetGroup.Equipment:
                case RecordHelper.AssetGroup.Others:
                case RecordHelper.AssetGroup.Resources:
                case RecordHelper.AssetGroup.IncompleteProduction:
                case RecordHelper.AssetGroup.FixedAssets:
                case RecordHelper.AssetGroup.FloatingOthers:
                case RecordHelper.AssetGroup.FinishedProducts:
                    string details = string.Empty;
                    // D is included only when ah() returns false and d only when ai() returns
                    // false; the separator joins them only when both appear.
                    if (!source.ah())
                        details = string.Format(StringTable.cFm(), source.D);
                    if (!source.ai())
                    {
                        if (!string.IsNullOrEmpty(details))
                            details += StringTable.LocalText487();
                        details += string.Format(StringTable.cFW(), source.d);
                    }
                    if (!string.IsNullOrEmpty(details))
                        text.AppendFormat(StringTable.BIU(), details);
                    break;
                case RecordHelper.AssetGroup.Buildings:
                case RecordHelper.AssetGroup.Constructions:
                case RecordHelper.AssetGroup.LandPlot:
                case RecordHelper.AssetGroup.InsulatedSpace:
                    string realEstateDetails = string.Empty;
                    // Real-estate details are read only when Bn() returns false and T is
                    // non-empty, so an empty T is never deserialized here.
                    if (!source.Bn())
                    {
                        if (!string.IsNullOrEmpty(source.T))
                        {
                            RealEstateInfo realEstate = JsonConvert.DeserializeObject<RealEstateInfo>(source.T);
                            if (!string.IsNullOrEmpty(realEstate.Address))
                                realEstateDetails += string.Format(StringTable.cFw(), realEstate.Address);
                            // A SquareObject of zero is skipped as if absent.
                            if (realEstate.SquareObject != 0)
                            {
                                if (!string.IsNullOrEmpty(realEstateDetails))
                                    realEstateDetails += StringTable.LocalText487();
                                realEstateDetails += string.Format(StringTable.cFX(), realEstate.SquareObject);
                            }
                        }
                    }
                    if (!string.IsNullOrEmpty(realEstateDetails))
                        text.AppendFormat(StringTable.BIU(), realEstateDetails);
                    break;
            }

            return text.ToString();
        }
        #endregion
    }
}
