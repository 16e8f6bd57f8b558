/*
 * Lets the user choose which items of a procedure's item list serve as collateral for a creditor
 * claim, and keeps the claim-to-item links in the database matching that choice. GetSelectionList
 * turns each mortgage item row into a SelectionInfo whose description text comes from
 * GetPersonalProperty or GetProperty, and CheckAndSetSelectionInDBByClaimId then flags the entries
 * already linked to the claim. OpenFormSelectionCollateralProperty shows a modal form hosting a
 * WebView2 page, which reads the list through GetData and hands back the edited list through
 * OkForm. Two flags on each entry carry the state: IsSelected is the wanted state and InDB the
 * stored one, and SaveDataInDB writes only where they differ.
 */
using GARTARO.Data.CS.ItemListCreditorClaim.BO;
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Common.CS;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.ItemInfo;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using static OBVEVO.Data.DBCommon;

namespace GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
{
    public class SelectionCollateralPropertyController
    {
        /// <summary>
        /// Returns null unless the result is OK, so callers must treat null as "nothing chosen,
        /// keep the old list". On OK it returns the list deserialized in OkForm, which holds new
        /// SelectionInfo objects rather than the instances passed in.
        /// </summary>
        public static IEnumerable<SelectionInfo> OpenFormSelectionCollateralProperty(IEnumerable<SelectionInfo> selections, IWin32Window owner = null)
        {
            using (var form = new FormSelectionCollateralProperty(selections))
            {
                form.ShowDialog(owner);

                if (form.DialogResult == DialogResult.OK)
                {
                    return form.GetSelectionInfo;
                }

                // Also reached when the window is closed by any route that does not set
                // DialogResult to OK, including CloseForm.
                return null;
            }
        }

        /// <summary>
        /// Entries follow the order of ItemList, and IsSelected and InDB stay false because
        /// GetSelection does not set them. CheckAndSetSelectionInDBByClaimId has to run afterwards
        /// to reflect the stored links.
        /// </summary>
        public static IEnumerable<SelectionInfo> GetSelectionList(Guid manProcId)
        {
            var list = new List<SelectionInfo>();
            var items = ItemListBO.GetMortgageItemByManProcId(manProcId);
            foreach (var itemsItemList in items.ItemList)
            {
                list.Add(GetSelection(itemsItemList));
            }

            return list;
        }

        /// <summary>
        /// For each entry, both flags become true when the claim has a link to its ItemId and false
        /// otherwise. An empty selection list skips the database query. If the claim has no links
        /// at all, the flags are left exactly as they were rather than cleared.
        /// </summary>
        public static void CheckAndSetSelectionInDBByClaimId(IEnumerable<SelectionInfo> selectionList, Guid claimId)
        {
            if (selectionList.Any())
            {
                var items = ItemListCreditorClaimBO.GetAllByClaimId(claimId);
                if (items.ItemListCreditorClaim.Any())
                {
                    foreach (var selectionInfo in selectionList)
                    {
                        // Linear search of the claim's links for every entry, so n entries and m
                        // links cost n×m comparisons.
                        var item = items.ItemListCreditorClaim.FirstOrDefault(g => g.item_id == selectionInfo.ItemId);
                        selectionInfo.InDB = item != null;
                        selectionInfo.IsSelected = item != null;
                    }
                }
            }
        }

        /// <summary>
        /// The description builder is chosen by is_personal: GetPersonalProperty for personal rows,
        /// GetProperty for the others.
        /// </summary>
        public static SelectionInfo GetSelection(ItemListDS.ItemListRow itemListRow)
        {
            var selectionInfo = new SelectionInfo()
            {
                ItemId = itemListRow.item_id,
                ItemInfo = itemListRow.is_personal ? GetPersonalProperty(itemListRow) : GetProperty(itemListRow),
                ItemName = itemListRow.name
            };
            return selectionInfo;
        }
        
