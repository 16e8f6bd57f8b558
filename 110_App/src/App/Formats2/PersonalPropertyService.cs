/*
 * Stores, reads and deletes personal-property items and property groups over one shared database
 * connection, and writes action-log entries for item creates, edits and deletes. Every create
 * method builds a PersonalPropertyItem, serializes it to JSON and passes it to SetLabel. SetLabel
 * numbers the item, trims its name and saves it in its own transaction. Writes each begin a
 * ReadCommitted transaction on the connection, commit on success, and roll back, log and rethrow a
 * wrapped exception on failure. The item and group stores are built on the same connection, so
 * calls that receive the transaction run inside it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using PersonalPropertyReports;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using log4net;
namespace App.Formats2
{
    /// <summary>
    /// Exposes item and group operations for one connection and one acting user.
    /// </summary>
    public class PersonalPropertyService : ReportDataReader
    {
        #region Fields
        /// <summary>
        /// One static logger for the class; every catch block except DeleteGroup's writes its error
        /// here before rethrowing.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(PersonalPropertyService));

        /// <summary>
        /// Shared by both stores and by every transaction begun in this class, so the store calls
        /// that receive a transaction run on the connection it was begun on.
        /// </summary>
        private readonly IDbConnection _connection;

        /// <summary>
        /// Item store used for counting, saving, loading and deleting items.
        /// </summary>
        private readonly IPropertyStore _propertyManager;

        /// <summary>
        /// Group store used for listing, inserting, reading and updating property groups.
        /// </summary>
        private readonly IPropertyGroupStore _propertyGroupManager;

        /// <summary>
        /// Passed to every action-log write as the user who made the change.
        /// </summary>
        private readonly Guid _currentUserGuid;
        #endregion

        #region .ctor
        /// <summary>
        /// The user id is optional; both stores are created here from the given connection rather
        /// than injected.
        /// </summary>
        public PersonalPropertyService(IDbConnection connection, Guid currentUserGuid = new Guid())
        {
            _connection = connection;
            _propertyGroupManager = new PersonalPropertyGroupRepository(connection);
            _propertyManager = new PersonalPropertyRepository(connection);
            _currentUserGuid = currentUserGuid;
        }
        #endregion

        #region Члены ReportDataReader

        /// <summary>
        /// Takes an item as JSON, gives it the next item number within its process, saves it and
        /// returns it with the new ItemId. All the Create methods end here.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyItem SetLabel(string json)
        {
            OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item = (
                JsonConvert.DeserializeObject<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem>(json));
            // An empty ManProcId is rejected before any count or save, so nothing is written for
            // an item without a process.
            if (item.ManProcId == System.Guid.Empty)
            {
                throw new ArgumentNullException("EMPTY GUID!");
            }
            // Numbering is count plus one: if the process already has 3 items, the new one gets
            // ItemNumber 4.
            int num = _propertyManager.CountFor(item.ManProcId);
            item.ItemNumber = num + 1;
            // Names over 255 characters are cut to their first 255; null or shorter names pass
            // unchanged.
            if (!string.IsNullOrEmpty(item.Name) && item.Name.Length > 255)
            {
                item.Name = item.Name.Substring(0, 255);
            }
            // ItemInfo is read as a sale record only to compute the flag passed to Save. This
            // parse happens before the transaction, so its errors are not wrapped by this method's
            // catch.
            PersonalPropertySale personalPropertySale = JsonConvert.DeserializeObject<PersonalPropertySale>(item.ItemInfo);
            // Set to true only when the sale record's mortgagee item has a non-empty name.
            bool flag = false;
            if (!string.IsNullOrEmpty(personalPropertySale.MortgageeItem.Name))
            {
                flag = true;
            }
            using (IDbTransaction dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    // Save runs inside the transaction and returns the new item's id.
                    Guid guid = _propertyManager.Save(item, dbTransaction, flag);
                    dbTransaction.Commit();
                    // The id is copied onto the returned item only after the commit succeeds.
                    item.ItemId = guid;
                    // The action log is written after commit with no previous item, as a create
                    // record.
                    PersonalPropertyLogger.WriteActionRecord(_connection, _currentUserGuid, global::OBVEVO.Domain.Logs.ActionType.CreateRecord, item, null);
                }
                catch (Exception ex)
                {
                    if (dbTransaction != null)
                    {
                        dbTransaction.Rollback();
                    }
                    // The error is logged and then rethrown wrapped, with the original as the
                    // inner exception.
                    log.ErrorFormat("Error add personal property item {0}", ex);
                    throw new Exception("Error add personal property item", ex);
                }
            }
            return item;
        }
        /// <summary>
        /// Fills ManProcId from the argument only when the JSON lacks one; a ManProcId already in
        /// the JSON wins.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyItem CreateItemForProcess(Guid manProcId, string json)
        {
            OBVEVO.Domain.PersonalProperty.PersonalPropertyItem personalPropertyItem = (
                JsonConvert.DeserializeObject<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem>(json));
            if (personalPropertyItem.ManProcId == System.Guid.Empty)
            {
                personalPropertyItem.ManProcId = manProcId;
            }
            // The item goes back to JSON because SetLabel only accepts JSON input.
            string json2 = JsonConvert.SerializeObject(personalPropertyItem);
            return SetLabel(json2);
        }
        /// <summary>
        /// Builds a placeholder account-group item marked as excluded. Its price and balance both
        /// come from the priceByManager text.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyItem CreateExcludedItem(Guid manProcId, string priceByManager, string conclusion)
        {
            try
            {
                // double.Parse follows the current culture; text that does not parse throws and
                // ends up in the catch below as a wrapped error.
                OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item = new OBVEVO.Domain.PersonalProperty.PersonalPropertyItem
                {
                    GroupId = global::Dialogs2.GroupIds.AccountGroupId,
                    ManProcId = manProcId,
                    InventoryReport = string.Empty,
                    IsExcluded = true,
                    Name = "Нет имущества",
                    PriceByManager = double.Parse(priceByManager),
                    ReportString = "Иное имущество отсутствует",
                    ReasonForExcluded = "",
                    ItemInfo = JsonConvert.SerializeObject((object)new AccountItem
                    {
                        // An empty conclusion falls back to the same fixed text used for the item
                        // name.
                        InventoryReport = string.Empty,
                        AccountItemSubGroup = 1,
                        DateOpening = "",
                        OwnershipType = "",
                        AccountNumber = "",
                        Address = new AddressEng(),
                        Balance = priceByManager,
                        CurrencyName = "РУБ",
                        Description = string.IsNullOrEmpty(conclusion) ? "Нет имущества" : conclusion,
                        GroupId = global::Dialogs2.GroupIds.AccountGroupId,
                        IsExcluded = true,
                        ItemType = "Прочее",
                        Name = "Нет имущества",
                        ReportString = "Иное имущество отсутствует"
                    })
                };
                // Any failure in SetLabel, including a missing process id, is logged again here
                // and wrapped a second time.
                return SetLabel(JsonConvert.SerializeObject(item));
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error add empty personal property item {0}", ex);
                throw new Exception("Error add empty personal property item", ex);
            }
        }
        /// <summary>
        /// Wraps an immovable item in the immovable group with a zero manager price. The item's
        /// ReportString fills both the report and inventory text.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyItem CreateImmovableItem(Guid manProcId, ImmovableItem immovableItem)
        {
            try
            {
                // The whole immovable item is serialized into ItemInfo, so SetLabel's sale parse
                // reads that JSON.
                OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item = new OBVEVO.Domain.PersonalProperty.PersonalPropertyItem
                {
                    GroupId = global::Dialogs2.GroupIds.ImmovableGroupId,
                    ManProcId = manProcId,
                    InventoryReport = immovableItem.ReportString,
                    IsExcluded = false,
                    Name = immovableItem.Name,
                    PriceByManager = 0.0,
                    ReportString = immovableItem.ReportString,
                    ReasonForExcluded = "",
                    ItemInfo = JsonConvert.SerializeObject(immovableItem)
                };
                // Errors from building or saving are logged and wrapped with the immovable-item
                // message.
                return SetLabel(JsonConvert.SerializeObject(item));
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error add immovable item {0}", ex);
                throw new Exception("Error add immovable item", ex);
            }
        }
        /// <summary>
        /// Computes missing report and inventory strings before wrapping, so the serialized
        /// ItemInfo carries them.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyItem CreateMovableItem(Guid manProcId, MovableItem movableItem)
        {
            // These fills run outside the try block, so an error in them reaches the caller
            // unwrapped.
            if (string.IsNullOrEmpty(movableItem.ReportString))
            {
                movableItem.ReportString = movableItem.GetReportString();
            }
            if (string.IsNullOrEmpty(movableItem.InventoryReport))
            {
                movableItem.InventoryReport = movableItem.GetInventoryReportyString();
            }
            try
            {
                // The outer InventoryReport takes the movable item's ReportString. The computed
                // inventory text lives only inside ItemInfo.
                OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item = new OBVEVO.Domain.PersonalProperty.PersonalPropertyItem
                {
                    GroupId = global::Dialogs2.GroupIds.MovableGroupId,
                    ManProcId = manProcId,
                    InventoryReport = movableItem.ReportString,
                    IsExcluded = false,
                    Name = "Иное имущество",
                    PriceByManager = 0.0,
                    ReportString = movableItem.ReportString,
                    ReasonForExcluded = "",
                    ItemInfo = JsonConvert.SerializeObject(movableItem)
                };
                // Saved through SetLabel, which assigns the item number and id.
                return SetLabel(JsonConvert.SerializeObject(item));
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error add movable item {0}", ex);
                throw new Exception("Error add movable item", ex);
            }
        }
        /// <summary>
        /// Like CreateMovableItem, but the report string also becomes the item name and the Balance
        /// text becomes the manager price.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyItem CreateAccountItem(Guid manProcId, AccountItem accountItem)
        {
            // The missing strings are filled outside the try block, so errors here reach the
            // caller unwrapped.
            if (string.IsNullOrEmpty(accountItem.ReportString))
            {
                accountItem.ReportString = accountItem.GetReportString();
            }
            if (string.IsNullOrEmpty(accountItem.InventoryReport))
            {
                accountItem.InventoryReport = accountItem.GetInventoryReportyString();
            }
            try
            {
                // double.Parse on Balance throws for empty or non-numeric text; the catch logs it
                // and wraps it.
                OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item = new OBVEVO.Domain.PersonalProperty.PersonalPropertyItem
                {
                    GroupId = global::Dialogs2.GroupIds.AccountGroupId,
                    ManProcId = manProcId,
                    InventoryReport = accountItem.ReportString,
                    IsExcluded = false,
                    Name = accountItem.ReportString,
                    PriceByManager = double.Parse(accountItem.Balance),
                    ReportString = accountItem.ReportString,
                    ReasonForExcluded = "",
                    ItemInfo = JsonConvert.SerializeObject(accountItem)
                };
                // Saved through SetLabel.
                return SetLabel(JsonConvert.SerializeObject(item));
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error add account item {0}", ex);
                throw new Exception("Error add account item", ex);
            }
        }
        /// <summary>
        /// Returns the item store's LoadAll result for the process. Errors are logged and replaced
        /// with a new exception that carries no inner exception.
        /// </summary>
        public IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> GetItems(Guid manProcId)
        {
            try
            {
                return _propertyManager.LoadAll(manProcId);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error get all personal property items {0}", ex);
                throw new Exception("Error get all personal property items");
            }
        }
        /// <summary>
        /// Same as GetItems but uses the store's LoadList.
        /// </summary>
        public IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> GetItemsByManProc(Guid manProcId)
        {
            try
            {
                return _propertyManager.LoadList(manProcId);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error get all personal property items {0}", ex);
                throw new Exception("Error get all personal property items");
            }
        }
        /// <summary>
        /// Loads every item of the process with LoadAll and filters by GroupId in memory. An
        /// unknown group gives an empty list.
        /// </summary>
        public IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> GetItemsByGroup(Guid manProcId, Guid groupId)
        {
            try
            {
                return _propertyManager.
                LoadAll(manProcId).
                Where(item => item.GroupId == groupId).ToList();
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error get all items for edit {0}", ex);
                throw new Exception("Error get all personal property items");
            }
        }
        /// <summary>
        /// Applies an edited item in one transaction, then logs it against oldItem. It returns true
        /// or throws.
        /// </summary>
        public bool UpdateItem(OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item, OBVEVO.Domain.PersonalProperty.PersonalPropertyItem oldItem = null)
        {
            // A null InventoryReport is stored as an empty string.
            if (string.IsNullOrEmpty(item.InventoryReport))
            {
                item.InventoryReport = string.Empty;
            }
            // Uses the same 255-character name cut as SetLabel.
            if (!string.IsNullOrEmpty(item.Name) && item.Name.Length > 255)
            {
                item.Name = item.Name.Substring(0, 255);
            }
            // The mortgagee flag is derived the same way as on create, before the transaction
            // opens.
            PersonalPropertySale personalPropertySale = JsonConvert.DeserializeObject<PersonalPropertySale>(item.ItemInfo);
            bool flag = false;
            if (!string.IsNullOrEmpty(personalPropertySale.MortgageeItem.Name))
            {
                flag = true;
            }
            // Exists and the optional DeleteAll share this transaction, so one commit applies
            // both.
            using (IDbTransaction dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    _propertyManager.Exists(item, dbTransaction, flag);
                    // DeleteAll on the item's id runs only for items not owned by the mortgagee.
                    if (!item.OwnedByMortgagee)
                    {
                        this._propertyManager.DeleteAll(item.ItemId, dbTransaction);
                    }
                    dbTransaction.Commit();
                    // The edit record carries both the new and the previous item; oldItem defaults
                    // to null.
                    PersonalPropertyLogger.WriteActionRecord(_connection, _currentUserGuid, global::OBVEVO.Domain.Logs.ActionType.EditRecord, item, oldItem);
                    return true;
                }
                catch (Exception ex)
                {
                    if (dbTransaction != null)
                    {
                        dbTransaction.Rollback();
                    }
                    log.ErrorFormat("Error edit personal property item {0}", ex);
                    throw new Exception("Error update personal property item");
                }
            }
        }
        /// <summary>
        /// Deletes the row in DeleteItemById's own transaction, then writes a delete record. A
        /// failure in that logging is still reported as an error after the deletion has committed.
        /// </summary>
        public bool DeleteItem(OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item)
        {
            try
            {
                DeleteItemById(item.ItemId);
                PersonalPropertyLogger.WriteActionRecord(_connection, _currentUserGuid, global::OBVEVO.Domain.Logs.ActionType.DeleteRecord, item, null);
                return true;
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error delete item {0}", ex);
                throw new Exception("Error delete item");
            }
        }
        /// <summary>
        /// Deletes one item by id in its own transaction and returns true on success. It writes no
        /// action log.
        /// </summary>
        public bool DeleteItemById(Guid itemId)
        {
            using (IDbTransaction dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    _propertyManager.Delete(itemId, dbTransaction);
                    dbTransaction.Commit();
                    return true;
                }
                catch (Exception ex)
                {
                    if (dbTransaction != null)
                    {
                        dbTransaction.Rollback();
                    }
                    log.ErrorFormat("Error delete item {0}", ex);
                    throw new Exception("Error delete item");
                }
            }
        }
        /// <summary>
        /// Adds a custom group with the given title and returns it, or returns null if a group with
        /// exactly that title already exists.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup SetMode(string title)
        {
            // All groups are read before the transaction opens and are used for both the duplicate
            // check and the ordering.
            IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup> list = _propertyGroupManager.GetAll();
            using (IDbTransaction dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    // The title check uses ordinal, case-sensitive string equality. On a match,
                    // the transaction is disposed without a commit.
                    if (list.FirstOrDefault(g => g.Title == title) != null)
                    {
                        return null;
                    }
                    // The new group sorts after every existing group: if the highest ReportOrderBy
                    // is 7, it gets 8. With no groups at all, Max throws and the catch rolls back
                    // and wraps the error.
                    OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup personalPropertyGroup = new OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup
                    {
                        GroupId = Guid.NewGuid(),
                        Title = title,
                        ReportOrderBy = list.Max(g => g.ReportOrderBy) + 1,
                        IsCustom = true
                    };
                    _propertyGroupManager.Insert(personalPropertyGroup, dbTransaction);
                    dbTransaction.Commit();
                    return personalPropertyGroup;
                }
                catch (Exception ex)
                {
                    if (dbTransaction != null)
                    {
                        dbTransaction.Rollback();
                    }
                    log.ErrorFormat("Error add personal property group {0}", ex);
                    throw new Exception("Error add personal property group", ex);
                }
            }
        }
        /// <summary>
        /// Returns every group, custom or not, from the group store.
        /// </summary>
        public IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup> IsEnabled()
        {
            try
            {
                return _propertyGroupManager.GetAll();
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error get all personal property group {0}", ex);
                throw new Exception("Error get all personal property groups", ex);
            }
        }
        /// <summary>
        /// Returns only the groups flagged IsCustom, such as the ones SetMode creates.
        /// </summary>
        public IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup> GetMode()
        {
            try
            {
                return _propertyGroupManager.
                    GetAll().
                    Where(group => group.IsCustom).
                    ToList();
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Error get all enabled personal property group {0}", ex);
                throw new Exception("Error get all enabled personal property groups", ex);
            }
        }
        /// <summary>
        /// Has no try or catch, so store errors reach the caller without logging or wrapping.
        /// </summary>
        public OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup GetGroup(Guid groupId)
        {
            return _propertyGroupManager.GetById(groupId);
        }
        /// <summary>
        /// Passes the group to the store's Update inside a transaction and returns the store's
        /// result.
        /// </summary>
        public bool DeleteGroup(OBVEVO.Domain.PersonalProperty.PersonalPropertyGroup group)
        {
            using (IDbTransaction dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    bool result = _propertyGroupManager.Update(group, dbTransaction);
                    dbTransaction.Commit();
                    return result;
                }
                catch (Exception ex)
                {
                    if (dbTransaction != null)
                    {
                        dbTransaction.Rollback();
                    }
                    // This failure is not logged here; the caught exception is rethrown after the
                    // rollback.
                    throw ex;
                }
            }
        }
        #endregion
    }
}
