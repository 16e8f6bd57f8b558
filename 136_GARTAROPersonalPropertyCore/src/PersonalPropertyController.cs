/*
 * Records, lists, edits and deletes a citizen's personal property items and property groups for a
 * procedure, with every DAO working over the one connection passed to the constructor. The typed
 * Create helpers build a PersonalPropertyItem whose ItemInfo holds the detail object as JSON,
 * serialize the whole item, and funnel it into AddNewItem(string). That method numbers the item,
 * trims its name, reads a mortgagee flag from ItemInfo and creates it in a ReadCommitted
 * transaction. Item creation, update and deletion are written to the action log with the
 * controller's user id only after their transaction commits. Group methods read the full group
 * list and filter it in memory.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.PersonalProperty.Core.Controllers;
using GARTARO.PersonalProperty.Core.Interfaces;
using GARTARO.PersonalProperty.Data;
using GARTARO.PersonalProperty.Data.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.Logs;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace GARTARO.PersonalProperty.Core
{
    /// <summary>
    /// Wraps each DAO failure by logging it and rethrowing a general Exception with a Russian
    /// message; some methods keep the original as the inner exception and some do not.
    /// </summary>
    public class PersonalPropertyController : IPersonalPropertyController
    {
        /// <summary>
        /// One logger shared by all instances, used only in catch blocks before rethrowing.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(typeof (PersonalPropertyController));

        /// <summary>
        /// Shared by both DAOs and by the action log helper; every transaction in this class is
        /// started on it, so DAO calls given that transaction run against the same connection.
        /// </summary>
        private readonly System.Data.IDbConnection _conn;
        private readonly IPersonalPropertyItemGroupDAO _groupDAO;
        private readonly IPersonalPropertyItemDAO _itemDAO;
        /// <summary>
        /// Recorded as the acting user in the action log; when the constructor gets no user id, it
        /// stays Guid.Empty.
        /// </summary>
        private readonly Guid _userId;

        /// <summary>
        /// Both DAOs are created here over the same connection, so one controller instance is bound
        /// to one connection for its lifetime.
        /// </summary>
        public PersonalPropertyController(System.Data.IDbConnection conn, Guid userId = new Guid())
        {
            _conn = conn;
            _groupDAO = new PersonalPropertyItemGroupDAO(conn);
            _itemDAO = new PersonalPropertyItemDAO(conn);
            _userId = userId;
        }

        #region Manage of personal property object(add,update,delete)

        /// <summary>
        /// Single entry point for creating an item: every Create helper and the overload below
        /// serialize their item and end up here.
        /// </summary>
        public PersonalPropertyItem AddNewItem(string personalPropertyItemJson)
        {
            var personalPropertyItem = JsonConvert.DeserializeObject<PersonalPropertyItem>(personalPropertyItemJson);
            // Fails before any database access when the item has no procedure id, because
            // numbering and storage are per procedure.
            if (personalPropertyItem.ManProcId == Guid.Empty)
            {
                throw new ArgumentNullException("Не указан идентификатор процедуры");
            }
            // Numbering continues from the highest existing number in the same procedure; for
            // example, if the largest ItemNumber there is 4, the new item gets 5.
            int currentMaxItemNumber = _itemDAO.GetMaxItemNumber(personalPropertyItem.ManProcId);
            personalPropertyItem.ItemNumber = currentMaxItemNumber + 1;
            //заменяем длину наименования объекта
            if (personalPropertyItem.Name != null && personalPropertyItem.Name.Length > 255)
            {
                // A 300-character name is cut to its first 255 characters; shorter names and null
                // are left as they are.
                personalPropertyItem.Name = personalPropertyItem.Name.Substring(0, 255);
            }

            // ItemInfo is parsed as PersonalPropertySale whatever the item's group is, and only
            // its MortgageeItem.Name is read; a non-empty name makes the DAO store the item as
            // mortgaged.
            var personalPropertySaleItem = JsonConvert.DeserializeObject<PersonalPropertySale>(personalPropertyItem.ItemInfo);
            bool isMortgagee = false;
            if (!String.IsNullOrEmpty(personalPropertySaleItem.MortgageeItem.Name))
            {
                isMortgagee = true;
            }

            using (IDbTransaction transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    // The DAO returns the new row's id and is given the transaction, so the insert
                    // belongs to it.
                    Guid itemId = _itemDAO.Create(personalPropertyItem, transaction, isMortgagee);

                    // The commit comes before ItemId is set and before logging, so the action log
                    // write runs outside the transaction and sees the committed id.
                    transaction.Commit();
                    personalPropertyItem.ItemId = itemId;
                    PersonalItemActionLogHelper.TrySaveItemInfoInDB(_conn, _userId, ActionType.CreateRecord, personalPropertyItem);
                }
                catch (Exception exc)
                {
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }
                    _log.ErrorFormat("Ошибка при регистрации нового объекта имущества гражданина: {0}", exc);
                    // The original exception is kept as the inner exception, so the caller can
                    // still see the DAO or log error.
                    throw new Exception("Ошибка при регистрации нового объекта имущества гражданина", exc);
                }
            }

            // The caller gets the deserialized instance, now with ItemNumber and ItemId filled in,
            // not the object it serialized.
            return personalPropertyItem;
        }

        /// <summary>
        /// Устанавливает идентификатор процедуры и добавляет новый объект имущества
        /// </summary>
        public PersonalPropertyItem AddNewItem(Guid manProcId, string personalPropertyItemJson)
        {
            // A procedure id already present in the JSON wins; manProcId only fills an empty one.
            var personalPropertyItem = JsonConvert.DeserializeObject<PersonalPropertyItem>(personalPropertyItemJson);
            if (personalPropertyItem.ManProcId == Guid.Empty)
            {
                personalPropertyItem.ManProcId = manProcId;
            }

            // The item is serialized again so the single-argument overload does all the checks,
            // numbering and storage.
            string json = JsonConvert.SerializeObject(personalPropertyItem);

            return AddNewItem(json);
        }

        /// <summary>
        /// Registers an excluded living-wage payment as an account item; amount must parse as a
        /// double in the current culture, for example "15000" gives PriceByManager 15000 while
        /// Balance keeps the string "15000".
        /// </summary>
        public PersonalPropertyItem CreateLivingWageExcludedObject(Guid manProcId, string amount, string description)
        {
            try
            {
               // IsExcluded is true and ReasonForExcluded is empty, so the item is stored as
               // excluded from the estate from the start.
               var  personalPropertyItem = new PersonalPropertyItem()
                {
                    GroupId = PersonalPropertyGroupsHelper.ACCOUNTS_GROUP,
                    ManProcId = manProcId,
                    InventoryReport = string.Empty,
                    IsExcluded = true,
                    Name = "Выплата прожиточного минимума",
                    PriceByManager = double.Parse(amount),
                    ReportString = "Выплата прожиточного минимума, (исключено из конкурсной массы)",
                    ReasonForExcluded = ""
                };


                // The account detail repeats the name, report string and excluded flag of the
                // outer item, and its Description falls back to the fixed name when the
                // description argument is null or empty.
                var accountItem = new AccountItem
                {
                    InventoryReport = String.Empty,
                    AccountItemSubGroup = 1,
                    DateOpening = "",
                    OwnershipType = "",
                    AccountNumber = "",
                    Address = new AddressEng(),
                    Balance = amount,
                    CurrencyName = "Рубль",
                    Description = String.IsNullOrEmpty(description) ? "Выплата прожиточного минимума" : description,
                    GroupId = PersonalPropertyGroupsHelper.ACCOUNTS_GROUP,
                    IsExcluded = true,
                    ItemType = "Депозитный",
                    Name = "Выплата прожиточного минимума",
                    ReportString = "Выплата прожиточного минимума, (исключено из конкурсной массы)"
                };


                // The AccountItem JSON becomes ItemInfo, which AddNewItem then reparses as
                // PersonalPropertySale only to check MortgageeItem.Name.
                personalPropertyItem.ItemInfo = JsonConvert.SerializeObject(accountItem);


                string json = JsonConvert.SerializeObject(personalPropertyItem);

                return AddNewItem(json);
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при регистрации выплаты прожиточного минимума: {0}", exc);
                throw new Exception("Ошибка при регистрации выплаты прожиточного минимума", exc);
            }
        }

        /// <summary>
        /// Both InventoryReport and ReportString come from the immovable item's ReportString, and
        /// the manager's price starts at 0.
        /// </summary>
        public PersonalPropertyItem CreateImmovableObject(Guid manProcId, ImmovableItem immovableItemInfo)
        {
            try
            {
                var personalPropertyItem = new PersonalPropertyItem()
                    {
                        GroupId = PersonalPropertyGroupsHelper.IMMOVABLE_GROUP,
                        ManProcId = manProcId,
                        InventoryReport = immovableItemInfo.ReportString,
                        IsExcluded = false,
                        Name = immovableItemInfo.Name,
                        PriceByManager = 0,
                        ReportString = immovableItemInfo.ReportString,
                        ReasonForExcluded = "",
                        ItemInfo = JsonConvert.SerializeObject(immovableItemInfo)
                    };

                // The same serialize-then-AddNewItem path as the other helpers, so numbering and
                // name trimming apply here too.
                return AddNewItem(JsonConvert.SerializeObject(personalPropertyItem));
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при регистрации нового объекта имущества гражданина в группе \"Недвижимое имущество\": {0}", exc);
                throw new Exception("Ошибка при регистрации нового объекта имущества гражданина в группе \"Недвижимое имущество\"", exc);
            }
        }

        /// <summary>
        /// Missing report strings are generated on the movable item before it is serialized, so the
        /// generated values are stored in ItemInfo as well.
        /// </summary>
        public PersonalPropertyItem CreateMovableObject(Guid manProcId, MovableItem movableItemInfo)
        {
            if (String.IsNullOrEmpty(movableItemInfo.ReportString))
            {
                movableItemInfo.ReportString = movableItemInfo.GetReportString();
            }
            if (String.IsNullOrEmpty(movableItemInfo.InventoryReport))
            {
                movableItemInfo.InventoryReport = movableItemInfo.GetInventoryReportyString();
            }
            try
            {
                // The outer item's InventoryReport is set from ReportString; the generated
                // inventory report is kept only inside ItemInfo, and Name is always the fixed
                // passenger-car text.
                var personalPropertyItem = new PersonalPropertyItem()
                    {
                        GroupId = PersonalPropertyGroupsHelper.MOVABLE_GROUP,
                        ManProcId = manProcId,
                        InventoryReport = movableItemInfo.ReportString,
                        IsExcluded = false,
                        Name = "Легковой автомобиль",
                        PriceByManager = 0,
                        ReportString = movableItemInfo.ReportString,
                        ReasonForExcluded = "",
                        ItemInfo = JsonConvert.SerializeObject(movableItemInfo)
                    };

                return AddNewItem(JsonConvert.SerializeObject(personalPropertyItem));
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при регистрации нового объекта имущества гражданина в группе \"Движимое имущество\": {0}", exc);
                throw new Exception("Ошибка при регистрации нового объекта имущества гражданина в группе \"Движимое имущество\"", exc);
            }
        }

        /// <summary>
        /// Fills empty report strings from the account item first, because the outer item's Name,
        /// InventoryReport and ReportString are all copied from ReportString.
        /// </summary>
        public PersonalPropertyItem CreateAccountObject(Guid manProcId, AccountItem accountItem)
        {
            if (String.IsNullOrEmpty(accountItem.ReportString))
            {
                accountItem.ReportString = accountItem.GetReportString();
            }
            if (String.IsNullOrEmpty(accountItem.InventoryReport))
            {
                accountItem.InventoryReport = accountItem.GetInventoryReportyString();
            }

            try
            {
                // PriceByManager is parsed from the Balance string; a non-numeric balance throws
                // FormatException, which the catch below logs and wraps.
                var personalPropertyItem = new PersonalPropertyItem()
                {
                    GroupId = PersonalPropertyGroupsHelper.ACCOUNTS_GROUP,
                    ManProcId = manProcId,
                    InventoryReport = accountItem.ReportString,
                    IsExcluded = false,
                    Name = accountItem.ReportString,
                    PriceByManager = Double.Parse(accountItem.Balance),
                    ReportString = accountItem.ReportString,
                    ReasonForExcluded = "",
                    ItemInfo = JsonConvert.SerializeObject(accountItem)
                };

                return AddNewItem(JsonConvert.SerializeObject(personalPropertyItem));
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при регистрации нового объекта имущества гражданина в группе \"Денежные средства\": {0}", exc);
                throw new Exception("Ошибка при регистрации нового объекта имущества гражданина в группе \"Денежные средства\"", exc);
            }
        }

        /// <summary>
        /// Returns whatever the DAO yields for the procedure; on failure the original exception is
        /// only logged, not attached.
        /// </summary>
        public IList<PersonalPropertyItem> GetPersonalPropertyList(Guid manProcId)
        {
            try
            {
                return _itemDAO.GetByManProcId(manProcId);
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при получении списка объектов имущества гражданина по процедуре: {0}", exc);
                throw new Exception("Ошибка при получении списка объектов имущества гражданина по процедуре");
            }
        }

        /// <summary>
        /// Delegates to a dedicated DAO query for the procedure's living-wage items; errors are
        /// handled as in the full list.
        /// </summary>
        public IList<PersonalPropertyItem> GetExcludeLivingWageList(Guid manProcId)
        {
            try
            {
                return (_itemDAO.GetLivingWageByManProcId(manProcId));
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при получении списка объектов имущества гражданина по процедуре: {0}", exc);
                throw new Exception("Ошибка при получении списка объектов имущества гражданина по процедуре");
            }
        }

        /// <summary>
        /// Loads every item of the procedure and filters by group in memory, so the cost is that of
        /// the full list.
        /// </summary>
        public IList<PersonalPropertyItem> GetPersonalPropertyListByGroup(Guid manProcId, Guid groupId)
        {
            try
            {
                return _itemDAO.GetByManProcId(manProcId).Where(i => i.GroupId == groupId).ToList();
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при получении списка объектов имущества гражданина определённой группы по процедуре: {0}", exc);
                throw new Exception("Ошибка при получении списка объектов имущества гражданина определённой группы по процедуре");
            }
        }

        /// <summary>
        /// oldItem is optional and is passed only to the action log, so the log can hold the state
        /// before the edit.
        /// </summary>
        public bool UpdatePersonalPropertyItem(PersonalPropertyItem item, PersonalPropertyItem oldItem = null)
        {
            if (String.IsNullOrEmpty(item.InventoryReport))
            {
                // A null inventory report is stored as an empty string.
                item.InventoryReport = String.Empty;
            }
            //заменяем длину наименования объекта
            if (item.Name != null && item.Name.Length > 255)
            {
                // Same 255-character limit as on creation.
                item.Name = item.Name.Substring(0, 255);
            }

            // The mortgage flag is derived from ItemInfo exactly as in AddNewItem, so an edit can
            // switch an item between mortgaged and not mortgaged.
            var personalPropertySaleItem = JsonConvert.DeserializeObject<PersonalPropertySale>(item.ItemInfo);
            bool isMortgagee = false;
            if (!String.IsNullOrEmpty(personalPropertySaleItem.MortgageeItem.Name))
            {
                isMortgagee = true;
            }


            using (IDbTransaction transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    _itemDAO.Update(item, transaction, isMortgagee);

                    // When the item is marked as not owned by a mortgagee, its links to creditor
                    // claims are deleted in the same transaction, so the update and the unlinking
                    // commit or roll back together.
                    if (item.OwnedByMortgagee == false)
                    {
                        _itemDAO.DeleteAllLinkedWithCreditorClaimByItemId(item.ItemId, transaction);
                    }

                    transaction.Commit();
                    // The log write comes after commit, so it records only updates that were
                    // saved.
                    PersonalItemActionLogHelper.TrySaveItemInfoInDB(_conn, _userId, ActionType.EditRecord, item, oldItem);
                    return true;
                }
                catch (Exception exc)
                {
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }
                    _log.ErrorFormat("Ошибка при обновлении данных объекта имущества гражданина: {0}", exc);
                    throw new Exception("Ошибка при обновлении данных объекта имущества гражданина");
                }
            }
        }

        /// <summary>
        /// Deletes through the Guid overload in its own transaction, then logs the passed item; the
        /// log is written only if that delete did not throw.
        /// </summary>
        public bool DeletePersonalPropertyItem(PersonalPropertyItem item)
        {
            try
            {
                DeletePersonalPropertyItem(item.ItemId);
                PersonalItemActionLogHelper.TrySaveItemInfoInDB(_conn, _userId, ActionType.DeleteRecord, item);
                return true;
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при удалении объекта имущества гражданина: {0}", exc);
                throw new Exception("Ошибка при удалении объекта имущества гражданина");
            }
        }

        /// <summary>
        /// Deletes by id alone in a ReadCommitted transaction and writes no action log, so callers
        /// wanting a log entry use the overload above.
        /// </summary>
        public bool DeletePersonalPropertyItem(Guid itemId)
        {
            using (IDbTransaction transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    _itemDAO.Delete(itemId, transaction);

                    transaction.Commit();
                    return true;
                }
                catch (Exception exc)
                {
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }
                    _log.ErrorFormat("Ошибка при удалении объекта имущества гражданина: {0}", exc);
                    throw new Exception("Ошибка при удалении объекта имущества гражданина");
                }
            }
        }

        #endregion

        #region Interface implementation

        /// <summary>
        /// Добавление нового пользовательского имушества
        /// </summary>
        public PersonalPropertyGroup AddNewGroup(string newGroupTitle)
        {
            // The group list is read before the transaction starts and is used for both the
            // duplicate check and the next report order.
            IList<PersonalPropertyGroup> groups = _groupDAO.GetAll();
            using (IDbTransaction transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    //Проверка на наличие уже группы с таким названием
                    PersonalPropertyGroup existingGroup = groups.FirstOrDefault(g => g.Title == newGroupTitle);
                    // A title that matches an existing one exactly makes the method return null;
                    // the transaction is disposed without commit and nothing is written.
                    if (existingGroup != null)
                    {
                        return null;
                    }
                    // The new group is marked custom and placed after every other group in
                    // reports; for example, if the largest ReportOrderBy is 7, it gets 8.
                    var group = new PersonalPropertyGroup()
                        {
                            GroupId = Guid.NewGuid(),
                            Title = newGroupTitle,
                            ReportOrderBy = groups.Max(g => g.ReportOrderBy) + 1,
                            IsCustom = true
                        };
                    _groupDAO.Create(group, transaction);

                    transaction.Commit();
                    return group;
                }
                catch (Exception exc)
                {
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }
                    _log.ErrorFormat("Ошибка при создании новой группы объектов имущества гражданина: {0}", exc);
                    throw new Exception("Ошибка при создании новой группы объектов имущества гражданина", exc);
                }
            }
        }

        public IList<PersonalPropertyGroup> GetPersonalPropertyGroups()
        {
            try
            {
                // Returns every group, built-in and custom.
                return _groupDAO.GetAll();
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при получении списка групп имущества гражданина: {0}", exc);
                throw new Exception("Ошибка при получении списка групп имущества гражданина", exc);
            }
        }

        /// <summary>
        /// Пользовательские группы имущества
        /// </summary>
        public IList<PersonalPropertyGroup> GetCustromPersonalPropertyGroups()
        {
            try
            {
                // Custom groups are those with IsCustom set, which AddNewGroup always sets.
                return _groupDAO.GetAll().Where(g => g.IsCustom).ToList();
            }
            catch (Exception exc)
            {
                _log.ErrorFormat("Ошибка при получении списка пользовательских групп имущества гражданина: {0}", exc);
                throw new Exception("Ошибка при получении списка пользовательских групп имущества гражданина", exc);
            }
        }

        public PersonalPropertyGroup GetPersonalPropertyGroupById(Guid groupId)
        {
            // No wrapping here, so DAO exceptions reach the caller unchanged.
            return _groupDAO.GetById(groupId);
        }

        public bool UpdatePersonalPropertyGroup(PersonalPropertyGroup group)
        {
            using (IDbTransaction transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    // The DAO's boolean result is returned to the caller, and the transaction is
                    // committed whether it is true or false.
                    bool result = _groupDAO.Update(group, transaction);

                    transaction.Commit();
                    return result;
                }
                catch (Exception exc)
                {
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }
                    // Rolls back and rethrows the caught exception without logging or wrapping,
                    // unlike the item methods.
                    throw exc;
                }
            }
        }

        #endregion
    }
}