        /// <summary>
        /// Builds the link caption in three cases. With nothing selected it returns the default
        /// caption. With exactly one selected entry that has a non-empty name, it returns that
        /// name. In every other case it returns a count phrase whose words are given the ending
        /// WordEnding picks for the count.
        /// </summary>
        public static string GetLinkTextBySelected(IEnumerable<SelectionInfo> selectionList)
        {
            var text = "Выбрать";
            if (selectionList.Any())
            {
                if (selectionList.Any(g => g.IsSelected))
                {
                    var count = selectionList.Count(g => g.IsSelected);
                    if (count == 1)
                    {
                        var selection = selectionList.FirstOrDefault(g => g.IsSelected);
                        // A single selected entry with an empty or null name falls through to the
                        // count phrase with a count of 1.
                        if (!string.IsNullOrEmpty(selection?.ItemName))
                        {
                            return selection.ItemName;
                        }
                    }

                    text = $"{WordEnding.GetWordEnding(count, "Выбран", "Выбрано", "Выбрано")} {count} {WordEnding.GetWordEnding(count, "объект", "объекта", "объектов")}";
                }
            }

            return text;
        }

        /// <summary>
        /// True only when an entry with this ItemId is both present and selected; an empty or
        /// all-unselected list returns false early.
        /// </summary>
        public static bool CheckSelectedByItemId(IEnumerable<SelectionInfo> selectionList, Guid itemId)
        {
            var items = selectionList.Where(g => g.IsSelected);
            if (!items.Any())
            {
                return false;
            }

            var item = items.FirstOrDefault(g => g.ItemId == itemId);
            return item != null;
        }

        /// <summary>
        /// The mode depends on claimIsMortgagedProperty. When it is true, only entries whose
        /// IsSelected differs from InDB are written: a link is created or deleted and InDB is
        /// updated to match, so calling again with the same list does no database work. When it is
        /// false, all of the claim's links are removed and both flags are cleared on every entry.
        /// tr is passed to every BO call.
        /// </summary>
        public static void SaveDataInDB(Guid claimId, bool claimIsMortgagedProperty, IEnumerable<SelectionInfo> selectionList, IDbTransaction tr = null)
        {
            if (claimIsMortgagedProperty)
            {
           
                if (selectionList.Any(g => g.IsSelected != g.InDB))
                {
                    // Where is evaluated lazily, so each entry is tested when reached; changing
                    // InDB on the current entry after it has been yielded does not affect the
                    // entries still to come.
                    var list = selectionList.Where(g => g.IsSelected != g.InDB);
                    foreach (var selection in list)
                    {
                        if (selection.IsSelected)
                        {
                            ItemListCreditorClaimBO.CreateNewLinkBetweenClaimAndItem(claimId, selection.ItemId, tr);
                            // Keeping InDB in step with the write lets a second SaveDataInDB, or
                            // the next CheckChangesBySelected, see this entry as stored.
                            selection.InDB = true;
                        }
                        else
                        {
                           ItemListCreditorClaimBO.DeleteLinkBetweenClaimAndItem(claimId, selection.ItemId, tr);
                           selection.InDB = false;
                        }


                    }
                    
                }

            }
            else
            {
                if (selectionList.Any(g => g.InDB))
                {
                    // InDB flags are reset below, so a later call sees nothing left to delete.
                    ItemListCreditorClaimBO.DeleteAllByClaimId(claimId, tr);
                }

                // Clearing both flags leaves no selection in memory, so GetLinkTextBySelected
                // afterwards returns the default caption and CheckSelectedByItemId returns false.
                foreach (var selection in selectionList)
                {
                    selection.IsSelected = false;
                    selection.InDB = false;
                }
            }
        }

