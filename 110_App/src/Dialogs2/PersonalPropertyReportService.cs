namespace Dialogs2
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;
    using OBVEVO.Domain.PersonalProperty;
    using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

    /// <summary>
    /// Класс для генерации сериализованных по JSON строк, для отправки в СЦ
    /// </summary>
    public class PersonalPropertyReportService
    {
        /// <summary>
        /// Объект соединения с БД
        /// </summary>
        private readonly System.Data.IDbConnection dbConnection;

        /// <summary>
        /// Объект для получения групп описи по ID
        /// </summary>
        private readonly global::PersonalPropertyReports.IPersonalPropertyGroupRepository groupRepository;

        /// <summary>
        /// Объект для получения элементов описи по ID
        /// </summary>
        private readonly global::PersonalPropertyReports.IPropertyStore itemRepository;

        /// <summary>
        /// Объект для логирования
        /// </summary>
        private static readonly log4net.ILog logger = log4net.LogManager.GetLogger(typeof(PersonalPropertyReportService));
        
        public PersonalPropertyReportService(System.Data.IDbConnection connection)
        {
            dbConnection = connection;
            // Both repositories share the same connection as this service.
            groupRepository = new global::App.Formats2.PersonalPropertyGroupRepository(connection);
            itemRepository = new global::App.Formats2.PersonalPropertyRepository(connection);
        }

        /// <summary>
        /// Метод для JSON сериализации Раздела 1 entity ,,Имущество,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <param name="needSignature">Требуется ли добавлять подпись для раздела</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportIncludedItems(Guid manProcId, bool needSignature)
        {
            string simpleText = string.Empty;

            // Получаем все не исключенные элементы для заданной описи
            IOrderedEnumerable<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                .Where(item => !item.IsExcluded).OrderBy(item => item.GroupId);

            try
            {
                // On any failure the method logs the error and passes it on to the caller.
                simpleText = global::PersonalPropertyReports.PersonalPropertyReport.BuildReport(itemList, needSignature);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.Boj(), e);
                throw;
            }
            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Счета в кредитно-финансовых учреждениях,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportAccountItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.AccountGroupId;

                // Получаем все элементы для заданной описи и группы
                IOrderedEnumerable<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber);
                
                simpleText = global::PersonalPropertyReports.ValuationSummaryReport.BuildValuationReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.BoK(), e);
            }
            return simpleText;
        }
        
        /// <summary>
        /// Метод для JSON сериализации entity ,,Дебиторская задолженность,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportDebtorsDebtItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.DebtorsDebtGroupId;

                // Получаем все элементы для заданной описи и группы
                IOrderedEnumerable<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber);

                simpleText = global::PersonalPropertyReports.ItemDetailsReport.BuildDetailsReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.Bok(), e);
            }

            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Счета в кредитно-финансовых учреждениях,, описи имущества должника вместе со счетами, отсутствующими в описи
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportAccountItemsMerged(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.AccountGroupId;

                // Получаем все элементы для заданной описи и группы
                IOrderedEnumerable<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber);

                // дополняем список банковскими счетами, отсутствующими в описи
                itemList = compressAccountInfo(itemList, manProcId);
                
                simpleText = global::PersonalPropertyReports.ItemDescriptionReport.BuildDescriptionReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.BoL(), e);
                throw;
            }
            return simpleText;
        }

        /// <summary>
        /// Appends bank accounts that have no entry in the inventory section and returns everything
        /// ordered by ItemNumber. An item matches an account when the AccountNumber read from its
        /// ItemInfo JSON equals the account's number.
        /// </summary>
        private IOrderedEnumerable<PersonalPropertyItem> compressAccountInfo  (
            IEnumerable<PersonalPropertyItem> itemList,
            Guid manProcId)
        {
            IList<AccountItem> accountList = itemRepository.LoadAccounts(manProcId);
            int maxNumber = 0;

            if (itemList != null)
            {
                // находим максимальный номер элемента в разделе
                int itemNumber = 0;
                
                foreach (PersonalPropertyItem item in itemList)
                {
                    AccountItem itemFromJson = AccountItem.GetAccountItemFromJson(item.ItemInfo);
                    // Only the first account with the same number is removed per item. With
                    // duplicate numbers in the loaded list, the extras still get appended as new
                    // items.
                    AccountItem account = accountList.FirstOrDefault(acc => acc.AccountNumber == itemFromJson.AccountNumber);

                    if (account != null)
                    {
                        // The loaded account list itself is trimmed here. Whatever is left after
                        // this loop is treated as missing from the inventory.
                        accountList.Remove(account);
                    }

                    // New items must be numbered after the highest existing number, not after the
                    // item count. With items numbered 1, 2 and 5, two leftover accounts get 6 and
                    // 7.
                    if (itemNumber < item.ItemNumber)
                    {
                        itemNumber = item.ItemNumber;
                    }
                }

                maxNumber = itemNumber;
            }

            // Создаем элементы для ,,лишних,, счетов
            List<PersonalPropertyItem> additionalItemList = new List<PersonalPropertyItem>();

            foreach (AccountItem acc in accountList)
            {
                PersonalPropertyItem item = new PersonalPropertyItem();

                item.Name = acc.Name;
                item.ReportString = string.Format(App.Resources.StringTable.Bol(), acc.Name, acc.AccountNumber);
                item.ItemInfo = JsonConvert.SerializeObject(acc);
                // The group comes from the account record, not from AccountGroupId.
                item.GroupId = acc.GroupId;
                // The pre-increment makes the first added account max + 1, so it never reuses an
                // existing number.
                item.ItemNumber = ++maxNumber;
                item.ManProcId = manProcId;

                additionalItemList.Add(item);
            }

            // Inventory items come first and the added accounts follow. The result is sorted by
            // number, so they interleave only if numbers collide.
            return itemList.Concat(additionalItemList).OrderBy(item => item.ItemNumber);
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Иные ценности,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportValuableItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.ValuableGroupId;

                // Получаем все элементы для заданной описи и группы
                IOrderedEnumerable<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber);

                simpleText = global::PersonalPropertyReports.LienholderReport.BuildLienholderReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.BoM(), e);
            }

            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Недвижимое имущество,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportImmovableItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.ImmovableGroupId;

                // Получаем все элементы для заданной описи и группы
                List<PersonalPropertyItem> itemList =  itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber).ToList();
                
                simpleText = global::PersonalPropertyReports.PersonalPropertyReportWriter.BuildReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.Bom(), e);
            }

            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Средства, от возврата которых должник отказался,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportMeansItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.MeansGroupId;

                // Получаем все элементы для заданной описи и группы
                List<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber).ToList();

                simpleText = global::PersonalPropertyReports.PersonalPropertySummaryReport.BuildReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.Bom(), e);
            }

            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Движимое имущество,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportMovableItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.MovableGroupId;

                // Получаем все элементы для заданной описи и группы
                List<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber).ToList();

                simpleText = global::PersonalPropertyReports.PersonalPropertyDetailReport.BuildReport(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.BoN(), e);
            }

            return simpleText;
        }
        
        /// <summary>
        /// Метод для JSON сериализации элементов пользовательских групп описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportCustomGroupItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // получаем список групп по условию
                IEnumerable<PersonalPropertyGroup> groupList = groupRepository.GetAll().Where(g => g.IsCustom);

                // Получаем все элементы для заданной описи из пользовательских групп
                List<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => groupList.Any(g => g.GroupId == item.GroupId)).OrderBy(item => item.ItemNumber).ToList();

                simpleText = global::PersonalPropertyReports.PersonalPropertyGroupReport.BuildGroupedReport(groupList, itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.Bon(), e);
            }

            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Ценные бумаги и иные финансовые вложения,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportOtherSecuritiesItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.OtherSecuritiesGroupId;

                // Получаем все элементы для заданной описи и группы
                List<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber).ToList();

                simpleText = global::PersonalPropertyReports.PersonalPropertyTableWriter.BuildPersonalPropertyTable(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.BoO(), e);
            }

            return simpleText;
        }

        /// <summary>
        /// Метод для JSON сериализации entity ,,Акции, доли и паи хозяйственных обществ,, описи имущества должника
        /// </summary>
        /// <param name="manProcId">ID описи имущества должника</param>
        /// <returns>Массив сериализованных entity</returns>
        public string ExportSharesItems(Guid manProcId)
        {
            string simpleText = string.Empty;
            try
            {
                // ид группы
                Guid filter = GroupIds.SharesGroupId;

                // Получаем все элементы для заданной описи и группы
                List<PersonalPropertyItem> itemList = itemRepository.LoadAll(manProcId)
                    .Where(item => item.GroupId == filter).OrderBy(item => item.ItemNumber).ToList();

                simpleText = global::PersonalPropertyReports.PersonalPropertyDetailTableWriter.BuildPersonalPropertyDetailTable(itemList);
            }
            catch (Exception e)
            {
                logger.ErrorFormat(App.Resources.StringTable.Boo(), e);
            }

            return simpleText;
        }
    }
}
