/*
 * Builds readable audit text for several kinds of data rows: property items, debts, case entries,
 * bank-card participant rows, contract links, documents and procedure rows. Each row type has a
 * Describe method that lists the row's filled fields as labeled fragments. Most types also have a
 * Describe...Changes method that compares a new row with its old copy field by field. These change
 * methods fill one builder with identifying fields that stayed the same and another with from-to
 * fragments for differences, and return an empty string when no compared field differs. All
 * wording comes from StringTable, fragments are added through
 * LogTextExtensions.AppendWithSeparator, and some methods read extra rows from repositories or
 * parse JSON stored in row columns.
 */
using System;
using System.Linq;
using Accounting;
using App.Core2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.Audit
{
    /// <summary>
    /// Класс по сравнению объектов
    /// </summary>
    public class ChangeDescriber
    {
        /// <summary>
        /// Значение с...на...
        /// </summary>
        public const string ChangedFromToFormat = "{0} с \"{1}\" на \"{2}\"";
        /// <summary>
        /// Composite format with four placeholders: {0} is the field label, {1} the old value, {2}
        /// the new value, and {3} a suffix such as a unit that is appended after both the old and
        /// the new value.
        /// </summary>
        public const string ChangedFromToSuffixFormat = "{0} с \"{1}{3}\" на \"{2}{3}\"";
        /// <summary>
        /// Значение с...чего на..чего
        /// </summary>
        public const string ChangedFromToTwoSuffixFormat = "{0} с \"{1}{2}\" на \"{3}{4}\"";
        /// <summary>
        /// Значение с...руб на...руб
        /// </summary>		
        public const string ChangedMoneyFormat = "{0} с \"{1:#,#0.00} руб.\" на \"{2:#,#0.00} руб.\"";

        /// <summary>
        /// Возвращает строку описания о долге(зарегистрирующем объекте)
        /// </summary>        
        public static string DescribeItem(DebtAccount.ItemListRow row)
        {
            // The kind is resolved in two steps. First KindId is matched directly to an asset
            // group. If that gives the enum's default value, the rows owned by KindId are loaded
            // and the first category supplies both the group and the display name.
            RecordHelper.AssetGroup group = RecordHelper.FindAssetGroup(row.KindId);
            string kindName = string.Empty;
            ItemGroup categories;
            if (group == default(RecordHelper.AssetGroup))
            {
                // Reached only when KindId is not itself a known group. If the loaded set has no
                // AssetCategory rows, the group stays at its default value and kindName stays
                // empty.
                categories = BalanceRepository.LoadByOwner(row.KindId);
                if (categories.AssetCategory.Any())
                {
                    // Only the first category row is used, whatever its position means to the
                    // repository. Its own KindId is mapped to a group, which decides the cash/tax
                    // and real-estate branches below.
                    group = RecordHelper.FindAssetGroup(categories.AssetCategory[0].KindId);
                    kindName = categories.AssetCategory[0].Name;
                }
            }
            // A category name found above wins over the enum title. For example, if KindId maps
            // straight to a group, kindName is that group's EnumTitles title; if it maps through a
            // category, kindName is the category's Name.
            if (string.IsNullOrEmpty(kindName))
                kindName = EnumTitles.GetTitle(group);

            System.Text.StringBuilder text = new System.Text.StringBuilder();

            string unit;
            // Cash and value-added-tax items get a short description: name, then amount with unit.
            // The method returns early, so none of the property fields, flags, pledge or sale
            // parts below are added for these groups.
            if (group == RecordHelper.AssetGroup.CashAssets || group == RecordHelper.AssetGroup.ValueAddedTax)
            {
                if (!row.IsNameNull() && !string.IsNullOrEmpty(row.Name))
                    LogTextExtensions.AppendWithSeparator(text, StringTable.NameFormat(), row.Name);

                // The unit is prefixed with StringTable.UnitSeparator only when it is neither null
                // nor empty, so a missing unit leaves the amount without a trailing separator.
                unit = row.IsUnitNull() || string.IsNullOrEmpty(row.Unit) ? string.Empty : StringTable.UnitSeparator() + row.Unit;

                // A zero amount is treated like a missing one and produces no fragment.
                if (!row.IsAmountNull() && row.Amount != 0)
                    LogTextExtensions.AppendWithSeparator(text, StringTable.AmountWithUnitFormat(), row.Amount, unit);

                return text.ToString();
            }

            if (!row.IsNameNull() && !string.IsNullOrEmpty(row.Name))
                LogTextExtensions.AppendWithSeparator(text, StringTable.NameFormat(), row.Name);

            // The kind fragment is always appended for non-cash items, even when kindName came out
            // empty from both lookups.
            LogTextExtensions.AppendWithSeparator(text, StringTable.AssetKindFormat(), kindName);

            RecordHelper.PropertyCategory category;
            // Enum.TryParse accepts any integer text, so a numeric code parses even if no named
            // member has that value. The default member is skipped, so category code 0 adds
            // nothing.
            if (System.Enum.TryParse(row.CategoryCode.ToString(), out category) && category != default(RecordHelper.PropertyCategory))
                LogTextExtensions.AppendWithSeparator(text, StringTable.PropertyCategoryFormat(), EnumTitles.GetTitle(category));

            if (!row.IsDetailsNull() && !string.IsNullOrEmpty(row.Details))
                LogTextExtensions.AppendWithSeparator(text, StringTable.DetailsFormat(), row.Details);

            // Quantity, book value, market value, appraised value and sum are shown whenever the
            // column is not null, including when the value is zero.
            if (!row.IsQuantityNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.QuantityFormat(), row.Quantity);

            if (!row.IsBookValueNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.BookValueFormat(), row.BookValue, row.IsUnitNull() ? string.Empty : StringTable.UnitSeparator() + row.Unit);

            if (!row.IsMarketValueNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.MarketValueFormat(), row.MarketValue);

            if (!row.IsAppraisedValueNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.AppraisedValueFormat(), row.AppraisedValue);

            if (!row.IsSumNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.SumFormat(), row.Sum);

            // Buildings, constructions, land plots and insulated spaces keep extra data as JSON in
            // RealEstateData. That JSON is parsed only for these four groups.
            if (group == RecordHelper.AssetGroup.Buildings || group == RecordHelper.AssetGroup.Constructions
                || group == RecordHelper.AssetGroup.LandPlot || group == RecordHelper.AssetGroup.InsulatedSpace)
            {
                if (!row.IsRealEstateDataNull() && !string.IsNullOrEmpty(row.RealEstateData))
                {
                    // Newtonsoft deserializes the JSON into a RealEstateInfo object. Text fields
                    // that are null or empty are skipped, and a zero area is skipped.
                    var info = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(row.RealEstateData);

                    if (!string.IsNullOrEmpty(info.KadastrNumber))
                        LogTextExtensions.AppendWithSeparator(text, StringTable.CadastralNumberFormat(), info.KadastrNumber);

                    if (info.SquareObject != 0)
                        LogTextExtensions.AppendWithSeparator(text, StringTable.AreaFormat(), info.SquareObject);

                    if (!string.IsNullOrEmpty(info.Appointment))
                        LogTextExtensions.AppendWithSeparator(text, StringTable.PurposeFormat(), info.Appointment);

                    if (!string.IsNullOrEmpty(info.Address))
                        LogTextExtensions.AppendWithSeparator(text, StringTable.RealEstateAddressFormat(), info.Address);

                    if (!string.IsNullOrEmpty(info.VidRight))
                        LogTextExtensions.AppendWithSeparator(text, StringTable.RightTypeFormat(), info.VidRight);
                }
            }
            // The boolean flags add a fixed text only when set. A cleared flag adds nothing in
            // this method, unlike the change method, which reports clearing.
            if (row.IsMarked)
                LogTextExtensions.AppendWithSeparator(text, StringTable.MarkedText());

            if (!row.IsEncumbranceNoteNull() && !string.IsNullOrEmpty(row.EncumbranceNote))
                LogTextExtensions.AppendWithSeparator(text, StringTable.EncumbranceNoteFormat(), row.EncumbranceNote);

            if (row.IsInsured)
                LogTextExtensions.AppendWithSeparator(text, StringTable.InsuredText());

            if (row.IsDisputed)
                LogTextExtensions.AppendWithSeparator(text, StringTable.DisputedText());

            if (row.IsSeized)
            {
                LogTextExtensions.AppendWithSeparator(text, StringTable.SeizedText());
                // The seizure date and note go through StringBuilder.AppendFormat directly rather
                // than the helper, so they are written straight after the seized text as part of
                // the same fragment.
                if (!row.IsSeizureDateNull() && row.SeizureDate != default(DateTime))
                    text.AppendFormat(StringTable.SeizureDateFormat(), row.SeizureDate.ToShortDateString());
                if (!row.IsSeizureNoteNull() && !string.IsNullOrEmpty(row.SeizureNote))
                    text.AppendFormat(StringTable.SeizureNoteFormat(), row.SeizureNote);
            }

            if (row.IsPledged)
            {
                LogTextExtensions.AppendWithSeparator(text, StringTable.PledgedText());

                if (!row.IsPledgeeIdNull())
                {
                    // The creditor registry is queried only for a present, non-empty pledgee id.
                    // The second LoadFirst argument is passed as null. If no row comes back, the
                    // pledged text stands without a pledgee.
                    if (row.PledgeeId != default(Guid))
                    {
                        CreditorRegistryDataSet.CreditorRegistryRow creditor = AmountQueries.LoadFirst(row.PledgeeId, null);
                        if (creditor != null)
                            text.AppendFormat(StringTable.PledgeeFormat(), creditor.IsCategoryNull() ? string.Empty : creditor.Amount.ToString(), creditor.CreditorCode);
                    }
                }
                // Subsequent-pledge details are nested under IsPledged, so they appear only for a
                // pledged item. Amount and note are again attached directly after the
                // subsequent-pledge text.
                if (row.IsSubsequentPledge)
                {
                    LogTextExtensions.AppendWithSeparator(text, StringTable.SubsequentPledgeText());
                    // A zero pledge amount is omitted, as is a null or empty note.
                    if (!row.IsPledgeAmountNull() && row.PledgeAmount != 0)
                        text.AppendFormat(StringTable.PledgeAmountFormat(), row.PledgeAmount);
                    if (!row.IsPledgeNoteNull() && !string.IsNullOrEmpty(row.PledgeNote))
                        text.AppendFormat(StringTable.PledgeNoteFormat(), row.PledgeNote);
                }
            }

            if (row.IsSold)
            {
                // Sale details follow the sold text: price whenever not null, document when
                // non-empty, and date when set and not DateTime's default value.
                LogTextExtensions.AppendWithSeparator(text, StringTable.SoldText());
                if (!row.IsSalePriceNull())
                    LogTextExtensions.AppendWithSeparator(text, StringTable.SalePriceFormat(), row.SalePrice);
                if (!row.IsSaleDocumentNull() && !string.IsNullOrEmpty(row.SaleDocument))
                    LogTextExtensions.AppendWithSeparator(text, StringTable.SaleDocumentFormat(), row.SaleDocument); if (!row.IsSaleDateNull() && row.SaleDate != default(DateTime))
                    LogTextExtensions.AppendWithSeparator(text, StringTable.SaleDateFormat(), row.SaleDate.ToShortDateString());
            }

            // The result is the accumulated fragments. For a non-cash item with no filled fields
            // it still holds the kind fragment.
            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания изменений 
        /// </summary>
        /// <param name="oldRow">старые исходные данные</param>
        public static string DescribeItemChanges(DebtAccount.ItemListRow row, DebtAccount.ItemListRow oldRow)
        {
            // The new row's group and kind name are resolved exactly as in DescribeItem: a direct
            // group match first, otherwise the first owned category's KindId and Name.
            RecordHelper.AssetGroup group = RecordHelper.FindAssetGroup(row.KindId);
            string kindName = string.Empty;
            ItemGroup categories;
            if (group == default(RecordHelper.AssetGroup))
            {
                categories = BalanceRepository.LoadByOwner(row.KindId);
                if (categories.AssetCategory.Any())
                {
                    group = RecordHelper.FindAssetGroup(categories.AssetCategory[0].KindId);
                    kindName = categories.AssetCategory[0].Name;
                }
            }
            if (string.IsNullOrEmpty(kindName))
                kindName = EnumTitles.GetTitle(group);

            // The old row is resolved the same way and on its own. A kind change therefore shows
            // up either as a group difference or as a differing category name.
            RecordHelper.AssetGroup oldGroup = RecordHelper.FindAssetGroup(oldRow.KindId);
            string oldKindName = string.Empty;
            ItemGroup oldCategories;
            if (oldGroup == default(RecordHelper.AssetGroup))
            {
                oldCategories = BalanceRepository.LoadByOwner(oldRow.KindId);
                if (oldCategories.AssetCategory.Any())
                {
                    oldGroup = RecordHelper.FindAssetGroup(oldCategories.AssetCategory[0].KindId);
                    oldKindName = oldCategories.AssetCategory[0].Name;
                }
            }
            if (string.IsNullOrEmpty(oldKindName))
                oldKindName = EnumTitles.GetTitle(oldGroup);

            // unchanged collects identifying values that are equal on both sides, giving context
            // to the report. changes collects from-to fragments and status texts. Only a non-empty
            // changes builder produces a result.
            System.Text.StringBuilder unchanged = new System.Text.StringBuilder();
            System.Text.StringBuilder changes = new System.Text.StringBuilder();
            // The short cash/tax comparison applies only when both rows resolve to the same cash
            // or tax group. If an item moved into or out of those groups, the general comparison
            // below runs instead.
            if (group == oldGroup)
            {
                if (group == RecordHelper.AssetGroup.CashAssets || group == RecordHelper.AssetGroup.ValueAddedTax)
                {
                    // Null names are turned into empty strings before comparing, so null and empty
                    // count as equal. Unlike the general path, an equal name goes into unchanged
                    // even when it is empty.
                    string oldItemName = oldRow.IsNameNull() ? string.Empty : oldRow.Name;
                    string newItemName = row.IsNameNull() ? string.Empty : row.Name;
                    if (oldItemName == newItemName)
                        LogTextExtensions.AppendWithSeparator(unchanged, StringTable.NameFormat(), newItemName);
                    else
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.NameLabel(), oldItemName, newItemName);

                    // A null amount counts as 0, so null to 0 is not reported. For example, an old
                    // amount of 100 and a new null amount produce a money change from 100 to 0.
                    double oldAmount = oldRow.IsAmountNull() ? 0 : oldRow.Amount;
                    double newAmount = row.IsAmountNull() ? 0 : row.Amount;
                    if (oldAmount != newAmount)
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.AmountLabel(), oldAmount, newAmount);

                    string oldUnit = oldRow.IsUnitNull() ? string.Empty : oldRow.Unit;
                    string newUnit = row.IsUnitNull() ? string.Empty : row.Unit;
                    if (oldUnit != newUnit)
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.UnitLabel(), oldUnit, newUnit);

                    // This branch returns here, so the general field checks below never run for
                    // cash or tax items of an unchanged group.
                    if (changes.Length > 0)
                    {
                        if (unchanged.Length > 0)
                            return string.Format(StringTable.ObjectChangesText(), unchanged, changes);
                        else
                            return string.Format(StringTable.ChangesOnlyText(), changes);
                    }
                    else
                        return string.Empty;
                }
            }
            // General comparison. Each text field is normalized from null to empty. A difference
            // goes to changes; an equal, non-empty value goes to unchanged for name, kind, details
            // and cadastral number only.
            string oldName = oldRow.IsNameNull() ? string.Empty : oldRow.Name;
            string newName = row.IsNameNull() ? string.Empty : row.Name;
            if (oldName != newName)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.NameLabel(), oldName, newName);
            else if (!string.IsNullOrEmpty(newName))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.NameFormat(), newName);

            // Kind is compared by display name, not by id. Two different KindIds that resolve to
            // the same category name or group title count as unchanged.
            if (oldKindName != kindName)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.AssetKindLabel(), oldKindName, kindName);
            else if (!string.IsNullOrEmpty(kindName))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.AssetKindFormat(), kindName);

            RecordHelper.PropertyCategory oldCategory, newCategory;
            // The category change is reported only when both codes parse. Enum.TryParse accepts
            // any integer text, so in practice this compares the numeric codes and shows their
            // titles.
            if (System.Enum.TryParse(oldRow.CategoryCode.ToString(), out oldCategory))
                if (System.Enum.TryParse(row.CategoryCode.ToString(), out newCategory))
                    if (oldCategory != newCategory)
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.PropertyCategoryLabel(), EnumTitles.GetTitle(oldCategory), EnumTitles.GetTitle(newCategory));

            string oldDetails = oldRow.IsDetailsNull() ? string.Empty : oldRow.Details;
            string newDetails = row.IsDetailsNull() ? string.Empty : row.Details;
            if (oldDetails != newDetails)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.DetailsLabel(), oldDetails, newDetails);
            else if (!string.IsNullOrEmpty(newDetails))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.DetailsFormat(), newDetails);

            // Quantity changes are written with the plain from-to format and no unit. A null
            // quantity counts as 0.
            short oldQuantity = oldRow.IsQuantityNull() ? (short)0 : oldRow.Quantity;
            short newQuantity = row.IsQuantityNull() ? (short)0 : row.Quantity;
            if (oldQuantity != newQuantity)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.QuantityLabel(), oldQuantity, newQuantity);

            double oldBookValue = oldRow.IsBookValueNull() ? 0 : oldRow.BookValue;
            double newBookValue = row.IsBookValueNull() ? 0 : row.BookValue;
            // The unit suffix is built from Unit here for book value only. It is empty when Unit
            // is null and otherwise prefixed with the separator.
            string oldUnitText = oldRow.IsUnitNull() ? string.Empty : StringTable.UnitSeparator() + oldRow.Unit;
            string newUnitText = row.IsUnitNull() ? string.Empty : StringTable.UnitSeparator() + row.Unit;
            // Book value and unit are reported together. A unit change alone, such as old unit
            // "kg" and new "t" with the same value 5, still produces one book-value fragment
            // showing both values with their units.
            if (oldBookValue != newBookValue || oldUnitText != newUnitText)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToTwoSuffixText(), StringTable.BookValueLabel(), oldBookValue, oldUnitText, newBookValue, newUnitText);

            // Market value, appraised value and sum use the money format. In each, a null counts
            // as 0, so a change to or from null is shown as a change to or from 0.
            double oldMarketValue = oldRow.IsMarketValueNull() ? 0 : oldRow.MarketValue;
            double newMarketValue = row.IsMarketValueNull() ? 0 : row.MarketValue;
            if (oldMarketValue != newMarketValue)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.MarketValueLabel(), oldMarketValue, newMarketValue);

            double oldAppraisedValue = oldRow.IsAppraisedValueNull() ? 0 : oldRow.AppraisedValue;
            double newAppraisedValue = row.IsAppraisedValueNull() ? 0 : row.AppraisedValue;
            if (oldAppraisedValue != newAppraisedValue)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.AppraisedValueLabel(), oldAppraisedValue, newAppraisedValue);

            double oldSum = oldRow.IsSumNull() ? 0 : oldRow.Sum;
            double newSum = row.IsSumNull() ? 0 : row.Sum;
            if (oldSum != newSum)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.SumLabel(), oldSum, newSum);

            // Real-estate fields are compared only when both rows resolve to the same group and
            // that group is one of the four real-estate groups.
            if (group == oldGroup)
            {
                if (group == RecordHelper.AssetGroup.Buildings || group == RecordHelper.AssetGroup.Constructions
                    || group == RecordHelper.AssetGroup.LandPlot || group == RecordHelper.AssetGroup.InsulatedSpace)
                {
                    // Both JSON strings must be present and non-empty. If either side has none, no
                    // real-estate difference is reported, even when the other side has data.
                    if (!row.IsRealEstateDataNull() && !oldRow.IsRealEstateDataNull() && !string.IsNullOrEmpty(row.RealEstateData) && !string.IsNullOrEmpty(oldRow.RealEstateData))
                    {
                        var newInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(row.RealEstateData);
                        var oldInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(oldRow.RealEstateData);

                        // IsNullOrEmpty normalization makes null and empty cadastral numbers
                        // equal. An equal, non-empty number is kept in unchanged as an identifier.
                        string oldCadastralNumber = string.IsNullOrEmpty(oldInfo.KadastrNumber) ? string.Empty : oldInfo.KadastrNumber;
                        string newCadastralNumber = string.IsNullOrEmpty(newInfo.KadastrNumber) ? string.Empty : newInfo.KadastrNumber;
                        if (oldCadastralNumber != newCadastralNumber)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.CadastralNumberLabel(), oldCadastralNumber, newCadastralNumber);
                        else if (!string.IsNullOrEmpty(newCadastralNumber))
                            LogTextExtensions.AppendWithSeparator(unchanged, StringTable.CadastralNumberFormat(), newCadastralNumber);

                        // Areas are compared as exact doubles. The change fragment uses the suffix
                        // format, which adds StringTable.AreaUnit after both the old and the new
                        // value.
                        double oldArea = oldInfo.SquareObject;
                        double newArea = newInfo.SquareObject;

                        if (oldArea != newArea)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToSuffixText(), StringTable.AreaLabel(), oldArea, newArea, StringTable.AreaUnit());

                        // Address and right type are reported only when they differ; equal values
                        // are not added to unchanged.
                        string oldAddress = string.IsNullOrEmpty(oldInfo.Address) ? string.Empty : oldInfo.Address;
                        string newAddress = string.IsNullOrEmpty(newInfo.Address) ? string.Empty : newInfo.Address;
                        if (oldAddress != newAddress)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.RealEstateAddressLabel(), oldAddress, newAddress);

                        string oldRightType = string.IsNullOrEmpty(oldInfo.VidRight) ? string.Empty : oldInfo.VidRight;
                        string newRightType = string.IsNullOrEmpty(newInfo.VidRight) ? string.Empty : newInfo.VidRight;
                        if (oldRightType != newRightType)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.RightTypeLabel(), oldRightType, newRightType);
                    }
                }
            }

            // Flag changes are reported by the new state: a set flag adds the positive text and a
            // cleared flag adds the matching negative text, such as UnmarkedText.
            if (oldRow.IsMarked != row.IsMarked)
            {
                if (row.IsMarked)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.MarkedText());
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.UnmarkedText());
            }

            // The encumbrance note is compared after null is turned into empty. An unchanged note
            // is not repeated.
            string oldEncumbranceNote = oldRow.IsEncumbranceNoteNull() ? string.Empty : oldRow.EncumbranceNote;
            string newEncumbranceNote = row.IsEncumbranceNoteNull() ? string.Empty : row.EncumbranceNote;
            if (oldEncumbranceNote != newEncumbranceNote)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.EncumbranceNoteLabel(), oldEncumbranceNote, newEncumbranceNote);

            if (oldRow.IsInsured != row.IsInsured)
            {
                if (row.IsInsured)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.InsuredText());
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.NotInsuredText());
            }

            if (oldRow.IsDisputed != row.IsDisputed)
            {
                if (row.IsDisputed)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.DisputedText());
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.NotDisputedText());
            }

            // When seizure is newly set, its date and note are attached directly to the seized
            // text, as in DescribeItem. When it is cleared, only the not-seized text is written.
            if (oldRow.IsSeized != row.IsSeized)
            {
                if (row.IsSeized)
                {
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.SeizedText());
                    if (!row.IsSeizureDateNull() && row.SeizureDate != default(DateTime))
                        changes.AppendFormat(StringTable.SeizureDateFormat(), row.SeizureDate.ToShortDateString());
                    if (!row.IsSeizureNoteNull() && !string.IsNullOrEmpty(row.SeizureNote))
                        changes.AppendFormat(StringTable.SeizureNoteFormat(), row.SeizureNote);
                }
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.NotSeizedText());
            }
            else if (row.IsSeized)
            {
                // With seizure unchanged and still set, date and note are compared as text. Dates
                // go through ToShortDateString, so two times on the same day compare as equal; for
                // example 10:00 and 15:00 on the same date produce no fragment.
                string oldSeizureDate = oldRow.IsSeizureDateNull() ? string.Empty : oldRow.SeizureDate.ToShortDateString();
                string newSeizureDate = row.IsSeizureDateNull() ? string.Empty : row.SeizureDate.ToShortDateString();
                if (oldSeizureDate != newSeizureDate)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SeizureDateLabel(), oldSeizureDate, newSeizureDate);

                string oldSeizureNote = oldRow.IsSeizureNoteNull() ? string.Empty : oldRow.SeizureNote;
                string newSeizureNote = row.IsSeizureNoteNull() ? string.Empty : row.SeizureNote;
                if (oldSeizureNote != newSeizureNote)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SeizureNoteLabel(), oldSeizureNote, newSeizureNote);
            }

            // The pledge block mirrors the seizure block: a newly set pledge is described in full,
            // a cleared pledge adds the not-pledged text, and an unchanged, still-set pledge has
            // its parts compared.
            if (oldRow.IsPledged != row.IsPledged)
            {
                if (row.IsPledged)
                {
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.PledgedText());

                    if (!row.IsPledgeeIdNull())
                    {
                        if (row.PledgeeId != default(Guid))
                        {
                            // The creditor lookup and PledgeeFormat arguments match DescribeItem:
                            // the Amount text, or empty when Category is null, then CreditorCode.
                            CreditorRegistryDataSet.CreditorRegistryRow creditor = AmountQueries.LoadFirst(row.PledgeeId, null);
                            if (creditor != null)
                                changes.AppendFormat(StringTable.PledgeeFormat(), creditor.IsCategoryNull() ? string.Empty : creditor.Amount.ToString(), creditor.CreditorCode);
                        }
                    }
                    if (row.IsSubsequentPledge)
                    {
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SubsequentPledgeText());
                        if (!row.IsPledgeAmountNull() && row.PledgeAmount != 0)
                            changes.AppendFormat(StringTable.PledgeAmountFormat(), row.PledgeAmount);
                        // Here the note is added when it is not null, so an empty but non-null
                        // note still gets a PledgeNoteFormat fragment.
                        if (!row.IsPledgeNoteNull() && row.PledgeNote != null)
                            changes.AppendFormat(StringTable.PledgeNoteFormat(), row.PledgeNote);
                    }
                }
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.NotPledgedText());
            }
            else if (row.IsPledged)
            {
                // A null pledgee id is treated as Guid.Empty so that it can be compared with a
                // present id.
                var oldPledgeeId = oldRow.IsPledgeeIdNull() ? default(Guid) : oldRow.PledgeeId;
                var newPledgeeId = row.IsPledgeeIdNull() ? default(Guid) : row.PledgeeId;
                // The lookup runs when the ids differ or when the new id is set, so an equal,
                // non-empty id still loads both creditors. The formatted texts are then compared;
                // for two equal ids they come out the same and nothing is added.
                if (oldPledgeeId != newPledgeeId ||
                    newPledgeeId != default(Guid))
                {
                    string oldPledgee = string.Empty;
                    string newPledgee = string.Empty;

                    // LoadFirst is also called for an empty Guid on the old side. If no row comes
                    // back, that side's pledgee text stays empty.
                    CreditorRegistryDataSet.CreditorRegistryRow oldCreditor = AmountQueries.LoadFirst(oldPledgeeId, null);
                    if (oldCreditor != null)
                        oldPledgee = string.Format(StringTable.PledgeeFormat(), oldCreditor.IsCategoryNull() ? string.Empty : oldCreditor.Amount.ToString(), oldCreditor.CreditorCode);

                    CreditorRegistryDataSet.CreditorRegistryRow newCreditor = AmountQueries.LoadFirst(newPledgeeId, null);
                    if (newCreditor != null)
                        newPledgee = string.Format(StringTable.PledgeeFormat(), newCreditor.IsCategoryNull() ? string.Empty : newCreditor.Amount.ToString(), newCreditor.CreditorCode);

                    if (oldPledgee != newPledgee)
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.PledgeeLabel(), oldPledgee, newPledgee);
                }

                // The subsequent-pledge part works the same way: newly set adds its text with
                // amount and note, cleared adds the no-subsequent-pledge text, and
                // unchanged-and-set compares amount and note.
                if (oldRow.IsSubsequentPledge != row.IsSubsequentPledge)
                {
                    if (row.IsSubsequentPledge)
                    {
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SubsequentPledgeText());
                        if (!row.IsPledgeAmountNull() && row.PledgeAmount != 0)
                            changes.AppendFormat(StringTable.PledgeAmountFormat(), row.PledgeAmount);
                        if (!row.IsPledgeNoteNull() && row.PledgeNote != null)
                            changes.AppendFormat(StringTable.PledgeNoteFormat(), row.PledgeNote);
                    }
                    else
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.NoSubsequentPledgeText());
                }
                else if (row.IsSubsequentPledge)
                {
                    // The pledge amount change uses the plain from-to format, not the money
                    // format. A null amount counts as 0.
                    double oldPledgeAmount = oldRow.IsPledgeAmountNull() ? 0 : oldRow.PledgeAmount;
                    double newPledgeAmount = row.IsPledgeAmountNull() ? 0 : row.PledgeAmount;
                    if (oldPledgeAmount != newPledgeAmount)
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.PledgeAmountLabel(), oldPledgeAmount, newPledgeAmount);

                    // Notes normalize null to null rather than empty, so a null note and an empty
                    // one differ here and produce a fragment.
                    string oldPledgeNote = oldRow.IsPledgeNoteNull() ? null : oldRow.PledgeNote;
                    string newPledgeNote = row.IsPledgeNoteNull() ? null : row.PledgeNote;
                    if (oldPledgeNote != newPledgeNote)
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.PledgeNoteLabel(), oldPledgeNote, newPledgeNote);
                }
            }

            // The sold block follows the same pattern. A newly sold item lists price, document and
            // date with their plain formats, and a cleared sale adds the not-sold text.
            if (oldRow.IsSold != row.IsSold)
            {
                if (row.IsSold)
                {
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldText());
                    if (!row.IsSalePriceNull())
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SalePriceFormat(), row.SalePrice);
                    if (!row.IsSaleDocumentNull() && !string.IsNullOrEmpty(row.SaleDocument))
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SaleDocumentFormat(), row.SaleDocument);
                    if (!row.IsSaleDateNull() && row.SaleDate != default(DateTime))
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SaleDateFormat(), row.SaleDate.ToShortDateString());
                }
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.NotSoldText());
            }
            else if (row.IsSold)
            { 
                // For an item that stays sold, the price uses the money format with null as 0, the
                // document is compared as text, and the date is compared as its short date string.
                double oldSalePrice = oldRow.IsSalePriceNull() ? 0 : oldRow.SalePrice;
                double newSalePrice = row.IsSalePriceNull() ? 0 : row.SalePrice;
                if (oldSalePrice != newSalePrice)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.SalePriceLabel(), oldSalePrice, newSalePrice);

                string oldSaleDocument = oldRow.IsSaleDocumentNull() ? string.Empty : oldRow.SaleDocument;
                string newSaleDocument = row.IsSaleDocumentNull() ? string.Empty : row.SaleDocument;
                if (oldSaleDocument != newSaleDocument)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SaleDocumentLabel(), oldSaleDocument, newSaleDocument);

                string oldSaleDate = oldRow.IsSaleDateNull() ? string.Empty : oldRow.SaleDate.ToShortDateString();
                string newSaleDate = row.IsSaleDateNull() ? string.Empty : row.SaleDate.ToShortDateString();
                if (oldSaleDate != newSaleDate)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SaleDateLabel(), oldSaleDate, newSaleDate);
            }

            // Final assembly. ObjectChangesText takes the unchanged fragments as {0} and the
            // changes as {1}. ChangesOnlyText takes only the changes. No differences give an empty
            // string.
            if (changes.Length > 0)
            {
                if (unchanged.Length > 0)
                    return string.Format(StringTable.ObjectChangesText(), unchanged, changes);
                else
                    return string.Format(StringTable.ChangesOnlyText(), changes);
            }
            else
                return string.Empty;
        }

        /// <summary>
        /// Возвращает строку описания о подчиненном объекте имущества
        /// </summary>
        public static string DescribeDebt(DebtorsDataSet.DebtorsRow debt)
        {
            // Builds a flat description of a debtor row. Text fields are skipped when null or
            // empty and dates when null or default; numeric fields are handled per field as noted
            // below.
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            if (!debt.IsCodeNull() && !string.IsNullOrEmpty(debt.Code))
                LogTextExtensions.AppendWithSeparator(text, StringTable.CodeFormat(), debt.Code);

            // Balance is shown whenever the column is not null, including a zero balance, while
            // principal, ceiling, rate and limit below are skipped at zero.
            if (!debt.IsBalanceNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.BalanceFormat(), debt.Balance);

            if (!debt.IsCreatedDateNull() && debt.CreatedDate != default(DateTime))
                LogTextExtensions.AppendWithSeparator(text, StringTable.CreatedDateFormat(), debt.CreatedDate.ToShortDateString());
            if (!debt.IsPhoneNull() && !string.IsNullOrEmpty(debt.Phone))
                LogTextExtensions.AppendWithSeparator(text, StringTable.PhoneFormat(), debt.Phone);
            if (!debt.IsEmailNull() && !string.IsNullOrEmpty(debt.Email))
                LogTextExtensions.AppendWithSeparator(text, StringTable.EmailFormat(), debt.Email);
            if (!debt.IsDeadlineNull() && debt.Deadline != default(DateTime))
                LogTextExtensions.AppendWithSeparator(text, StringTable.DeadlineFormat(), debt.Deadline.ToShortDateString());
            if (debt.IsVerified)
                LogTextExtensions.AppendWithSeparator(text, StringTable.VerifiedText());
            // IsPrinted is reported with the same MarkedText used for items.
            if (debt.IsPrinted)
                LogTextExtensions.AppendWithSeparator(text, StringTable.MarkedText());

            // Principal is labeled with SumFormat.
            if (!debt.IsPrincipalNull() && debt.Principal != 0)
                LogTextExtensions.AppendWithSeparator(text, StringTable.SumFormat(), debt.Principal);
            if (!debt.IsCeilingNull() && debt.Ceiling != 0)
                LogTextExtensions.AppendWithSeparator(text, StringTable.CeilingFormat(), debt.Ceiling);
            if (!debt.IsRateNull() && debt.Rate != 0)
                LogTextExtensions.AppendWithSeparator(text, StringTable.RateFormat(), debt.Rate);
            if (!debt.IsLimitNull() && debt.Limit != 0)
                LogTextExtensions.AppendWithSeparator(text, StringTable.LimitFormat(), debt.Limit);

            // The Category column holds JSON for sale data. A null or empty column gives a null
            // object and no sale section.
            var data = (debt.IsCategoryNull() || string.IsNullOrEmpty(debt.Category)) ? null : Newtonsoft.Json.JsonConvert.DeserializeObject<GARTARO.Domain.DebtorDebt.DebtSaleData>(debt.Category);

            if (data != null)
            {
                if (data.IsSold)
                {
                    LogTextExtensions.AppendWithSeparator(text, StringTable.SoldText());

                    // SoldSum and SoldDate are kept as strings and parsed here. decimal.TryParse
                    // and DateTime.TryParse use the current culture, and text that fails to parse
                    // is silently skipped. For example, "abc" or "0" for the sum adds nothing.
                    if (!string.IsNullOrEmpty(data.SoldSum))
                    {
                        decimal soldSum;
                        if (decimal.TryParse(data.SoldSum, out soldSum))
                        {
                            if (soldSum != decimal.Zero)
                                LogTextExtensions.AppendWithSeparator(text, StringTable.SoldSumFormat(), soldSum);
                        }
                    }

                    if (!string.IsNullOrEmpty(data.SoldDocNum))
                        LogTextExtensions.AppendWithSeparator(text, StringTable.SoldDocumentFormat(), data.SoldDocNum);

                    if (!string.IsNullOrEmpty(data.SoldDate))
                    {
                        DateTime soldDate;
                        // A date string that parses to DateTime's default value is treated as
                        // missing.
                        if (DateTime.TryParse(data.SoldDate, out soldDate))
                        {
                            if (soldDate != default(DateTime))
                                LogTextExtensions.AppendWithSeparator(text, StringTable.SoldDateFormat(), soldDate.ToShortDateString());
                        }
                    }
                }
            }
            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания изменений подчиненного объекта
        /// </summary>
        /// <param name="oldDebt">старые исходные данные</param>
        public static string DescribeDebtChanges(DebtorsDataSet.DebtorsRow debt, DebtorsDataSet.DebtorsRow oldDebt)
        {
            // Compares two debtor rows with the same builders and result assembly as the other
            // change methods. Only code, balance and created date are ever added to unchanged.
            System.Text.StringBuilder unchanged = new System.Text.StringBuilder();
            System.Text.StringBuilder changes = new System.Text.StringBuilder();

            string oldCode = oldDebt.IsCodeNull() ? string.Empty : oldDebt.Code;
            string newCode = debt.IsCodeNull() ? string.Empty : debt.Code;
            if (oldCode != newCode)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.CodeLabel(), oldCode, newCode);
            else if (!string.IsNullOrEmpty(newCode))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.CodeFormat(), newCode);

            // Balance is the only numeric field kept in unchanged, and only when it is non-zero. A
            // null balance counts as 0.
            double oldBalance = oldDebt.IsBalanceNull() ? 0 : oldDebt.Balance;
            double newBalance = debt.IsBalanceNull() ? 0 : debt.Balance;
            if (oldBalance != newBalance)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.BalanceLabel(), oldBalance, newBalance);
            else if (newBalance != 0)
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.BalanceFormat(), newBalance);

            // Created date, deadline and the sale date below are compared as short date strings,
            // so time-of-day differences are ignored.
            string oldCreatedDate = oldDebt.IsCreatedDateNull() ? string.Empty : oldDebt.CreatedDate.ToShortDateString();
            string newCreatedDate = debt.IsCreatedDateNull() ? string.Empty : debt.CreatedDate.ToShortDateString();
            if (oldCreatedDate != newCreatedDate)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.CreatedDateLabel(), oldCreatedDate, newCreatedDate);
            else if (!string.IsNullOrEmpty(newCreatedDate))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.CreatedDateFormat(), newCreatedDate);

            // Phone, email and deadline are reported only when they differ and are never added to
            // unchanged.
            string oldPhone = oldDebt.IsPhoneNull() ? string.Empty : oldDebt.Phone;
            string newPhone = debt.IsPhoneNull() ? string.Empty : debt.Phone;
            if (oldPhone != newPhone)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.PhoneLabel(), oldPhone, newPhone);
            string oldEmail = oldDebt.IsEmailNull() ? string.Empty : oldDebt.Email;
            string newEmail = debt.IsEmailNull() ? string.Empty : debt.Email;
            if (oldEmail != newEmail)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.EmailLabel(), oldEmail, newEmail);
            string oldDeadline = oldDebt.IsDeadlineNull() ? string.Empty : oldDebt.Deadline.ToShortDateString();
            string newDeadline = debt.IsDeadlineNull() ? string.Empty : debt.Deadline.ToShortDateString();
            if (oldDeadline != newDeadline)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.DeadlineLabel(), oldDeadline, newDeadline);

            if (oldDebt.IsVerified != debt.IsVerified)
            {
                if (debt.IsVerified)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.VerifiedText());
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.NotVerifiedText());
            }
            if (oldDebt.IsPrinted != debt.IsPrinted)
            {
                if (debt.IsPrinted)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.MarkedText());
                else
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.UnmarkedText());
            }
            // Principal, ceiling, rate and limit all use the money format when they differ, and
            // each treats null as 0.
            double oldPrincipal = oldDebt.IsPrincipalNull() ? 0 : oldDebt.Principal;
            double newPrincipal = debt.IsPrincipalNull() ? 0 : debt.Principal;
            if (oldPrincipal != newPrincipal)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.SumLabel(), oldPrincipal, newPrincipal);
            double oldCeiling = oldDebt.IsCeilingNull() ? 0 : oldDebt.Ceiling;
            double newCeiling = debt.IsCeilingNull() ? 0 : debt.Ceiling;
            if (oldCeiling != newCeiling)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.CeilingLabel(), oldCeiling, newCeiling);
            double oldRate = oldDebt.IsRateNull() ? 0 : oldDebt.Rate;
            double newRate = debt.IsRateNull() ? 0 : debt.Rate;
            if (oldRate != newRate)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.RateLabel(), oldRate, newRate);
            double oldLimit = oldDebt.IsLimitNull() ? 0 : oldDebt.Limit;
            double newLimit = debt.IsLimitNull() ? 0 : debt.Limit;
            if (oldLimit != newLimit)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.LimitLabel(), oldLimit, newLimit);

            // Both sale JSON values are parsed up front. Reporting starts from the new side: if
            // the new data is null, no sale change is reported at all, even if the old data showed
            // a sale.
            var dataOld = (oldDebt.IsCategoryNull() || string.IsNullOrEmpty(oldDebt.Category)) ? null : Newtonsoft.Json.JsonConvert.DeserializeObject<GARTARO.Domain.DebtorDebt.DebtSaleData>(oldDebt.Category);
            var dataNew = (debt.IsCategoryNull() || string.IsNullOrEmpty(debt.Category)) ? null : Newtonsoft.Json.JsonConvert.DeserializeObject<GARTARO.Domain.DebtorDebt.DebtSaleData>(debt.Category);
            if (dataNew != null)
            {
                if (dataOld != null)
                {
                    // When both sides have sale data and the sold flag changed, a new sale is
                    // described in full and a cleared sale adds the not-sold text.
                    if (dataOld.IsSold != dataNew.IsSold)
                    {
                        if (dataNew.IsSold)
                        {
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldText());

                            if (!string.IsNullOrEmpty(dataNew.SoldSum))
                            {
                                decimal soldSum;
                                if (decimal.TryParse(dataNew.SoldSum, out soldSum))
                                {
                                    if (soldSum != decimal.Zero)
                                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldSumFormat(), soldSum);
                                }
                            }

                            if (!string.IsNullOrEmpty(dataNew.SoldDocNum))
                                LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldDocumentFormat(), dataNew.SoldDocNum);

                            if (!string.IsNullOrEmpty(dataNew.SoldDate))
                            {
                                DateTime soldDate;
                                if (DateTime.TryParse(dataNew.SoldDate, out soldDate))
                                {
                                    if (soldDate != default(DateTime))
                                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldDateFormat(), soldDate.ToShortDateString());
                                }
                            }
                        }
                        else
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.NotSoldText());
                    }
                    else if (dataNew.IsSold)
                    {
                        // The TryParse results are not checked. On failure, or for a null string,
                        // the out value is zero, so an unparsable sum compares as 0. For example,
                        // old "abc" and new "0" produce no change.
                        decimal soldSumOld;
                        decimal.TryParse(dataOld.SoldSum, out soldSumOld);
                        decimal soldSumNew;
                        decimal.TryParse(dataNew.SoldSum, out soldSumNew);

                        // The sold sum change is labeled with SalePriceLabel in the money format.
                        if (soldSumOld != soldSumNew)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedMoneyText(), StringTable.SalePriceLabel(), soldSumOld, soldSumNew);

                        string soldDocNumOld = string.IsNullOrEmpty(dataOld.SoldDocNum) ? string.Empty : dataOld.SoldDocNum;
                        string soldDocNumNew = string.IsNullOrEmpty(dataNew.SoldDocNum) ? string.Empty : dataNew.SoldDocNum;
                        if (soldDocNumOld != soldDocNumNew)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SaleDocumentLabel(), soldDocNumOld, soldDocNumNew);

                        // Failed date parses leave DateTime's default value, which is then shown
                        // as an empty string. An unparsable date and a missing date therefore
                        // compare as equal.
                        DateTime soldOldDate;
                        DateTime.TryParse(dataOld.SoldDate, out soldOldDate);
                        DateTime soldNewDate;
                        DateTime.TryParse(dataNew.SoldDate, out soldNewDate);

                        string soldDateOld = soldOldDate == default(DateTime) ? string.Empty : soldOldDate.ToShortDateString();
                        string soldDateNew = soldNewDate == default(DateTime) ? string.Empty : soldNewDate.ToShortDateString();
                        if (soldDateOld != soldDateNew)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SaleDateLabel(), soldDateOld, soldDateNew);
                    }
                }
                else
                {
                    // With no old sale data, a sold state on the new side is described as a fresh
                    // sale. An unsold new state adds nothing.
                    if (dataNew.IsSold)
                    {
                        LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldText());

                        if (!string.IsNullOrEmpty(dataNew.SoldSum))
                        {
                            decimal soldSum;
                            if (decimal.TryParse(dataNew.SoldSum, out soldSum))
                            {
                                if (soldSum != decimal.Zero)
                                    LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldSumFormat(), soldSum);
                            }
                        }

                        if (!string.IsNullOrEmpty(dataNew.SoldDocNum))
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldDocumentFormat(), dataNew.SoldDocNum);

                        if (!string.IsNullOrEmpty(dataNew.SoldDate))
                        {
                            DateTime soldDate;
                            if (DateTime.TryParse(dataNew.SoldDate, out soldDate))
                            {
                                if (soldDate != default(DateTime))
                                    LogTextExtensions.AppendWithSeparator(changes, StringTable.SoldDateFormat(), soldDate.ToShortDateString());
                            }
                        }
                    }
                }
            }

            // Same result assembly as the other change methods: combined text when both builders
            // have content, changes only otherwise, or empty when nothing differs.
            if (changes.Length > 0)
            {
                if (unchanged.Length > 0)
                    return string.Format(StringTable.ObjectChangesText(), unchanged, changes);
                else
                    return string.Format(StringTable.ChangesOnlyText(), changes);
            }
            else
                return string.Empty;
        }

        /// <summary>
        /// Возвращает строку описания о собственном исполнительном документе
        /// </summary>        
        public static string DescribeCase(AccountSet.AccountEntry entry)
        {
            // Describes a case entry: number, issuer, subject and issue date when present, then
            // its status and, depending on the status, the matching completion date.
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            if (!entry.IsNumberNull() && !string.IsNullOrEmpty(entry.Number))
                LogTextExtensions.AppendWithSeparator(text, StringTable.NumberFormat(), entry.Number);
            if (!entry.IsIssuerNull() && !string.IsNullOrEmpty(entry.Issuer))
                LogTextExtensions.AppendWithSeparator(text, StringTable.IssuerFormat(), entry.Issuer);
            if (!entry.IsSubjectNull() && !string.IsNullOrEmpty(entry.Subject))
                LogTextExtensions.AppendWithSeparator(text, StringTable.SubjectFormat(), entry.Subject);
            if (!entry.IsIssueDateNull() && entry.IssueDate != default(DateTime))
                LogTextExtensions.AppendWithSeparator(text, StringTable.IssueDateFormat(), entry.IssueDate.ToShortDateString());

            // Status is always appended. GetStatusText gives priority to IsExecuted over
            // IsReturned.
            LogTextExtensions.AppendWithSeparator(text, StringTable.StatusFormat(), GetStatusText(entry));

            // The executed date is considered only for executed entries and the returned date only
            // for returned, non-executed entries, following the same priority as the status.
            if (entry.IsExecuted)
            {
                if (!entry.IsExecutedDateNull() && entry.ExecutedDate != default(DateTime))
                    LogTextExtensions.AppendWithSeparator(text, StringTable.ExecutedDateFormat(), entry.ExecutedDate.ToShortDateString());
            }
            else
            if (entry.IsReturned)
            {
                if (!entry.IsReturnedDateNull() && entry.ReturnedDate != default(DateTime))
                    LogTextExtensions.AppendWithSeparator(text, StringTable.ReturnedDateFormat(), entry.ReturnedDate.ToShortDateString());
            }

            // Kind is stored as a value whose text is parsed into ItemKind by GetItemKindTitle.
            // Values that do not parse get the enum's zero-value title.
            if (!entry.IsKindNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.KindFormat(), GetItemKindTitle(entry.Kind.ToString()));
            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания изменений собственного исполнительного документа
        /// </summary>
        /// <param name="oldEntry">старые исходные данные</param>
        public static string DescribeCaseChanges(AccountSet.AccountEntry entry, AccountSet.AccountEntry oldEntry)
        {
            // Compares two case entries. Only number and issuer are added to unchanged as context.
            System.Text.StringBuilder unchanged = new System.Text.StringBuilder();
            System.Text.StringBuilder changes = new System.Text.StringBuilder();

            string oldNumber = oldEntry.IsNumberNull() ? string.Empty : oldEntry.Number;
            string newNumber = entry.IsNumberNull() ? string.Empty : entry.Number;
            if (oldNumber != newNumber)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.NumberLabel(), oldNumber, newNumber);
            else if (!string.IsNullOrEmpty(newNumber))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.NumberFormat(), newNumber);

            string oldIssuer = oldEntry.IsIssuerNull() ? string.Empty : oldEntry.Issuer;
            string newIssuer = entry.IsIssuerNull() ? string.Empty : entry.Issuer;
            if (oldIssuer != newIssuer)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.IssuerLabel(), oldIssuer, newIssuer);
            else if (!string.IsNullOrEmpty(newIssuer))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.IssuerFormat(), newIssuer);

            string oldSubject = oldEntry.IsSubjectNull() ? string.Empty : oldEntry.Subject;
            string newSubject = entry.IsSubjectNull() ? string.Empty : entry.Subject;
            if (oldSubject != newSubject)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.SubjectLabel(), oldSubject, newSubject);

            string oldIssueDate = oldEntry.IsIssueDateNull() ? string.Empty : oldEntry.IssueDate.ToShortDateString();
            string newIssueDate = entry.IsIssueDateNull() ? string.Empty : entry.IssueDate.ToShortDateString();
            if (oldIssueDate != newIssueDate)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.IssueDateLabel(), oldIssueDate, newIssueDate);

            // Statuses are compared by their display texts. When the status changed, the date that
            // belongs to the new status is appended as a plain fragment instead of a from-to pair.
            string oldStatus = GetStatusText(oldEntry);
            string newStatus = GetStatusText(entry);
            if (oldStatus != newStatus)
            {
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.StatusLabel(), oldStatus, newStatus);

                // Executed wins over returned here too. Only a set, non-default date is shown.
                if (entry.IsExecuted && !entry.IsExecutedDateNull() && entry.ExecutedDate != default(DateTime))
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ExecutedDateFormat(), entry.ExecutedDate.ToShortDateString());
                else if (entry.IsReturned && !entry.IsReturnedDateNull() && entry.ReturnedDate != default(DateTime))
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ReturnedDateFormat(), entry.ReturnedDate.ToShortDateString());
            }
            else
            {
                // With an unchanged status, the date for that status is compared as a short date
                // string. An entry in progress has no date to compare.
                if (!string.IsNullOrEmpty(newStatus))
                {
                    if (entry.IsExecuted)
                    {
                        string oldExecutedDate = oldEntry.IsExecutedDateNull() ? string.Empty : oldEntry.ExecutedDate.ToShortDateString();
                        string newExecutedDate = entry.IsExecutedDateNull() ? string.Empty : entry.ExecutedDate.ToShortDateString();
                        if (oldExecutedDate != newExecutedDate)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.ExecutedDateLabel(), oldExecutedDate, newExecutedDate);
                    }
                    else if (entry.IsReturned)
                    {
                        string oldReturnedDate = oldEntry.IsReturnedDateNull() ? string.Empty : oldEntry.ReturnedDate.ToShortDateString();
                        string newReturnedDate = entry.IsReturnedDateNull() ? string.Empty : entry.ReturnedDate.ToShortDateString();
                        if (oldReturnedDate != newReturnedDate)
                            LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.ReturnedDateLabel(), oldReturnedDate, newReturnedDate);
                    }
                }
            }

            // Kinds are compared by title, so two raw values that map to the same title, such as
            // two unparsable values both falling to the zero value, count as equal.
            string oldKind = oldEntry.IsKindNull() ? string.Empty : GetItemKindTitle(oldEntry.Kind.ToString());
            string newKind = entry.IsKindNull() ? string.Empty : GetItemKindTitle(entry.Kind.ToString());
            if (oldKind != newKind)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.KindLabel(), oldKind, newKind);

            if (changes.Length > 0)
            {
                if (unchanged.Length > 0)
                    return string.Format(StringTable.ObjectChangesText(), unchanged, changes);
                else
                    return string.Format(StringTable.ChangesOnlyText(), changes);
            }
            else
                return string.Empty;
        }

        /// <summary>
        /// Maps the two booleans to a status text. Executed is checked first, so an entry with both
        /// flags set reads as executed; with neither set it reads as in progress.
        /// </summary>
        private static string GetStatusText(AccountSet.AccountEntry entry)
        {
            if (entry.IsExecuted)
                return StringTable.ExecutedStatus();
            else if (entry.IsReturned)
                return StringTable.ReturnedStatus();
            else
                return StringTable.InProgressStatus();
        }

        /// <summary>
        /// Converts the kind's text into a title. If TryParse fails, kind keeps the enum's zero
        /// value, and the switch returns whichever case matches that value or the unknown title.
        /// </summary>
        private static string GetItemKindTitle(string value)
        {
            ItemKind kind;
            System.Enum.TryParse(value, out kind);
            switch (kind)
            {
                case ItemKind.Draft:
                    return StringTable.DraftKindTitle();
                case ItemKind.Pending:
                    return StringTable.PendingKindTitle();
                case ItemKind.Active:
                    return StringTable.ActiveKindTitle();
                case ItemKind.Closed:
                    return StringTable.ClosedKindTitle();
                case ItemKind.Archived:
                    return StringTable.ArchivedKindTitle();
                case ItemKind.Deleted:
                    return StringTable.DeletedKindTitle();
                default:
                    return StringTable.UnknownKindTitle();
            }
        }

        /// <summary>
        /// Возвращает строку описания о записи об исполнительном производстве
        /// </summary>
        public static string DescribeParty(DebtorBankCardDataSet.DebtorBankCardRow card)
        {
            // Describes a bank-card row. Its Description is shown with NumberFormat, and its
            // Status is shown as a participant kind title.
            System.Text.StringBuilder text = new System.Text.StringBuilder();

            if (!card.IsDescriptionNull() && !string.IsNullOrEmpty(card.Description))
                LogTextExtensions.AppendWithSeparator(text, StringTable.NumberFormat(), card.Description);

            if (!card.IsBranchCodeNull() && !string.IsNullOrEmpty(card.BranchCode))
                LogTextExtensions.AppendWithSeparator(text, StringTable.BranchCodeFormat(), card.BranchCode);

            if (!card.IsReferenceNull() && !string.IsNullOrEmpty(card.Reference))
                LogTextExtensions.AppendWithSeparator(text, StringTable.ReferenceFormat(), card.Reference);

            if (!card.IsCurrencyCodeNull() && !string.IsNullOrEmpty(card.CurrencyCode))
                LogTextExtensions.AppendWithSeparator(text, StringTable.CurrencyCodeFormat(), card.CurrencyCode);

            // Status is turned into text and parsed back as ParticipantKind. Only Primary and
            // Secondary have their own titles; anything else shows the other-participant title.
            if (!card.IsStatusNull())
                LogTextExtensions.AppendWithSeparator(text, StringTable.ParticipantKindFormat(), GetParticipantKindTitle(card.Status.ToString()));

            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания изменений о записи об исполнительном производстве
        /// </summary>
        /// <param name="oldCard">старые исходные данные</param>
        public static string DescribePartyChanges(DebtorBankCardDataSet.DebtorBankCardRow card, DebtorBankCardDataSet.DebtorBankCardRow oldCard)
        {
            // Compares two bank-card rows. Description and reference go to unchanged when equal
            // and non-empty; branch code, currency code and kind are reported only on difference.
            System.Text.StringBuilder unchanged = new System.Text.StringBuilder();
            System.Text.StringBuilder changes = new System.Text.StringBuilder();

            string oldDescription = oldCard.IsDescriptionNull() ? string.Empty : oldCard.Description;
            string newDescription = card.IsDescriptionNull() ? string.Empty : card.Description;
            if (oldDescription != newDescription)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.NumberLabel(), oldDescription, newDescription);
            else if (!string.IsNullOrEmpty(newDescription))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.NumberFormat(), newDescription);

            string oldBranchCode = oldCard.IsBranchCodeNull() ? string.Empty : oldCard.BranchCode;
            string newBranchCode = card.IsBranchCodeNull() ? string.Empty : card.BranchCode;
            if (oldBranchCode != newBranchCode)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.BranchCodeLabel(), oldBranchCode, newBranchCode);

            string oldReference = oldCard.IsReferenceNull() ? string.Empty : oldCard.Reference;
            string newReference = card.IsReferenceNull() ? string.Empty : card.Reference;
            if (oldReference != newReference)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.ReferenceLabel(), oldReference, newReference);
            else if (!string.IsNullOrEmpty(newReference))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.ReferenceFormat(), newReference);

            string oldCurrencyCode = oldCard.IsCurrencyCodeNull() ? string.Empty : oldCard.CurrencyCode;
            string newCurrencyCode = card.IsCurrencyCodeNull() ? string.Empty : card.CurrencyCode;
            if (oldCurrencyCode != newCurrencyCode)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.CurrencyCodeLabel(), oldCurrencyCode, newCurrencyCode);

            // Participant kinds are compared by title, so two different statuses that both map to
            // the other-participant title count as equal.
            string oldKind = oldCard.IsStatusNull() ? string.Empty : GetParticipantKindTitle(oldCard.Status.ToString());
            string newKind = card.IsStatusNull() ? string.Empty : GetParticipantKindTitle(card.Status.ToString());
            if (oldKind != newKind)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.ParticipantKindLabel(), oldKind, newKind);

            if (changes.Length > 0)
            {
                if (unchanged.Length > 0)
                    return string.Format(StringTable.ObjectChangesText(), unchanged, changes);
                else
                    return string.Format(StringTable.ChangesOnlyText(), changes);
            }
            else
                return string.Empty;
        }
        /// <summary>
        /// On a failed parse, kind keeps the enum's zero value, and the switch returns Primary,
        /// Secondary or the other title depending on which member, if any, equals zero.
        /// </summary>
        private static string GetParticipantKindTitle(string value)
        {
            ParticipantKind kind;
            System.Enum.TryParse(value, out kind);
            switch (kind)
            {
                case ParticipantKind.Primary:
                    return StringTable.PrimaryParticipantTitle();
                case ParticipantKind.Secondary:
                    return StringTable.SecondaryParticipantTitle();
                default:
                    return StringTable.OtherParticipantTitle();
            }
        }

        /// <summary>
        /// Возвращает строку описания о созданной записи о нарушении СД исп. производства
        /// </summary>
        /// <param name="link">исходные данные</param>
        public static string DescribeContractLink(ContractLinkDataSet.ContractLink link)
        {
            // Describes a contract link by loading related rows. There are two repository reads,
            // one by PersonId and one by DocumentId, and each uses only the first row returned.
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            // FirstOrDefault gives null when the person set has no rows, and the null check then
            // skips the contact fragment.
            ContactPersonDataSet.ContactPerson person = ProcessRepository.GetById(link.PersonId).ContactPersons.FirstOrDefault();
            if (person != null && !person.IsNameNull() && !string.IsNullOrEmpty(person.Name))
                LogTextExtensions.AppendWithSeparator(text, StringTable.ContactPersonFormat(), person.Name);
            // The document title is taken from the first DocumentTable row loaded for DocumentId,
            // and is skipped when the row is missing or its title is empty.
            DocumentDataSet.DocumentRow document = PageGateway.LoadPagesById(link.DocumentId).DocumentTable.FirstOrDefault();
            if (document != null && !document.IsTitleNull() && !string.IsNullOrEmpty(document.Title))
                LogTextExtensions.AppendWithSeparator(text, StringTable.DocumentTitleFormat(), document.Title);

            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания о запись об исключительной мере СД исполнительного производства.
        /// </summary>
        /// <param name="document">исходные данные</param>
        public static string DescribeContactDetail(DocumentDataSet.DocumentRow document)
        {
            // Lists a document row's title, keywords and author, each skipped when null or empty.
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            if (!document.IsTitleNull() && !string.IsNullOrEmpty(document.Title))
                LogTextExtensions.AppendWithSeparator(text, StringTable.TitleFormat(), document.Title);
            if (!document.IsKeywordsNull() && !string.IsNullOrEmpty(document.Keywords))
                LogTextExtensions.AppendWithSeparator(text, StringTable.KeywordsFormat(), document.Keywords);
            if (!document.IsAuthorNull() && !string.IsNullOrEmpty(document.Author))
                LogTextExtensions.AppendWithSeparator(text, StringTable.AuthorFormat(), document.Author);
            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания о вносимых изменениях в Взыскиваемое имущество
        /// </summary>        
        public static string DescribeOwnership(ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            // Describes a procedure row. Each value is gated on a differently named column null
            // check: Column01 for TextValue1, Column24 for TextValue10, Column02 for DateValue4,
            // and Column05 for IdentifierValue2.
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            if (!procedure.IsColumn01Null() && !string.IsNullOrEmpty(procedure.TextValue1))
                LogTextExtensions.AppendWithSeparator(text, StringTable.Text1Format(), procedure.TextValue1);
            if (!procedure.IsColumn24Null() && !string.IsNullOrEmpty(procedure.TextValue10))
                LogTextExtensions.AppendWithSeparator(text, StringTable.Text10Format(), procedure.TextValue10);
            if (!procedure.IsColumn02Null())
            {
                // The date is passed as a DateTime, not a short date string, so its display
                // depends on Date4Format; DateTime's default value is skipped.
                if (procedure.DateValue4 != default(DateTime))
                    LogTextExtensions.AppendWithSeparator(text, StringTable.Date4Format(), procedure.DateValue4);
            }
            if (!procedure.IsColumn05Null())
            {
                if (procedure.IdentifierValue2 != default(Guid))
                {
                    // The contact is read from the first Contacts row returned for
                    // IdentifierValue2. Its address is shown only when it is not null or empty.
                    BankContactCollection.ContactRow contact = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Contacts[0];
                    if (contact != null && !contact.IsAddressNull() && !string.IsNullOrEmpty(contact.Address))
                        LogTextExtensions.AppendWithSeparator(text, StringTable.ContactFormat(), contact.Address);
                }
            }
            return text.ToString();
        }

        /// <summary>
        /// Возвращает строку описания о вносимых изменений в Взыскиваемое  имущество
        /// </summary>
        /// <param name="oldProcedure">старые исходные данные</param>
        public static string DescribeOwnershipChanges(ManagerProcedureDataSet.ManagerProcedureRow procedure, ManagerProcedureDataSet.ManagerProcedureRow oldProcedure)
        {
            // Compares two procedure rows. Only TextValue1 is added to unchanged as context; the
            // other fields are reported only on difference.
            System.Text.StringBuilder changes = new System.Text.StringBuilder();
            System.Text.StringBuilder unchanged = new System.Text.StringBuilder();

            string oldText1 = oldProcedure.IsColumn01Null() ? string.Empty : oldProcedure.TextValue1;
            string newText1 = procedure.IsColumn01Null() ? string.Empty : procedure.TextValue1;
            if (oldText1 != newText1)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.Text1Label(), oldText1, newText1);
            else if (!string.IsNullOrEmpty(newText1))
                LogTextExtensions.AppendWithSeparator(unchanged, StringTable.Text1Format(), newText1);

            string oldText10 = oldProcedure.IsColumn24Null() ? string.Empty : oldProcedure.TextValue10;
            string newText10 = procedure.IsColumn24Null() ? string.Empty : procedure.TextValue10;
            if (oldText10 != newText10)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.Text10Label(), oldText10, newText10);

            // DateValue4 is compared as a short date string when Column02 is not null, so
            // time-of-day differences are ignored.
            string oldDate4 = oldProcedure.IsColumn02Null() ? string.Empty : oldProcedure.DateValue4.ToShortDateString();
            string newDate4 = procedure.IsColumn02Null() ? string.Empty : procedure.DateValue4.ToShortDateString();
            if (oldDate4 != newDate4)
                LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.Date4Label(), oldDate4, newDate4);

            // Contact ids come from IdentifierValue1. A null id becomes Guid.Empty so it can be
            // compared.
            var oldContactId = oldProcedure.IsIdentifierValue1Null() ? default(Guid) : oldProcedure.IdentifierValue1;
            var newContactId = procedure.IsIdentifierValue1Null() ? default(Guid) : procedure.IdentifierValue1;
            // As with pledgees, both contacts are loaded when the ids differ or the new id is set,
            // and then the formatted address texts are compared. Equal ids therefore give equal
            // texts and no fragment.
            if (oldContactId != newContactId ||
                newContactId != default(Guid))
            {
                string oldContact = string.Empty;
                string newContact = string.Empty;

                // FirstOrDefault leaves the side's text empty when no contact row is found. A
                // found row with a null address is formatted with an empty address, which is not
                // the same as an empty text.
                BankContactCollection.ContactRow oldContactRow = AddressRepository.LoadByKey(oldContactId, null, null).Contacts.FirstOrDefault();
                if (oldContactRow != null)
                    oldContact = string.Format(StringTable.ContactText(), oldContactRow.IsAddressNull() ? string.Empty : oldContactRow.Address);

                BankContactCollection.ContactRow newContactRow = AddressRepository.LoadByKey(newContactId, null, null).Contacts.FirstOrDefault();
                if (newContactRow != null)
                    newContact = string.Format(StringTable.ContactText(), newContactRow.IsAddressNull() ? string.Empty : newContactRow.Address);

                if (oldContact != newContact)
                    LogTextExtensions.AppendWithSeparator(changes, StringTable.ChangedFromToText(), StringTable.ContactLabel(), oldContact, newContact);
            }

            // Same result assembly as the other change methods: combined text when unchanged has
            // content, changes only otherwise, or an empty string when no compared field differs.
            if (changes.Length > 0)
            {
                if (unchanged.Length > 0)
                    return string.Format(StringTable.ObjectChangesText(), unchanged, changes);
                else
                    return string.Format(StringTable.ChangesOnlyText(), changes);
            }
            else
                return string.Empty;
        }
    }
}
