/*
 * Migrates a citizen's personal property records from the PersonalItem table into ItemList, inside
 * a transaction the caller supplies. Each PersonalItem row holds a JSON document, which is parsed
 * into dictionaries and arrays. Every asset array in it, grouped by category, becomes one detached
 * ItemList row, and all rows are bulk-inserted at the end through a DataAdapter. Assets whose
 * group number is above 7 are mapped from type "G" AccountCategory records to custom ItemGroup
 * rows by category name. When no mapping exists, they go to one in-memory "other objects" group,
 * which is inserted only if some item used it. All type "G" categories are deleted afterwards.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using System.Web.Script.Services;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.ItemList
{
    //Создание групп для иных объектов имущества гражданина
    //А также перенос существующих объектов из таблицы PersonalItem в таблицу ItemList
    public class PersonalItemToItemList3200To3210
    {
        private readonly ILog log = LogManager.GetLogger(typeof(PersonalItemToItemList3200To3210));
        /// <summary>
        /// Set to true by the row-level add overload whenever an item falls back to the shared
        /// fallback groupRow; update reads it to decide whether that group must be inserted before
        /// the items that reference it. It is never reset, so it stays true for later calls on the
        /// same instance.
        /// </summary>
        bool newItemGroup = false;

        /// <summary>
        /// Ключ для пакета
        /// </summary>
        private const int id = 7;

        /// <summary>
        /// Used both to parse the stored JSON and to re-serialize each migrated item.
        /// DeserializeObject yields Dictionary&lt;string, object&gt; for JSON objects and object[]
        /// for arrays, which is why update and the add overloads cast to those types.
        /// </summary>
        private readonly JavaScriptSerializer _json = new JavaScriptSerializer();

        /// <summary>
        /// Public entry point: logs the version range and runs the whole migration on the given
        /// connection and transaction. Commit or rollback is left to the caller.
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat(@"Start update ItemGroup {0}", "3.200 -- 3.210");
            update(connection, updateTrans);
        }


        /// <summary>
        /// Обновление списка имущества
        /// </summary>
        /// <param name="connection">Соединение с БД.</param>
        /// <param name="trans">Активная транзакция.</param>
        private void update(IDbConnection connection, IDbTransaction trans)
        {
            // Order matters: groups and categories must be loaded and the fallback group built
            // before the loop, because the add overloads read them. The group must be inserted
            // before the items, and categories are deleted only after every item has been resolved
            // against them.
            try
            {
                // Loads every PersonalItem row at once; each row is one procedure's property
                // document keyed by manproc_id.
                PersonalItemDS personalItemDs = GetPersonalItem(connection, trans);

                // Accumulates new rows for all PersonalItem records, so a single insert pass
                // writes them at the end.
                ItemList32100DS itemListDs = new ItemList32100DS();

                // Custom personal-property groups already in the database, used to turn a category
                // name into a group_id for items with group above 7.
                ItemGroupDS groupDs = GetItemGroup(connection, trans);
                // Builds the fallback group in the groupDs/groupRow fields (not the local groupDs
                // above) before any item can need it; the return value is not used here.
                SetGroupAllMovable(connection, trans);

                // Categories of type "G" are the source of the custom group ids referenced from
                // item JSON; the same list drives the deletions after the loop.
                AccountDS accountDs = GetAccountCategoryList(connection, trans, "G");

                foreach (PersonalItemDS.PersonalItemRow row in personalItemDs.PersonalItem)
                {
                    Guid manprocId = row.manproc_id;

                    // Rows without a JSON document contribute no items and are skipped silently.
                    if (row.IsjsonNull() || string.IsNullOrEmpty(row.json))
                        continue;

                    // Each key read below must exist in the document. A missing key or an
                    // unexpected type throws, and the outer catch wraps it, aborting the whole
                    // migration for every row.
                    Dictionary<string, object> objPersItem = (Dictionary<string, object>)_json.DeserializeObject(row["json"].ToString());
                    Dictionary<string, object> data = (Dictionary<string, object>)objPersItem["Data"];
                    // The Mortgagee array is shared by all items of this record; each item picks
                    // its matching entries by mortgageeId.
                    object[] mortgagee = (object[]) data["Mortgagee"];

                    //Недвижимое имущество
                    Dictionary<string, object> immovable = (Dictionary<string, object>)data["Immovable"];
                    // Each call appends one row per array element, and item_number restarts at 1
                    // for every category array. For example, two land plots and one house give
                    // numbers 1, 2 and then 1.
                    itemListDs = add(itemListDs, manprocId, (object[])immovable["Land"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])immovable["Home"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])immovable["Apartments"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])immovable["Garages"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])immovable["Other"], mortgagee, accountDs, groupDs);

                    //Движимое имущество
                    Dictionary<string, object> movable = (Dictionary<string, object>)data["Movable"];
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Cars"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Lorries"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Moto"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Agricultural"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Water"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Air"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])movable["Other"], mortgagee, accountDs, groupDs);


                    //Остальные объекты
                    Dictionary<string, object> accounts = (Dictionary<string, object>)data["Accounts"];
                    // Bank accounts and cash use the three-argument overload, which reads a single
                    // "balance" value and attaches no mortgagee data.
                    itemListDs = add(itemListDs, manprocId, (object[])accounts["Account"]);
                    itemListDs = add(itemListDs, manprocId, (object[])accounts["Cash"]);

                    // Shares go through the full overload with group resolution, but other
                    // securities use the four-argument overload, which reads total_cost fields and
                    // sale data and never resolves a custom group_id.
                    itemListDs = add(itemListDs, manprocId, (object[])data["Shares"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])data["OtherSecurities"], mortgagee);

                    Dictionary<string, object> cash = (Dictionary<string, object>)data["Cash"];
                    itemListDs = add(itemListDs, manprocId, (object[])cash["Jewelry"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])cash["Art"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])cash["Professional"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])cash["Other"], mortgagee, accountDs, groupDs);

                    itemListDs = add(itemListDs, manprocId, (object[])data["AccountsReceivable"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])data["MeansOfIndividualization"], mortgagee, accountDs, groupDs);
                    itemListDs = add(itemListDs, manprocId, (object[])data["NewGroup"], mortgagee, accountDs, groupDs);

                }

                // The fallback group is written only if at least one item was assigned to it.
                // this.groupDs is the field holding that single new row, not the local groupDs
                // loaded from the database.
                if (newItemGroup)
                {
                    // Must precede the item insert so the items' group_id can refer to the new
                    // group.
                    AddItemGroup(connection, trans, this.groupDs);
                }

                // With no items collected, the insert step is skipped entirely.
                if (itemListDs.ItemList.Count > 0)
                {
                    AddItemToItemList(connection, trans, itemListDs);
                }

                //удаление категорий
                foreach (AccountDS.AccountCategoryRow cat in accountDs.AccountCategory)
                {
                    // Deletes every type "G" category, including ones no item referenced, one
                    // DELETE per category inside the same transaction.
                    DeleteAccountCategory(connection, trans, cat.category_id);
                }

            }
            catch (Exception exp)
            {
                // Any failure in the steps above is rethrown with the original exception as inner,
                // leaving the caller's transaction to be rolled back.
                throw new Exception("Ошибка при переносе имущества гражданина из таблицы PersonalItem в таблицу ItemList", exp);
            }
        }

        /// <summary>
        /// Overload for asset arrays that may carry custom groups. It creates one detached row per
        /// element, fills it through the row-level add, and attaches it to the table. It returns
        /// the same dataset it received, so the reassignments in update are only for chaining.
        /// </summary>
        private ItemList32100DS add(ItemList32100DS itemListDs, Guid manprocId, object[] immovable, object[] mortgagee, AccountDS accountDs, ItemGroupDS groupDs)
        {
            for (int i = 0; i < immovable.Length; i++)
            {
                IDictionary<string, object> movable = (IDictionary<string, object>)immovable[i];
                ItemList32100DS.ItemListRow itemList = AddItemListRow(itemListDs);
                // Passes the 1-based position in this array as item_number, along with the
                // category and group lists needed for group resolution.
                itemList = add(itemList, manprocId, movable, mortgagee, (i + 1), accountDs, groupDs);

                // Attaching the row marks it Added, which is what makes DataAdapter.Update issue
                // the INSERT for it later.
                itemListDs.ItemList.AddItemListRow(itemList);
            }
            return itemListDs;
        }

        /// <summary>
        /// Добавление Балансовых Ценностей
        /// </summary>
        /// <param name="itemListDs"></param>
        /// <param name="manprocId"></param>
        /// <param name="immovable"></param>
        /// <param name="mortgagee"></param>
        /// <returns></returns>
        private ItemList32100DS add(ItemList32100DS itemListDs, Guid manprocId, object[] immovable, object[] mortgagee)
        {
            // Same per-element loop as the other overloads, but fields are read directly from the
            // dictionary, and the item's group comes only from its numeric "group" value, with no
            // group_id resolution.
            for (int i = 0; i < immovable.Length; i++)
            {
                IDictionary<string, object> movable = (IDictionary<string, object>)immovable[i];
                ItemList32100DS.ItemListRow itemList = AddItemListRow(itemListDs);
                // price_estimation is never read from the JSON here, so it stays 0.
                double price_balance = 0, price_estimation = 0;

                // Numbers are normalized by replacing a decimal comma with a dot and parsing with
                // the invariant culture; for example "1250,75" becomes 1250.75. Empty or null
                // values leave the default 0.
                if (movable.ContainsKey("total_cost_FU") && movable["total_cost_FU"] != null && movable["total_cost_FU"].ToString() != string.Empty)
                    price_balance = Convert.ToDouble(movable["total_cost_FU"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);

                // When both total_cost_FU and total_cost are present, total_cost is parsed second
                // and its value is the one kept.
                if (movable.ContainsKey("total_cost") && movable["total_cost"] != null && movable["total_cost"].ToString() != string.Empty)
                    price_balance = Convert.ToDouble(movable["total_cost"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);

                double price_manager = 0;
                if (movable.ContainsKey("total_cost_appraiser") && movable["total_cost_appraiser"] != null && movable["total_cost_appraiser"].ToString() != string.Empty)
                    price_manager = Convert.ToDouble(movable["total_cost_appraiser"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);

                string report_string = string.Empty;
                if (movable.ContainsKey("report_string") && movable["report_string"] != null && movable["report_string"].ToString() != string.Empty)
                    report_string = (string)movable["report_string"];

                string inventory_report = string.Empty; 
                if (movable.ContainsKey("inventory_report") && movable["inventory_report"] != null && movable["inventory_report"].ToString() != string.Empty)
                    inventory_report = (string)movable["inventory_report"];

                // Required keys: a missing "group" or "name" throws KeyNotFoundException.
                // Convert.ToInt32 maps a null group to 0.
                int group = Convert.ToInt32(movable["group"]);

                string name = movable["name"].ToString();

                List<Dictionary<string, object>> objitems = new List<Dictionary<string, object>>();
                // Collects every Mortgagee entry whose id, compared as a string, equals this
                // item's mortgageeId. Usually this is zero or one entry, but duplicates in the
                // array are all kept.
                foreach (Object mortgage in mortgagee)
                {
                    Dictionary<string, object> memberinfo = (Dictionary<string, object>)mortgage;
                    if (movable.ContainsKey("mortgageeId") && movable["mortgageeId"] != null && memberinfo["id"].ToString() == movable["mortgageeId"].ToString())
                    {
                        objitems.Add(memberinfo);
                    }
                }
                Dictionary<string, object> moveableObject = new Dictionary<string, object>();
                // Mutates the parsed item so the serialized JSON carries the matched mortgagee
                // entries. Dictionary.Add throws if the item already has a "mortgagee" key.
                movable.Add("mortgagee", objitems);
                moveableObject = (Dictionary<string, object>)movable;
                string json = _json.Serialize(moveableObject);


                bool hasMortgagee = false;
                // The deposit flag depends only on a non-empty mortgageeId, whether or not a
                // matching mortgagee entry was found.
                if (movable.ContainsKey("mortgageeId") && movable["mortgageeId"] != null && movable["mortgageeId"].ToString() != string.Empty)
                    hasMortgagee = true;
                
                bool objectIsSale = false;
                // The direct cast to bool requires a JSON boolean; a string such as "true" would
                // throw here and abort the migration.
                if (movable.ContainsKey("object_is_sale") && movable["object_is_sale"] != null && movable["object_is_sale"].ToString() != string.Empty)
                {
                    objectIsSale = (bool)movable["object_is_sale"];
                }

                double objectSaleValue = 0;
                if (movable.ContainsKey("object_sale_value") && movable["object_sale_value"] != null && movable["object_sale_value"].ToString() != string.Empty)
                {
                    objectSaleValue = Convert.ToDouble(movable["object_sale_value"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);
                }

                bool object_not_in_KM = false;
                // Unlike object_is_sale, a value that cannot be cast to bool, including null, is
                // swallowed and leaves the flag false. It is passed on as item_exclude.
                if (movable.ContainsKey("object_not_in_KM"))
                {
                    try
                    {
                        object_not_in_KM = (bool)movable["object_not_in_KM"];
                    }
                    catch
                    {
                    }
                }

                DateTime objectSaleDate = new DateTime();
                object val = null;
                // Accepts either spelling of the contract-date key. If the first key exists, even
                // with a null value, the second is not consulted because of short-circuit
                // evaluation.
                if (movable.TryGetValue("object_sale_data_dogovor", out val) || movable.TryGetValue("object_sale_date_dogovor", out val))
                    if (val != null && !string.IsNullOrEmpty(val.ToString()))
                    {
                        try
                        {
                            // Parsed with the current culture. An unparsable date is logged and
                            // the default DateTime is kept instead of failing the migration.
                            objectSaleDate = Convert.ToDateTime(val.ToString());
                        }
                        catch (Exception exp)
                        {
                            log.ErrorFormat("Ошибка при получении даты продажи объекта ИГ: {0},\r\nЗначение: {1}", exp, val.ToString());
                        }
                    }

                string objectSaleContractNumber = string.Empty;
                if (movable.ContainsKey("object_sale_number_dogovor") && movable["object_sale_number_dogovor"] != null && movable["object_sale_number_dogovor"].ToString() != string.Empty)
                    objectSaleContractNumber = movable["object_sale_number_dogovor"].ToString();

                // group + 1 shifts the JSON's 0-based group to the 1-based system group number. No
                // group_id is passed, so this path relies on group + 1 being at most 8; otherwise
                // new Guid("") in AddItemListRow throws.
                itemList = AddItemListRow(itemList, manprocId, price_estimation, price_balance, price_manager, name, report_string, group + 1, inventory_report, json, (i + 1), hasMortgagee, objectIsSale, objectSaleValue, objectSaleDate, objectSaleContractNumber, object_not_in_KM);

                // The row is attached only after it is fully filled, so the Added row carries
                // final values.
                itemListDs.ItemList.AddItemListRow(itemList);
            }

            return itemListDs;
        }

        /// <summary>
        /// Добавление "Остальное"
        /// </summary>
        /// <param name="itemListDs"></param>
        /// <param name="manprocId"></param>
        /// <param name="immovable"></param>
        /// <returns></returns>
        private ItemList32100DS add(ItemList32100DS itemListDs, Guid manprocId, object[] immovable)
        {
            // Overload for account and cash entries. It reads only balance, report_string,
            // inventory_report, group and name, leaves the sale, deposit and exclude flags at
            // their defaults, and serializes the item unchanged.
            for (int i = 0; i < immovable.Length; i++)
            {
                IDictionary<string, object> movable = (IDictionary<string, object>)immovable[i];
                ItemList32100DS.ItemListRow itemList = AddItemListRow(itemListDs);
                // price_permane and price_estimation stay 0 throughout, so only the balance value
                // carries data.
                double price_balance = 0, price_estimation = 0, price_permane = 0;

                // Same comma-to-dot invariant parsing as above; an absent or empty balance yields
                // 0.
                if (movable.ContainsKey("balance") && movable["balance"] != null && movable["balance"].ToString() != string.Empty)
                    price_balance = Convert.ToDouble(movable["balance"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);

                string report_string = string.Empty;
                if (movable.ContainsKey("report_string") && movable["report_string"] != null && movable["report_string"].ToString() != string.Empty)
                    report_string = (string)movable["report_string"];

                string inventory_report = string.Empty;
                if (movable.ContainsKey("inventory_report") && movable["inventory_report"] != null && movable["inventory_report"].ToString() != string.Empty)
                    inventory_report = (string)movable["inventory_report"];

                int group = Convert.ToInt32(movable["group"]);

                string name = movable["name"].ToString();
                // An empty name is replaced with the cash label so the row still has a display
                // name; a null name would already have thrown on ToString above.
                if (name == "")
                    name = "Наличные денежные средства";

                // Unlike the other overloads, no "mortgagee" key is added, so the stored JSON is
                // the item as it was parsed.
                string json = _json.Serialize(movable);

                // Like the four-argument overload, no group_id is passed, so group + 1 must be at
                // most 8.
                itemList = AddItemListRow(itemList, manprocId, price_permane, price_balance, price_estimation, name, report_string, group + 1, inventory_report, json, (i + 1));

                itemListDs.ItemList.AddItemListRow(itemList);
            }

            return itemListDs;
        }

        /// <summary>
        /// Fills a detached row with every ItemList column the insert needs and returns the same
        /// row. Groups 1 to 8 map to system group ids, and larger numbers require group_id to be a
        /// GUID string. Fields not set here keep the dataset's column defaults.
        /// </summary>
        private ItemList32100DS.ItemListRow AddItemListRow(
            ItemList32100DS.ItemListRow itemList,
            Guid manprocId,
            double price_balance,
            double price_manager,
            double price_estimation,
            string name,
            string report_string,
            int group,
            string inventory_report,
            string json,
            int item_number,
            bool item_deposit = false,
            bool item_sold = false,
            double price_sold = 0,
            DateTime date_sold = new DateTime(),
            string sold_contract_number = "",
            bool item_exclude = false,
            string group_id = ""
            )
        {
            itemList.manproc_id = manprocId;
            // Replaces the item_id assigned when the row was created, so the id from the
            // single-argument AddItemListRow never reaches the database.
            itemList.item_id = Guid.NewGuid();
            // The int is cast to DBCommon.SystemPersonalItemGroups to get the fixed group id;
            // values above 8 must come with a resolved group_id string.
            if (group <= 8)
                itemList.group_id = DBCommon.GetPersonalItemGroupId((DBCommon.SystemPersonalItemGroups)group);
            else
                itemList.group_id = new Guid(group_id); 
            itemList.item_number = item_number;
            itemList.json = json;
            // Matches the 255-character size of the @name insert parameter; a 300-character name
            // keeps its first 255 characters.
            if (!string.IsNullOrEmpty(name) && name.Length > 255)
            {
                name = name.Substring(0, 255);
            }
            itemList.name = name;
            itemList.price_balance = price_balance;
            itemList.price_estimation = price_estimation;
            // price_permanent is always written as 0 here, regardless of the values passed in.
            itemList.price_permanent = 0;
            itemList.price_manager = price_manager;
            itemList.item_sold = item_sold;
            itemList.price_sold = price_sold;
            // The sale date is stored only for sold items; otherwise date_sold stays at the row's
            // default.
            if (item_sold)
                itemList.date_sold = date_sold;
            itemList.sold_contract_number = sold_contract_number;
            itemList.item_exclude = item_exclude;
            itemList.item_deposit = item_deposit;
            itemList.is_canceled = false;
            // item_sum mirrors whatever was passed as price_balance.
            itemList.item_sum = price_balance;
            itemList.is_write_off = false;
            itemList.tag = 0;
            itemList.has_pinned_file = false;
            itemList.report_string = report_string;
            // Marks the row as migrated citizen property, matching the is_personal column in the
            // insert.
            itemList.is_personal = true;
            itemList.inventory_report = inventory_report;
            return itemList;
        }

        /// <summary>
        /// Row-level conversion for items that may belong to a custom group. It reads prices and
        /// text through dictionary helpers and resolves group_id for groups above 7. It embeds
        /// matched mortgagees into the item JSON and collects the sale, deposit and exclusion
        /// fields before delegating to AddItemListRow. The item dictionary is modified in place.
        /// </summary>
        private ItemList32100DS.ItemListRow add(ItemList32100DS.ItemListRow itemList, Guid manprocId, IDictionary<string, object> item, object[] mortgagee, int item_number, AccountDS accountDs, ItemGroupDS groupDs)
        {
            try
            {
                double price_balance = item.GetDouble("cost");
                double price_permanent = item.GetDouble("cost_FU");
                double price_estimation = item.GetDouble("cost_appraiser");
                string name = item.GetString("name");
                string report_string = item.GetString("report_string");
                int group = item.GetInt("group");
                string inventory_report = item.GetString("inventory_report"); 
                string groupId = string.Empty;

                // Group numbers above 7 become above 8 after the + 1 below, so AddItemListRow will
                // read groupId instead of the system group table.
                if (group > 7)
                {
                    if (item.ContainsKey("group_id") && item["group_id"] != null && item["group_id"].ToString() != string.Empty)
                    {
                        // The JSON group_id is expected to be an AccountCategory id; a value that
                        // is not a GUID string makes new Guid throw.
                        var accCat = accountDs.AccountCategory.Where(d => d.category_id == new Guid(item["group_id"].ToString())).FirstOrDefault();
                        if (accCat == null)
                        {
                            // An unknown category id falls back to the shared "other objects"
                            // group, and the flag makes update insert that group.
                            item["group_id"] = groupRow.group_id;
                            groupId = groupRow.group_id.ToString();
                            newItemGroup = true;
                        }
                        else
                        {
                            // Known categories are matched to an existing custom ItemGroup by
                            // exact name equality with the category name. The JSON is rewritten to
                            // hold the ItemGroup id instead of the category id.
                            var itemGroup = groupDs.ItemGroup.Where(d => d.name == accCat.category_name).FirstOrDefault();
                            item["group_id"] = itemGroup.group_id;
                            groupId = itemGroup.group_id.ToString();
                        }
                    }
                    else
                    {
                        // Items with a high group number but no group_id also land in the fallback
                        // group.
                        item["group_id"] = groupRow.group_id;
                        groupId = groupRow.group_id.ToString();
                        newItemGroup = true;
                    }

                }

                List<Dictionary<string, object>> objitems = new List<Dictionary<string, object>>();
                // Same mortgagee matching as in the four-argument overload: entries are compared
                // by string form of id and mortgageeId.
                foreach (Object mortgage in mortgagee)
                {
                    Dictionary<string, object> memberinfo = (Dictionary<string, object>)mortgage;
                    if (item.ContainsKey("mortgageeId") && item["mortgageeId"] != null && memberinfo["id"].ToString() == item["mortgageeId"].ToString())
                    {
                        objitems.Add(memberinfo);
                    }
                }
                Dictionary<string, object> moveableObject = new Dictionary<string, object>();
                // Adds the matched list to the item before serialization. Dictionary.Add throws if
                // the key already exists, so each item dictionary can pass through here only once.
                item.Add("mortgagee", objitems);
                moveableObject = (Dictionary<string, object>)item;
                string json = _json.Serialize(moveableObject);

                bool hasMortgagee = false;
                // Deposit flag is driven solely by a non-empty mortgageeId.
                if (item.ContainsKey("mortgageeId") && item["mortgageeId"] != null && item["mortgageeId"].ToString() != string.Empty)
                    hasMortgagee = true;

                bool objectIsSale = false;
                if (item.ContainsKey("object_is_sale") && item["object_is_sale"] != null && item["object_is_sale"].ToString() != string.Empty)
                    objectIsSale = (bool)item["object_is_sale"];

                double objectSaleValue = 0;
                if (item.ContainsKey("object_sale_value") && item["object_sale_value"] != null && item["object_sale_value"].ToString() != string.Empty)
                    objectSaleValue = Convert.ToDouble(item["object_sale_value"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);

                DateTime objectSaleDate = new DateTime();
                object val = null;
                // Either key spelling is accepted, with the first found key winning even when its
                // value is null.
                if (item.TryGetValue("object_sale_data_dogovor", out val) || item.TryGetValue("object_sale_date_dogovor", out val))
                    if (val != null && !string.IsNullOrEmpty(val.ToString()))
                    {
                        try
                        {
                            objectSaleDate = Convert.ToDateTime(val.ToString());
                        }
                        catch (Exception exp)
                        {
                            log.ErrorFormat("Ошибка при получении даты продажи объекта ИГ: {0},\r\nЗначение: {1}", exp, val.ToString());
                        }
                    }

                string objectSaleContractNumber = string.Empty;
                if (item.ContainsKey("object_sale_number_dogovor") && item["object_sale_number_dogovor"] != null && item["object_sale_number_dogovor"].ToString() != string.Empty)
                    objectSaleContractNumber = item["object_sale_number_dogovor"].ToString();

                bool object_not_in_KM = false;
                // Cast failures are ignored, so only a real JSON boolean can set the exclusion
                // flag.
                if (item.ContainsKey("object_not_in_KM"))
                {
                    try
                    {
                        object_not_in_KM = (bool)item["object_not_in_KM"];
                    }
                    catch
                    {
                    }
                }

                // groupId is empty for groups up to 7, which is fine because AddItemListRow only
                // parses it when group + 1 exceeds 8.
                itemList = AddItemListRow(itemList, manprocId, price_balance, price_permanent, price_estimation, name, report_string, group + 1, inventory_report, json, item_number, hasMortgagee, objectIsSale, objectSaleValue, objectSaleDate, objectSaleContractNumber, object_not_in_KM, groupId);

                return itemList;
            }
            catch(Exception exp)
            {
                throw exp;
            }
        }

        /// <summary>
        /// Получение всех объектов имущества гражданина.
        /// </summary>
        /// <param name="connection">Соединение с БД.</param>
        /// <param name="trans">Транзакция.</param>
        /// <returns>Объекты имущества.</returns>
        private PersonalItemDS GetPersonalItem(IDbConnection connection, IDbTransaction trans)
        {
            // Reads the whole table, with no filtering, into memory in one pass.
            string query = @"SELECT * FROM PersonalItem";

            try
            {
                using (IDbCommand sqlCommand = connection.CreateCommand())
                {
                    sqlCommand.CommandText = query;
                    sqlCommand.Transaction = trans;

                    var ds = new PersonalItemDS();
                    var data = connection.GetAdapter();
                    data.SelectCommand = sqlCommand;
                    // Maps the adapter's default "Table" result to the typed PersonalItem table so
                    // Fill populates it.
                    data.TableMappings.Add("Table", "PersonalItem");
                    data.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new BOException(@"Ошибка при получении объектов имущества гражданина", ex);
            }
        }


        private ItemGroupDS GetItemGroup(IDbConnection connection, IDbTransaction trans)
        {
            // Only custom groups flagged as personal-property groups are candidates for the
            // category-name lookup.
            const string query = @"SELECT * FROM ItemGroup WHERE iscustom AND is_personal_property_group";

            try
            {
                using (var sqlCommand = connection.CreateCommand())
                {
                    sqlCommand.CommandText = query;
                    sqlCommand.Transaction = trans;
                    var data = connection.GetAdapter();
                    data.SelectCommand = sqlCommand;
                    data.TableMappings.Add("Table", "ItemGroup");
                    var ds = new ItemGroupDS();
                    data.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new BOException(@"Ошибка при получении списка групп.", ex);
            }

        }

        /// <summary>
        /// Holds only the fallback group row built in memory; update passes this dataset, not the
        /// loaded one, to AddItemGroup.
        /// </summary>
        private ItemGroupDS groupDs;
        /// <summary>
        /// Created once per instance; row-level add uses its group_id for items without a
        /// resolvable category.
        /// </summary>
        private ItemGroupDS.ItemGroupRow groupRow;
        /// <summary>
        /// Установка группы объектов ИГ
        /// </summary>
        private ItemGroupDS.ItemGroupRow SetGroupAllMovable(IDbConnection connection, IDbTransaction updateTrans)
        {
            // Lazy creation keeps a single fallback group with a single GUID no matter how often
            // this is called, so every item that falls back shares one group_id.
            if(groupRow == null)
            {
                groupDs = new ItemGroupDS();
                // Row creation goes through ItemGroupBO so the row starts from that helper's
                // defaults before the fields below are set.
                groupRow = ItemGroupBO.NewItemGroupRow(groupDs);

                groupRow.name = "Иные объекты имущества гражданина";
                groupRow.group_id = Guid.NewGuid();
                groupRow.group_type = 0;
                groupRow.iscustom = true;
                groupRow.is_personal_property_group = true;
                groupRow.kind = 0;
                groupRow.showall = false;

                // Adding the row marks it Added, which lets AddItemGroup's DataAdapter.Update
                // insert it.
                groupDs.ItemGroup.AddItemGroupRow(groupRow);
            }

            return groupRow;
        }

        /// <summary>
        /// Запись группы ИГ в БД
        /// </summary>
        /// <param name="connection">Соединение с БД.</param>
        /// <param name="trans">Транзакция.</param>
        /// <param name="groupDs">Список групп.</param>
        private void AddItemGroup(IDbConnection connection, IDbTransaction trans, ItemGroupDS groupDs)
        {
            // Parameters are bound by source column, so each Added row in the dataset supplies its
            // own values during Update.
            StringBuilder addItemGroupQuery = new StringBuilder();
            addItemGroupQuery.Append("INSERT INTO ItemGroup(group_id, name, showall, iscustom, group_type, manproc_id, author, kind, parent_group_id, report_order_by, is_personal_property_group)");
            addItemGroupQuery.Append(" VALUES (@group_id, @name, @showall, @iscustom, @group_type, @manproc_id, @author, @kind, @parent_group_id, @report_order_by, @is_personal_property_group)");

            try
            {
                using (var sqlCommand = connection.CreateCommand())
                {
                    sqlCommand.CommandText = addItemGroupQuery.ToString();
                    sqlCommand.Transaction = trans;
                    sqlCommand.AddParameterWithoutValue("@group_id", System.Data.DbType.Guid, 0, "group_id");
                    sqlCommand.AddParameterWithoutValue("@name", DbType.String, 255, "name");
                    sqlCommand.AddParameterWithoutValue("@showall", DbType.Boolean, 2, "showall");
                    sqlCommand.AddParameterWithoutValue("@iscustom", DbType.Boolean, 2, "iscustom");
                    sqlCommand.AddParameterWithoutValue("@group_type", DbType.Int32, 0, System.Data.ParameterDirection.Input, false, Convert.ToByte(10), Convert.ToByte(0), "group_type", System.Data.DataRowVersion.Original);
                    sqlCommand.AddParameterWithoutValue("@manproc_id", System.Data.DbType.Guid, 0, "manproc_id");
                    sqlCommand.AddParameterWithoutValue("@author", System.Data.DbType.Guid, 0, "author");
                    sqlCommand.AddParameterWithoutValue("@kind", DbType.Int32, 0, "kind");
                    sqlCommand.AddParameterWithoutValue("@parent_group_id", System.Data.DbType.Guid, 0, "parent_group_id");
                    sqlCommand.AddParameterWithoutValue("@report_order_by", DbType.Int32, 0, "report_order_by");
                    sqlCommand.AddParameterWithoutValue("@is_personal_property_group", DbType.Boolean, 2, "is_personal_property_group");

                    // Only InsertCommand is set, so the Update below handles Added rows; the
                    // single fallback row is the only one expected.
                    var data = connection.GetAdapter();
                    data.InsertCommand = sqlCommand;
                    data.TableMappings.Add("Table", "ItemGroup");
                    // Runs inside the caller's transaction through the command's Transaction
                    // property, so it rolls back with the rest of the migration.
                    data.Update(groupDs);
                }
            }
            catch(Exception exp)
            {
                throw new BOException(@"Ошибка при создании новой группы.", exp);
            }
        }

        /// <summary>
        /// Получение списка категорий указанного типа.
        /// </summary>
        /// <param name="connection">Подключение.</param>
        /// <param name="trans">Транзакция.</param>
        /// <param name="categoryType">Тип категории.</param>
        /// <returns>Категории.</returns>
        AccountDS GetAccountCategoryList(IDbConnection connection, IDbTransaction trans, string categoryType)
        {
            // Sorting by name does not affect the lookups, which match categories by id.
            string query = "SELECT * FROM AccountCategory WHERE category_type=@category_type ORDER BY category_name";

            try
            {
                using (IDbCommand sqlCommand = connection.CreateCommand())
                {
                    sqlCommand.CommandText = query;
                    sqlCommand.Transaction = trans;
                    // The category type is passed as a parameter; update always asks for "G".
                    sqlCommand.AddWithValue(@"@category_type", categoryType);
                    var ds = new AccountDS();
                    var data = connection.GetAdapter();
                    data.SelectCommand = sqlCommand;
                    data.TableMappings.Add("Table", "AccountCategory");
                    // Fills only the AccountCategory table of the typed dataset, through the
                    // mapping above.
                    data.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new BOException(string.Format(@"Ошибка при получение списка категории типа '{0}'", categoryType), ex);
            }
        }

        /// <summary>
        /// Добавление объекта в табл. ItemList.
        /// </summary>
        /// <param name="connection">Подключение.</param>
        /// <param name="trans">Транзакция.</param>
        /// <param name="dso">Объект для обновления.</param>
        private void AddItemToItemList(IDbConnection connection, IDbTransaction trans, ItemList32100DS dso)
        {
            // Lists every ItemList column. Columns that AddItemListRow does not set, such as
            // inventory_number, quantity or bank, take whatever default the dataset row holds.
            var query = new StringBuilder();
            query.Append("INSERT INTO ItemList (");
            query.Append("item_id, ");
            query.Append("manproc_id, ");
            query.Append("group_id, ");
            query.Append("item_number, ");
            query.Append("name, ");
            query.Append("inventory_number, ");
            query.Append("made_year, ");
            query.Append("quantity, ");
            query.Append("price_balance, ");
            query.Append("price_permanent, ");
            query.Append("price_estimation, ");
            query.Append("price_sold, ");
            query.Append("item_exclude, ");
            query.Append("item_deposit, ");
            query.Append("item_sold, ");
            query.Append("comment, ");
            query.Append("claim_id, ");
            query.Append("date_sold, ");
            query.Append("is_canceled, ");
            query.Append("sold_contract_number, ");
            query.Append("item_sum, ");
            query.Append("valuta, ");
            query.Append("bank, ");
            query.Append("type6, ");
            query.Append("is_write_off, ");
            query.Append("write_off_reason, ");
            query.Append("write_off_date, ");
            query.Append("is_available, ");
            query.Append("at_balance, ");
            query.Append("author, ");
            query.Append("tag, ");
            query.Append("json, ");
            query.Append("has_pinned_file, ");
            query.Append("is_personal, " );
            query.Append("report_string, ");
            query.Append("inventory_report, ");
            query.Append("price_manager ");
            query.Append(") VALUES (");
            query.Append("@item_id, ");
            query.Append("@manproc_id, ");
            query.Append("@group_id, ");
            query.Append("@item_number, ");
            query.Append("@name, ");
            query.Append("@inventory_number, ");
            query.Append("@made_year, ");
            query.Append("@quantity, ");
            query.Append("@price_balance, ");
            query.Append("@price_permanent, ");
            query.Append("@price_estimation, ");
            query.Append("@price_sold, ");
            query.Append("@item_exclude, ");
            query.Append("@item_deposit, ");
            query.Append("@item_sold, ");
            query.Append("@comment, ");
            query.Append("@claim_id, ");
            query.Append("@date_sold, ");
            query.Append("@is_canceled, ");
            query.Append("@sold_contract_number, ");
            query.Append("@item_sum, ");
            query.Append("@valuta, ");
            query.Append("@bank, ");
            query.Append("@type6, ");
            query.Append("@is_write_off, ");
            query.Append("@write_off_reason, ");
            query.Append("@write_off_date, ");
            query.Append("@is_available, ");
            query.Append("@at_balance, ");
            query.Append("@author, ");
            query.Append("@tag, ");
            query.Append("@json, ");
            query.Append("@has_pinned_file, ");
            query.Append("@is_personal, " );
            query.Append("@report_string, ");
            query.Append("@inventory_report, ");
            query.Append("@price_manager) ");

            try
            {
                using (IDbCommand sqlCommand = connection.CreateCommand())
                {
                    sqlCommand.CommandText = query.ToString();
                    sqlCommand.Transaction = trans;
                    // Each parameter names its source column, so DataAdapter.Update takes the
                    // value from the current row for every Added row.
                    sqlCommand.AddParameterWithoutValue(@"@item_id", DbType.Guid, 0, "item_id");
                    sqlCommand.AddParameterWithoutValue(@"@manproc_id", DbType.Guid, 0, "manproc_id");
                    sqlCommand.AddParameterWithoutValue(@"@group_id", DbType.Guid, 0, "group_id");
                    sqlCommand.AddParameterWithoutValue(@"@item_number", DbType.Int64, 0, "item_number");
                    sqlCommand.AddParameterWithoutValue(@"@name", DbType.String, 255, "name");
                    sqlCommand.AddParameterWithoutValue(@"@inventory_number", DbType.String, 50, "inventory_number");
                    sqlCommand.AddParameterWithoutValue(@"@made_year", DbType.Int32, 0, "made_year");
                    sqlCommand.AddParameterWithoutValue(@"@quantity", DbType.Double, 0, "quantity");
                    sqlCommand.AddParameterWithoutValue(@"@price_balance", DbType.Double, 0, "price_balance");
                    sqlCommand.AddParameterWithoutValue(@"@price_permanent", DbType.Double, 0, "price_permanent");
                    sqlCommand.AddParameterWithoutValue(@"@price_estimation", DbType.Double, 0, "price_estimation");
                    sqlCommand.AddParameterWithoutValue(@"@price_sold", DbType.Double, 0, "price_sold");
                    sqlCommand.AddParameterWithoutValue(@"@item_exclude", DbType.Boolean, 2, "item_exclude");
                    sqlCommand.AddParameterWithoutValue(@"@item_deposit", DbType.Boolean, 2, "item_deposit");
                    sqlCommand.AddParameterWithoutValue(@"@item_sold", DbType.Boolean, 2, "item_sold");
                    sqlCommand.AddParameterWithoutValue(@"@comment", DbType.String, 0, "comment");
                    sqlCommand.AddParameterWithoutValue(@"@claim_id", DbType.Guid, 0, "claim_id");
                    sqlCommand.AddParameterWithoutValue(@"@date_sold", DbType.Date, 0, "date_sold");
                    sqlCommand.AddParameterWithoutValue(@"@is_canceled", DbType.Boolean, 2, "is_canceled");
                    sqlCommand.AddParameterWithoutValue(@"@sold_contract_number", DbType.String, 255, "sold_contract_number");
                    sqlCommand.AddParameterWithoutValue(@"@item_sum", DbType.Double, 0, "item_sum");
                    sqlCommand.AddParameterWithoutValue(@"@valuta", DbType.String, 255, "valuta");
                    sqlCommand.AddParameterWithoutValue(@"@bank", DbType.Guid, 0, "bank");
                    sqlCommand.AddParameterWithoutValue(@"@type6", DbType.Int32, 0, "type6");
                    sqlCommand.AddParameterWithoutValue(@"@is_write_off", DbType.Boolean, 2, "is_write_off");
                    sqlCommand.AddParameterWithoutValue(@"@write_off_reason", DbType.String, 255, "write_off_reason");
                    sqlCommand.AddParameterWithoutValue(@"@write_off_date", DbType.Date, 0, "write_off_date");
                    sqlCommand.AddParameterWithoutValue(@"@is_available", DbType.Boolean, 2, "is_available");
                    sqlCommand.AddParameterWithoutValue(@"@at_balance", DbType.Boolean, 2, "at_balance");
                    sqlCommand.AddParameterWithoutValue(@"@author", DbType.Guid, 0, "author");
                    sqlCommand.AddParameterWithoutValue(@"@tag", DbType.Int64, 0, "tag");
                    sqlCommand.AddParameterWithoutValue(@"@json", DbType.String, 0, "json");
                    sqlCommand.AddParameterWithoutValue(@"@has_pinned_file", DbType.Boolean, 0, "has_pinned_file");
                    sqlCommand.AddParameterWithoutValue(@"@is_personal", DbType.Boolean, 0, "is_personal");
                    sqlCommand.AddParameterWithoutValue(@"@report_string", DbType.String, 0, "report_string");
                    sqlCommand.AddParameterWithoutValue(@"@inventory_report", DbType.String, 0, "inventory_report");
                    sqlCommand.AddParameterWithoutValue(@"@price_manager", DbType.Double, 0, "price_manager");

                    // With only InsertCommand configured, Update inserts each Added row of the
                    // mapped ItemList table, one command execution per row.
                    var data = connection.GetAdapter();
                    data.TableMappings.Add("Table", "ItemList");
                    data.InsertCommand = sqlCommand;
                    // All rows from all PersonalItem records are written here in a single call,
                    // within the caller's transaction.
                    data.Update(dso);
                }
            }
            catch (Exception exp)
            {
                throw new BOException("Ошибка при создании нового объекта.", exp);
            }
        }

        /// <summary>
        /// Удаление категории.
        /// </summary>
        /// <param name="connection">Подключение.</param>
        /// <param name="trans">Транзакция.</param>
        /// <param name="categoryId">Идентификатор категории для удаления.</param>
        private void DeleteAccountCategory(IDbConnection connection, IDbTransaction trans, Guid categoryId)
        {
            // Deletes by primary id; a category that is already gone simply affects zero rows.
            string query = "DELETE FROM AccountCategory WHERE category_id=@category_id";

            try
            {
                using (IDbCommand sqlCommand = connection.CreateCommand())
                {
                    sqlCommand.CommandText = query;
                    sqlCommand.Transaction = trans;
                    sqlCommand.AddParameterWithValue(@"@category_id", categoryId, DbType.Guid);
                    // Runs directly instead of through an adapter, one statement per category,
                    // inside the same transaction.
                    sqlCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException(@"Ошибка при удалении категории", ex);
            }
        }


        /// <summary>
        /// Creates a detached row that the add overloads fill and attach later. It does not add the
        /// row to the table itself.
        /// </summary>
        ItemList32100DS.ItemListRow AddItemListRow(ItemList32100DS itemListDs)
        {
            var itemList = itemListDs.ItemList.NewItemListRow();
            // This id is only provisional, because the full AddItemListRow overload assigns a new
            // item_id.
            itemList.item_id = Guid.NewGuid();
            return itemList;
        }
    }
}