        /// <summary>
        /// Returns true at the first current entry that has no entry with the same ItemId in the
        /// old list, or whose IsSelected differs from that entry; otherwise returns false. Entries
        /// found only in oldSelectionList are not counted as a change, and an empty current list
        /// gives false.
        /// </summary>
        public static bool CheckChangesBySelected(IEnumerable<SelectionInfo> selectionList, IEnumerable<SelectionInfo> oldSelectionList)
        {
            foreach (var selectionInfo in selectionList)
            {
                var oldSelectionInfo = oldSelectionList.FirstOrDefault(g => g.ItemId == selectionInfo.ItemId);
                if (oldSelectionInfo == null)
                {
                    return true;
                }

                if (selectionInfo.IsSelected != oldSelectionInfo.IsSelected)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Reads the personal group through DBCommon.GetPersonalItemGroup and deserializes the
        /// row's json into the type for that group. The text starts with the name, and the
        /// non-empty detail fields are joined with ", " inside one pair of parentheses. Example: an
        /// immovable item with Name "N", address "A" and Area "50" gives "N (адрес A, площадь 50
        /// кв.м.)".
        /// </summary>
        static string GetPersonalProperty(ItemListDS.ItemListRow itemListRow)
        {
            var text = new StringBuilder();

            var groupId = DBCommon.GetPersonalItemGroup(itemListRow.group_id);
            switch (groupId)
            {
                case SystemPersonalItemGroups.ImmovableProperty:
                   var immovablesItem = JsonConvert.DeserializeObject<ImmovableItem>(itemListRow.json);
                   text.Append(immovablesItem.Name);
                   // Each later field adds ", " only when the buffer already has text, which
                   // avoids a leading comma. The parentheses are added only if at least one field
                   // was present.
                   var immovablesItemAppend = string.Empty;
                   if (!string.IsNullOrEmpty(immovablesItem.Address?.FullAddress))
                   {
                       immovablesItemAppend += $"адрес {immovablesItem.Address.FullAddress}";
                   }
                   if (!string.IsNullOrEmpty(immovablesItem.Category))
                   {
                       if (!string.IsNullOrEmpty(immovablesItemAppend))
                       {
                           immovablesItemAppend += ", ";
                       }

                       immovablesItemAppend += $"категория земель {immovablesItem.Category}";
                   }

                   if (!string.IsNullOrEmpty(immovablesItem.CadastralNumber))
                   {
                       if (!string.IsNullOrEmpty(immovablesItemAppend))
                       {
                           immovablesItemAppend += ", ";
                       }

                       immovablesItemAppend += $"кадастровый номер {immovablesItem.CadastralNumber}";
                   }

                   if (!string.IsNullOrEmpty(immovablesItem.Area))
                   {
                       if (!string.IsNullOrEmpty(immovablesItemAppend))
                       {
                           immovablesItemAppend += ", ";
                       }

                       immovablesItemAppend += $"площадь {immovablesItem.Area} кв.м.";
                   }
                   
                   // The share size appears only when OwnershipType is exactly "1" and
                   // OwnershipAmount is non-empty; any other OwnershipType omits it even when an
                   // amount is stored.
                   if (immovablesItem.OwnershipType == "1" && !string.IsNullOrEmpty(immovablesItem.OwnershipAmount))
                   {
                       if (!string.IsNullOrEmpty(immovablesItemAppend))
                       {
                           immovablesItemAppend += ", ";
                       }

                       immovablesItemAppend += $"размер доли: {immovablesItem.OwnershipAmount}";
                   }
                   

                   if (!string.IsNullOrEmpty(immovablesItemAppend))
                   {
                       text.AppendFormat(" ({0})", immovablesItemAppend);
                   }

                    break;
                case SystemPersonalItemGroups.MovableProperty:
                    var movingItem = JsonConvert.DeserializeObject<MovableItem>(itemListRow.json);
                    text.Append(movingItem.Name);
                    var movingItemAppend = string.Empty;
                    // ItemType "0" to "3" add brand, model, year, registration number and colour.
                    // "4" to "6" add brand, model and year only. Any other code adds none of these
                    // and can show only the share clause below.
                    switch (movingItem.ItemType)
                    {
                        case "0":
                        case "1":
                        case "2":
                        case "3":
                            if (!string.IsNullOrEmpty(movingItem.VehicleBrand))
                            {
                                movingItemAppend += movingItem.VehicleBrand;
                            }
                            if (!string.IsNullOrEmpty(movingItem.VehicleModel))
                            {
                                if (!string.IsNullOrEmpty(movingItemAppend))
                                {
                                    movingItemAppend += ", ";
                                }

                                movingItemAppend += movingItem.VehicleModel;
                            }
                            if (!string.IsNullOrEmpty(movingItem.MadeYear))
                            {
                                if (!string.IsNullOrEmpty(movingItemAppend))
                                {
                                    movingItemAppend += ", ";
                                }

                                movingItemAppend += $"год выпуска {movingItem.MadeYear}";
                            }
                            if (!string.IsNullOrEmpty(movingItem.GosRegNumber))
                            {
                                if (!string.IsNullOrEmpty(movingItemAppend))
                                {
                                    movingItemAppend += ", ";
                                }

                                movingItemAppend += $"г/н {movingItem.GosRegNumber}";
                            }
                            if (!string.IsNullOrEmpty(movingItem.Color))
                            {
                                if (!string.IsNullOrEmpty(movingItemAppend))
                                {
                                    movingItemAppend += ", ";
                                }

                                movingItemAppend += $"цвет {movingItem.Color}";
                            }
                            break;
                        case "4":
                        case "5":
                        case "6":
                            if (!string.IsNullOrEmpty(movingItem.VehicleBrand))
                            {
                                movingItemAppend += movingItem.VehicleBrand;
                            }
                            if (!string.IsNullOrEmpty(movingItem.VehicleModel))
                            {
                                if (!string.IsNullOrEmpty(movingItemAppend))
                                {
                                    movingItemAppend += ", ";
                                }

                                movingItemAppend += movingItem.VehicleModel;
                            }
                            if (!string.IsNullOrEmpty(movingItem.MadeYear))
                            {
                                if (!string.IsNullOrEmpty(movingItemAppend))
                                {
                                    movingItemAppend += ", ";
                                }

                                movingItemAppend += $"год выпуска {movingItem.MadeYear}";
                            }
                            break;
                    }
                    // The same share rule as for immovables: OwnershipType "1" with a non-empty
                    // amount, joined after any vehicle details.
                    if (movingItem.OwnershipType == "1" && !string.IsNullOrEmpty(movingItem.OwnershipAmount))
                    {
                        if (!string.IsNullOrEmpty(movingItemAppend))
                        {
                            movingItemAppend += ", ";
                        }

                        movingItemAppend += $"размер доли: {movingItem.OwnershipAmount}";
                    }

                    if (!string.IsNullOrEmpty(movingItemAppend))
                    {
                        text.AppendFormat(" ({0})", movingItemAppend);
                    }

                    break;
                // Cash and MeansOfIndividualization take the row name and never read json.
                case SystemPersonalItemGroups.Cash:
                    text.Append(itemListRow.name);
                    break;
                case SystemPersonalItemGroups.Shares:
                    var shares = JsonConvert.DeserializeObject<SharesItem>(itemListRow.json);
                    // FormIncorporation selects the wording prefix. Every branch prints ShortName
                    // when it is non-empty and falls back to Name otherwise. "5" and any unlisted
                    // code take the default branch with no prefix.
                    switch (shares.FormIncorporation)
                    {
                        case "0":
                        case "1":
                            text.Append("Акции ");
                            if (string.IsNullOrEmpty(shares.ShortName))
                            {
                                text.Append(shares.Name);
                            }
                            else
                            {
                                text.Append(shares.ShortName);
                            }

                            if (!string.IsNullOrEmpty(shares.ProportionStock))
                            {
                                text.AppendFormat(" в количестве {0} шт.", shares.ProportionStock);
                            }
                            break;
                        case "2":
                            text.Append("Доля участия в уставном капитале ");
                            if (string.IsNullOrEmpty(shares.ShortName))
                            {
                                text.Append(shares.Name);
                            }
                            else
                            {
                                text.Append(shares.ShortName);
                            }

                            // Codes "2" and "3"/"4"/"7" both print ProportionPortion, but only the
                            // "2" branch puts a comma before " в размере".
                            if (!string.IsNullOrEmpty(shares.ProportionPortion))
                            {
                                text.AppendFormat(", в размере {0}", shares.ProportionPortion);
                            }
                            break;
                        case "3":
                        case "4":
                        case "7":
                            text.Append("Доля участия в складочном капитале ");
                            if (string.IsNullOrEmpty(shares.ShortName))
                            {
                                text.Append(shares.Name);
                            }
                            else
                            {
                                text.Append(shares.ShortName);
                            }

                            if (!string.IsNullOrEmpty(shares.ProportionPortion))
                            {
                                text.AppendFormat(" в размере {0}", shares.ProportionPortion);
                            }
                            break;
                        case "6":
                            text.Append("Пай члена ");
                            if (string.IsNullOrEmpty(shares.ShortName))
                            {
                                text.Append(shares.Name);
                            }
                            else
                            {
                                text.Append(shares.ShortName);
                            }
                            
                            break;
                        default:
                            if (string.IsNullOrEmpty(shares.ShortName))
                            {
                                text.Append(shares.Name);
                            }
                            else
                            {
                                text.Append(shares.ShortName);
                            }
                            break;
                    }
                    break;
                case SystemPersonalItemGroups.OtherSecurities:
                    var otherSecurities = JsonConvert.DeserializeObject<OtherSecuritiesItem>(itemListRow.json);
                    // Compared in lower case against two fixed words. Bonds add count and nominal,
                    // bills add the sum, and any other name prints Name followed by a space and
                    // the issuer.
                    switch (otherSecurities.Name.ToLower())
                    {
                        case "облигации":
                            text.AppendFormat("Облигации {0}", otherSecurities.PersonReleasedSecurity);
                            if (!string.IsNullOrEmpty(otherSecurities.Total))
                            {
                                text.AppendFormat(" в количестве {0} шт.", otherSecurities.Total);
                            }
                            if (!string.IsNullOrEmpty(otherSecurities.Nominal))
                            {
                                text.AppendFormat(" номинальной стоимостью {0} руб.", otherSecurities.Nominal);
                            }
                                break;
                        case "векселя":
                            text.AppendFormat("Вексель {0}", otherSecurities.PersonReleasedSecurity);
                            if (!string.IsNullOrEmpty(otherSecurities.Nominal))
                            {
                                text.AppendFormat(" на сумму {0} руб.", otherSecurities.Nominal);
                            }
                            break;
                        default:
                            text.Append(otherSecurities.Name);
                            text.AppendFormat(" {0}", otherSecurities.PersonReleasedSecurity);
                            break;
                    }
                    break;
                case SystemPersonalItemGroups.Receivables:
                    var debtorsDebt = JsonConvert.DeserializeObject<DebtorsDebtItem>(itemListRow.json);
                    // Set only when the price was written, so the debtor part gets a leading comma
                    // only after a price. Example: Price "1000" and Name "X" give "Дебиторская
                    // задолженность в размере 1000 руб., дебитор: X".
                    var comma = false;
                    text.Append("Дебиторская задолженность");
                    if (!string.IsNullOrEmpty(debtorsDebt.Price))
                    {
                        text.AppendFormat(" в размере {0} руб.", debtorsDebt.Price);
                        comma = true;
                    }

                    if (!string.IsNullOrEmpty(debtorsDebt.Name))
                    {
                        if (comma)
                        {
                            text.Append(",");
                        }

                        text.AppendFormat(" дебитор: {0}", debtorsDebt.Name);
                    }
                    break;
                case SystemPersonalItemGroups.MeansOfIndividualization:
                    text.Append(itemListRow.name);
                    break;
                // Every other group, including one GetPersonalItemGroup does not map to a listed
                // case, is read as CustomItem and shows Name plus an optional quantity.
                default:
                    var item = JsonConvert.DeserializeObject<CustomItem>(itemListRow.json);
                    text.Append(item.Name);
                    if (!string.IsNullOrEmpty(item.Quantity))
                    {
                        text.AppendFormat(" количество {0} шт", item.Quantity);
                    }

                    break;
            }

            return text.ToString();
        }

        /// <summary>
        /// Always starts with the row name. Only the listed groups append details in parentheses;
        /// all other groups return the name alone.
        /// </summary>
        static string GetProperty(ItemListDS.ItemListRow itemListRow)
        {
            var text = new StringBuilder();
            text.Append(itemListRow.name);

            var groupId = DBCommon.GetItemGroup(itemListRow.group_id);
            switch (groupId)
            {
                case SystemItemGroups.JewelryAndMetal:
                case SystemItemGroups.OtherProperty:
                case SystemItemGroups.GunsSportingWeaponCells:
                case SystemItemGroups.DogsAndAnimals:
                case SystemItemGroups.RigsForLoading:
                case SystemItemGroups.AgriculturalMachinery:
                case SystemItemGroups.Sailing:
                case SystemItemGroups.SportCare:
                    var madeYear = string.Empty;
                    // Typed DataSet columns throw on DBNull when read directly, so each nullable
                    // column is checked with its Is...Null method first. Example: made_year 2010
                    // and quantity 3 give "name (год выпуска 2010, количество 3)".
                    if (!itemListRow.Ismade_yearNull())
                    {
                        madeYear = $"год выпуска {itemListRow.made_year}";
                    }

                    if (!itemListRow.IsquantityNull())
                    {
                        if (!string.IsNullOrEmpty(madeYear))
                        {
                            madeYear += ", ";
                        }

                        madeYear += $"количество {itemListRow.quantity}";
                    }

                    if (!string.IsNullOrEmpty(madeYear))
                    {
                        text.AppendFormat(" ({0})", madeYear);
                    }

                    break;
                case SystemItemGroups.Apartment:
                case SystemItemGroups.Dwelling:
                case SystemItemGroups.ProductionFacility:
                case SystemItemGroups.House:
                    string address = string.Empty;

                    // A null or empty json leaves the address empty, so the row shows just its
                    // name instead of failing in deserialization.
                    if (!itemListRow.IsjsonNull() && !string.IsNullOrEmpty(itemListRow.json))
                    {
                        var realEstateInfo = JsonConvert.DeserializeObject<RealEstateInfo>(itemListRow.json);
                        if (!string.IsNullOrEmpty(realEstateInfo.Address))
                        {
                            address += $"по адресу {realEstateInfo.Address}";
                        }

                        // An area of 0 is treated as not set and left out of the text.
                        if (realEstateInfo.SquareObject != 0)
                        {
                            if (!string.IsNullOrEmpty(address))
                            {
                                address += ", ";
                            }

                            address += $"площадь {realEstateInfo.SquareObject}";
                        }
                    }

                    if (!string.IsNullOrEmpty(address))
                    {
                        text.Append($" ({address})");
                    }

                    break;
            }

            return text.ToString();
        }
    }
    
    
    
    /// <summary>
    /// In Load the form is handed to the WebView2 container as its scripting object. Its public
    /// members GetData, OkForm, CloseForm and GetSelectionInfo are what that object exposes to the
    /// page.
    /// </summary>
    [ComVisible(true)]
    public class FormSelectionCollateralProperty : Form
    {
        /// <summary>
        /// A relative name that PathHelper.GetPath resolves when the form loads.
        /// </summary>
        private const string defaultHtmlFilePath = "selectionCollateralProperty.index.html";

        private IContainer components = null;

        private UCWebView2Container ucWV2Container;

        /// <summary>
        /// Holds the list the page reads through GetData. After OkForm it holds the list the page
        /// sent back, which is what the caller receives.
        /// </summary>
        private List<SelectionInfo> selectionInfoList = new List<SelectionInfo>();

        #region [Constructors]

        /// <summary>
        /// Builds only the controls; the public constructor chains here and then fills the list.
        /// </summary>
        private FormSelectionCollateralProperty()
        {
            InitializeComponent();
        }

        public FormSelectionCollateralProperty(IEnumerable<SelectionInfo> selectionInfo) : this()
        {
            // OrderByDescending on a bool puts true first, and LINQ ordering is stable, so
            // selected entries lead while each group keeps its input order.
            selectionInfoList = selectionInfo.OrderByDescending(g => g.IsSelected).ToList();
        }

        #endregion

        #region [Events]
        /// <summary>
        /// Property names in the JSON come from the JsonProperty attributes on SelectionInfo
        /// (isSelected, inDB, itemId and so on), so the page must use those names.
        /// </summary>
        public string GetData()
        {
            return JsonConvert.SerializeObject(GetSelectionInfo);
        }

        /// <summary>
        /// The JSON must deserialize to a list of SelectionInfo. The list is replaced before
        /// DialogResult is set, so GetSelectionInfo already holds the new data when ShowDialog
        /// returns.
        /// </summary>
        public void OkForm(string json)
        {
            selectionInfoList = JsonConvert.DeserializeObject<List<SelectionInfo>>(json);
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// On a form shown with ShowDialog, setting DialogResult to anything other than None ends
        /// the modal loop, so this closes the dialog without calling Close.
        /// </summary>
        public void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Returns the live list, not a copy; changes by the caller affect what GetData sends next.
        /// </summary>
        public List<SelectionInfo> GetSelectionInfo => selectionInfoList;

    
        /// <summary>
        /// The scripting object is assigned before Navigate so the page can reach the form's
        /// methods from its first load.
        /// </summary>
        private void FormSelectionCollateralProperty_Load(object sender, EventArgs e)
        {
            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(PathHelper.GetPath(defaultHtmlFilePath));
        }

        #endregion

        /// <summary>
        /// Disposes the designer components container, if one exists, before the base form cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a fixed-size dialog centred on its parent, with no icon, no taskbar entry and no
        /// min/max buttons. The WebView2 container fills the dialog, has the browser context menu
        /// turned off and keeps console and runtime error messages on. The Load handler is attached
        /// here.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWV2Container = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.Size = new Size(784, 451);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormSelectionCollateralProperty
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(784, 451);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSelectionCollateralProperty";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Выбор залогового имущества";
            this.Load += new EventHandler(this.FormSelectionCollateralProperty_Load);
            this.ResumeLayout(false);
        }
    }
}
