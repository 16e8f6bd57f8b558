/*
 * Builds the text tables that go into generated documents about a person's property items for one
 * procedure, which a Guid identifies. Each public Get...Table method loads the procedure's items
 * through the item DAO and keeps one subset: one fixed group, the custom groups, or every
 * non-excluded item. It orders that subset and hands it to a matching static table generator.
 * Exceptions inside the try are logged, and an empty string is returned instead. The accounts
 * table also appends debtor accounts that no item records yet. PersonalPropertyItemHelper reads
 * fields from an item's ItemInfo JSON, and PersonalPropertyGroupsHelper holds the fixed group ids
 * that the filters key on.
 */
using GARTARO.PersonalProperty.Core.PersonalPropertyDocTables;
using GARTARO.PersonalProperty.Data;
using GARTARO.PersonalProperty.Data.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.PersonalProperty.Core
{
    /// <summary>
    /// Holds one connection and two DAOs built on it. The instance can serve any number of calls,
    /// and each method runs its own queries on that shared connection.
    /// </summary>
    public class PersonalPropertyDocumentParam
    {
        private readonly IDbConnection _conn;
        private readonly IPersonalPropertyItemGroupDAO _groupDAO;
        private readonly IPersonalPropertyItemDAO _itemDAO;
        private static readonly ILog _log = LogManager.GetLogger(typeof(PersonalPropertyDocumentParam));

        /// <summary>
        /// Both DAOs receive the given connection. Nothing here opens or disposes it, so that stays
        /// with the caller.
        /// </summary>
        public PersonalPropertyDocumentParam(IDbConnection conn)
        {
            _conn = conn;
            _groupDAO = new PersonalPropertyItemGroupDAO(conn);
            _itemDAO = new PersonalPropertyItemDAO(conn);
        }

        /// <summary>
        /// This table spans all groups rather than one. Excluded items are dropped, and the rest
        /// are ordered by GroupId so that rows of one group sit together. useThousands goes
        /// straight to the generator.
        /// </summary>
        public string GetPersonalPropertyTableWithManagerPrice(Guid manProcId, bool useThousands)
        {
            string table = string.Empty;
            // GetByManProcId is called outside the try, so an exception it throws reaches the
            // caller unlogged. The Where and OrderBy are deferred and only run inside
            // GenerateTable, where the catch covers them.
            var items = _itemDAO.GetByManProcId(manProcId).Where(i => i.IsExcluded == false).OrderBy(item => item.GroupId);

            try
            {
                table = AppraisalDecisionTableGeneration.GenerateTable(items, useThousands);
            }
            catch (Exception e)
            {
                // After a failure the empty string set above is returned, so the document gets a
                // blank table instead of an exception.
                _log.ErrorFormat("Ошибка при формировании таблицы для документа \"Решение об оценке имущества\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Filters on ACCOUNTS_GROUP, the same group GetInventoryAccountsTable uses, but merges no
        /// debtor accounts. The items reach the cash-table generator in ItemNumber order.
        /// </summary>
        public string GetInventoryAccountsCashTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryAccountsCashTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_GROUP)
                        .OrderBy(item => item.ItemNumber)
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы с объектами имущества гражданина группы \"Наличные денежные средства\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Same pattern for ACCOUNTS_RECEIVABLE_GROUP. A group with no items still reaches the
        /// generator, as an empty sequence.
        /// </summary>
        public string GetInventoryAccountsReceivableTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryAccountsReceivableTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP)
                        .OrderBy(item => item.ItemNumber)
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы с объектами имущества гражданина группы \"Дебиторская задолженность\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Starts from ACCOUNTS_GROUP items in ItemNumber order and merges in debtor accounts not
        /// yet recorded as items before generating.
        /// </summary>
        public string GetInventoryAccountsTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                var items = _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.ACCOUNTS_GROUP)
                        .OrderBy(item => item.ItemNumber);

                // The reassignment compiles because the helper returns IOrderedEnumerable, the
                // same static type as items.
                items = AddInventoryAccountsFromDebtorAccounts(items, manProcId);

                table = InventoryAccountsTableGeneration.GenerateTable(items);
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы с объектами имущества гражданина группы \"Денежные средства на расчетных счетах\": {0}", e);
            }

            return table;
        }


        /// <summary>
        /// Returns the given items plus one new item for each debtor account whose AccountNumber
        /// matches no existing item, numbered after the current maximum. Example: items numbered 1,
        /// 2 and 5 with three debtor accounts, one of them matching, give two new items numbered 6
        /// and 7, and the result runs 1, 2, 5, 6, 7. The new items exist only in memory; nothing is
        /// saved.
        /// </summary>
        private IOrderedEnumerable<PersonalPropertyItem> AddInventoryAccountsFromDebtorAccounts(IEnumerable<PersonalPropertyItem> items, Guid manProcId)
        {
            // Matched accounts are removed from this collection while the items are scanned, so
            // the second loop sees only unmatched ones.
            var debtorAccounts = _itemDAO.GetDebtorAccountsByManprocId(manProcId);
            int itemNumber = 0;

            if (items != null)
            {
                int maxItemNumber = 0;
                foreach (var item in items)
                {
                    // Each item's ItemInfo JSON is read as an AccountItem to get the account
                    // number used for matching.
                    var itemInfo = AccountItem.GetAccountItemFromJson(item.ItemInfo);
                    // Only the first debtor account with that number is removed per item. Two
                    // debtor entries sharing one number therefore need two items to drop both.
                    var dacc = debtorAccounts.FirstOrDefault(a => a.AccountNumber == itemInfo.AccountNumber);
                    if (dacc != null)
                    {
                        debtorAccounts.Remove(dacc);
                    }
                    // Tracks the highest ItemNumber whatever the input order, so new numbers
                    // cannot collide with existing ones.
                    if (maxItemNumber < item.ItemNumber)
                        maxItemNumber = item.ItemNumber;
                }
                // Stays 0 when items is null or empty, so the first new item gets number 1.
                itemNumber = maxItemNumber;
            }

            var accItemsToReport = new List<PersonalPropertyItem>();
            foreach (var account in debtorAccounts)
            {
                // The new item copies the account's own GroupId and serializes the whole account
                // into ItemInfo. ItemNumber is pre-incremented, so the first new item gets max
                // plus 1.
                var accItem = new PersonalPropertyItem
                {
                    Name = account.Name,
                    ReportString = string.Format("Счёт {0}; {1}", account.Name, account.AccountNumber),
                    ItemInfo = JsonConvert.SerializeObject(account),
                    GroupId = account.GroupId,
                    ItemNumber = ++itemNumber,
                    ManProcId = manProcId
                };
                accItemsToReport.Add(accItem);
            }

            // Every new number exceeds all old ones, so the final ordering leaves existing items
            // in place and puts the new ones after them.
            return items.Concat(accItemsToReport).OrderBy(item => item.ItemNumber);
        }


        /// <summary>
        /// Filters on CASH_GROUP and passes the items in ItemNumber order.
        /// </summary>
        public string GetInventoryCashTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryCashTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.CASH_GROUP)
                        .OrderBy(item => item.ItemNumber)
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Ценное имущество\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// This and the remaining group tables call ToList before the generator runs. The filter
        /// and sort are therefore fully evaluated inside the try, and the generator gets a list.
        /// </summary>
        public string GetInventoryImmovableTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryImmovableTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.IMMOVABLE_GROUP)
                        .OrderBy(item => item.ItemNumber)
                        .ToList()
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Недвижимое имущество\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Same pattern for MEANS_GROUP.
        /// </summary>
        public string GetInventoryMeansOfIndividualizationTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryMeansOfIndividualizationTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.MEANS_GROUP)
                        .OrderBy(item => item.ItemNumber)
                        .ToList()
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Недвижимое имущество\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Same pattern for MOVABLE_GROUP.
        /// </summary>
        public string GetInventoryMovableTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryMovableTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.MOVABLE_GROUP)
                        .OrderBy(item => item.ItemNumber)
                        .ToList()
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Движимое имущество\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Puts every item whose group is flagged IsCustom into one table. The generator receives
        /// both the custom group list and the matching items.
        /// </summary>
        public string GetInventoryNewGroupTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                // The IsCustom filter is deferred. GetAll is called once, but the Where runs again
                // over its result for every item checked by Any below, and again when the
                // generator enumerates it.
                var customGroups = _groupDAO.GetAll().Where(g => g.IsCustom);

                var items = _itemDAO.GetByManProcId(manProcId)
                    .Where(i => customGroups.Any(g => g.GroupId == i.GroupId))
                    .OrderBy(item => item.ItemNumber)
                    .ToList();

                table = InventoryNewGroupTableGeneration.GenerateTable(customGroups ,items);
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина в пользовательских группах: {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Same pattern for OTHER_SECURITIES_GROUP.
        /// </summary>
        public string GetInventoryOtherSecuritiesTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventoryOtherSecuritiesTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.OTHER_SECURITIES_GROUP)
                        .OrderBy(item => item.ItemNumber)
                        .ToList()
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Иные ценные бумаги\": {0}", e);
            }

            return table;
        }

        /// <summary>
        /// Same pattern for SHARES_GROUP.
        /// </summary>
        public string GetInventorySharesTable(Guid manProcId)
        {
            string table = string.Empty;

            try
            {
                table = InventorySharesTableGeneration.GenerateTable(
                    _itemDAO.GetByManProcId(manProcId)
                        .Where(i => i.GroupId == PersonalPropertyGroupsHelper.SHARES_GROUP)
                        .OrderBy(item => item.ItemNumber)
                        .ToList()
                );
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Акции и иное участие в коммерческих организациях\": {0}", e);
            }

            return table;
        }
    }

    /// <summary>
    /// Extension methods that read values from an item's ItemInfo JSON. They fall back to false, an
    /// empty string or 0 when a field is missing.
    /// </summary>
    internal static class PersonalPropertyItemHelper
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(PersonalPropertyItemHelper));

        /// <summary>
        /// Lazily keeps the items whose ItemInfo has a top-level field subGroupFieldName whose text
        /// equals subGroupFieldValue exactly and case-sensitively. Missing, null or empty values
        /// and unparsable JSON exclude the item. The JSON is parsed again, and any error logged
        /// again, each time the result is enumerated.
        /// </summary>
        public static IEnumerable<PersonalPropertyItem> GetItemsInSubTroup(this IEnumerable<PersonalPropertyItem> items, string subGroupFieldName, string subGroupFieldValue)
        {
            return items.Where(i =>
            {
                try
                {
                    var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, object>>(i.ItemInfo);
                    if (jsonObj.ContainsKey(subGroupFieldName) && jsonObj.TryGetValue(subGroupFieldName, out var subGroup) && subGroup != null && !string.IsNullOrEmpty(subGroup.ToString()))
                    {
                        return subGroup.ToString() == subGroupFieldValue;
                    }
                }
                catch (Exception e)
                {
                    _log.ErrorFormat("Ошибка при получении объектов определенной подгруппы из группы объектов имущества гражданина: {0}", e);
                }

                return false;
            });
        }

        /// <summary>
        /// Reads a field nested one level down. The value under fieldS is turned back into text,
        /// parsed as a dictionary, and fieldV is read from it. Example: {"Owner":{"Name":"X"}} with
        /// fieldS Owner and fieldV Name yields X. Any failure, including a null value under fieldS,
        /// is logged and gives the empty string.
        /// </summary>
        public static string GetNestedField(this IDictionary<string, object> jsonObj, string fieldS, string fieldV)
        {
            try
            {
                if (jsonObj.ContainsKey(fieldS) && jsonObj.TryGetValue(fieldS, out var objS))
                {
                    var jsonV = JsonConvert.DeserializeObject<Dictionary<string, object>>(objS.ToString());
                    if (jsonV.ContainsKey(fieldV) && jsonV.TryGetValue(fieldV, out var objV) && objV != null && !string.IsNullOrEmpty(objV.ToString()))
                    {
                        return objV.ToString();
                    }
                }
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при получении поля из JSON объекта имущества гражданина: {0}", e);
            }

            return string.Empty;
        }

        /// <summary>
        /// Unlike GetNestedField this has no catch, so a null dictionary throws. Missing, null and
        /// empty values all give the empty string.
        /// </summary>
        public static string GetField(this IDictionary<string, object> jsonObj, string fieldName)
        {
            if (jsonObj.ContainsKey(fieldName) && jsonObj.TryGetValue(fieldName, out var obj) && obj != null && !string.IsNullOrEmpty(obj.ToString()))
            {
                return obj.ToString();
            }

            return string.Empty;
        }

        /// <summary>
        /// Returns 0 when the field is missing, null or unparsable, because TryParse leaves 0 in
        /// doubleField on failure.
        /// </summary>
        public static double GetDoubleField(this IDictionary<string, object> jsonObj, string fieldName)
        {
            double doubleField = 0;
            if (jsonObj.ContainsKey(fieldName) && jsonObj.TryGetValue(fieldName, out var obj) && obj != null)
            {
                // Dots are turned into commas before parsing with the current culture, so the text
                // is read as if the comma were the decimal separator.
                Double.TryParse(obj.ToString().Replace(".", ","), out doubleField);
            }
            
            return doubleField;
        }
    }

    /// <summary>
    /// Fixed ids of the built-in groups; the group filters above and PropertyItemFactory match
    /// items against these values.
    /// </summary>
    public static class PersonalPropertyGroupsHelper
    {
        public static Guid IMMOVABLE_GROUP = Guid.Parse("00000016-0000-0000-0000-000000000000");
        public static Guid MOVABLE_GROUP = Guid.Parse("00000017-0000-0000-0000-000000000000");
        public static Guid ACCOUNTS_GROUP = Guid.Parse("00000018-0000-0000-0000-000000000000");
        public static Guid SHARES_GROUP = Guid.Parse("00000019-0000-0000-0000-000000000000");
        public static Guid OTHER_SECURITIES_GROUP = Guid.Parse("0000001A-0000-0000-0000-000000000000");
        public static Guid CASH_GROUP = Guid.Parse("0000001B-0000-0000-0000-000000000000");
        public static Guid ACCOUNTS_RECEIVABLE_GROUP = Guid.Parse("0000001C-0000-0000-0000-000000000000");
        public static Guid MEANS_GROUP = Guid.Parse("0000001D-0000-0000-0000-000000000000");
    }
}
