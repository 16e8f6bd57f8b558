using System;
using BankStatementImport;

using log4net;

using OBVEVO.Data;
using OBVEVO.Domain.Logs;

namespace GARTARO.Data.CS.ActionLog.Controllers
{
    /// <summary>
    /// Контроллер для работы с журналом действий.
    /// </summary>
    public class ActionLogController
    {
        #region Поля

        /// <summary>
        /// Логгер сообщений.
        /// </summary>
        private readonly static ILog log = LogManager.GetLogger(typeof(ActionLogController));

        #endregion

        #region Методы (статические)

        #region Методы (статические) XXX_InDB

        /// <summary>
        /// Попытка сохранить информацию об объекте КМ в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="itemListRow">Новая информация об объекте КМ.</param>
        /// <param name="oldItemListRow">Старая информация об объекте КМ.</param>
        public static void TrySaveItemListInfoInDB(Guid manProcId, Guid userId,
            OBVEVO.Domain.Logs.ActionType actionType, 
            ItemListDS.ItemListRow itemListRow, ItemListDS.ItemListRow oldItemListRow = null)
        {
            try
            {
                // With no old row, the helper decides what counts as a change. An empty result
                // means there is nothing to record.
                string info = LogDescriptionHelper.GetEditLogDescription(itemListRow, oldItemListRow);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(itemListRow, actionType);
                    // Unused target fields are passed as Guid.Empty, DateTime ticks 0 and an empty
                    // string.
                    LogsController.RecordNewLogInfo(
                        manProcId, userId, description,
                        SectionType.BankruptcyEstate.GetDatabaseValue(), info,
                        "ItemList", itemListRow.item_id,
                        Guid.Empty, new DateTime(0), string.Empty
                    );
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытки сохранить информацию об объекте КМ в ЖДП", ex);
            }
        }
        /// <summary>
        /// Попытка сохранить информацию о ДЗ в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="debtorDebtRow">Новая информация о ДЗ.</param>
        /// <param name="oldDebtorDebtRow">Старая информация о ДЗ.</param>
        public static void TrySaveDebtorDebtInfoInDB(Guid manProcId, Guid userId,
            OBVEVO.Domain.Logs.ActionType actionType,
            DeptorsDebtDS.DeptorsDebtRow debtorDebtRow, DeptorsDebtDS.DeptorsDebtRow oldDebtorDebtRow = null)
        {
            try
            {
                // Receivables are written under the "ItemList" table name and the asset-management
                // section, the same as item-list objects, keyed by the debt row's ID.
                string info = LogDescriptionHelper.GetEditLogDescription(debtorDebtRow, oldDebtorDebtRow);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(debtorDebtRow, actionType);
                    LogsController.RecordNewLogInfo(manProcId, userId, description,
                        SectionType.BankruptcyEstate.GetDatabaseValue(),
                        info,
                       "ItemList", debtorDebtRow.ID,
                       Guid.Empty, new DateTime(0), string.Empty);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытки сохранить информацию о Дебиторской задолженности в ЖДП", ex);
            }
        }

        /// <summary>
        /// Попытка сохранить информацию о Банковском счёте должника в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="newInfo">Новая информация о банковском счёте.</param>
        /// <param name="oldInfo">Старая информация о банковском счёте.</param>
        public static void TrySaveDebtorBankAccountInfoInDB(Guid manProcId, Guid userId, ActionType actionType, DeptorAccountDS.DeptorAccountRow newInfo,
           DeptorAccountDS.DeptorAccountRow oldInfo = null)
        {
            try
            {
                string info = LogDescriptionHelper.GetEditLogDescription(newInfo, oldInfo);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(newInfo, actionType);
                    LogsController.RecordNewLogInfo(manProcId, userId, description,
                        SectionType.BankAccounts.GetDatabaseValue(),
                        info,
                        "DebtorAccount", newInfo.deptor_account_id,
                        Guid.Empty, new DateTime(0), string.Empty);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытки сохранить информацию о Банковском счёте должника в ЖДП", ex);
            }
        }

        /// <summary>
        /// Попытка сохранить информацию о Банковской карте должника в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="newInfo">Новая информация о банковской карте.</param>
        /// <param name="oldInfo">Старая информация о банковской карте.</param>
        public static void TrySaveDebtorBankCardInfoInDB(Guid manProcId, Guid userId,
            ActionType actionType, DebtorBankCardDS.DebtorBankCardRow newInfo, DebtorBankCardDS.DebtorBankCardRow oldInfo = null)
        {
            try
            {
                string info = LogDescriptionHelper.GetEditLogDescription(newInfo, oldInfo);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(newInfo, actionType);
                    LogsController.RecordNewLogInfo(manProcId, userId, description,
                        SectionType.BankCards.GetDatabaseValue(),
                        info,
                        "DebtorBankCard", newInfo.card_id,
                        Guid.Empty, new DateTime(0), string.Empty);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытки сохранить информацию о Банковской карте должника в ЖДП", ex);
            }
        }

        /// <summary>
        /// Попытка сохранить информацию о Шаблонах документов в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="newInfo">Новая информация о шаблоне документов.</param>
        /// <param name="oldInfo">Старая информация о шаблоне документов.</param>
        public static void TrySaveDocumentInfoInDB(Guid manProcId, Guid userId,
            ActionType actionType, ActionDocumentDS.ActionDocumentRow newInfo, ActionDocumentDS.ActionDocumentRow oldInfo = null)
        {
            try
            {
                string info = LogDescriptionHelper.GetEditLogDescription(newInfo, oldInfo);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(newInfo, actionType);
                    // Document and publication entries carry no row id, only Guid.Empty, so the
                    // journal cannot link back to the specific record.
                    LogsController.RecordNewLogInfo(manProcId, userId, description,
                        SectionType.Documents.GetDatabaseValue(),
                        info, "Activities",
                        Guid.Empty, Guid.Empty, new DateTime(0), string.Empty);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытки сохранить информацию о Шаблонах документов", ex);
            }
        }

        /// <summary>
        /// Попытка сохранить информацию о документе в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="newInfo">Новая информация о документе.</param>
        /// <param name="oldInfo">Старая информация о документе.</param>
        public static void TrySaveDocumentInfoInDB(Guid manProcId, Guid userId,
            ActionType actionType, DocumentDS.DocumentRow newInfo, DocumentDS.DocumentRow oldInfo = null)
        {
            try
            {
                string info = LogDescriptionHelper.GetEditLogDescription(newInfo, oldInfo);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(newInfo, actionType);
                    LogsController.RecordNewLogInfo(manProcId, userId, description,
                        SectionType.Documents.GetDatabaseValue(),
                        info, "Documents",
                        Guid.Empty, Guid.Empty, new DateTime(0), string.Empty);
                }
            }
            catch (Exception ex)
            {
                // This overload logs the same message text as the template overload, so the two
                // cannot be told apart in the log.
                log.Error("Произошла ошибка при попытки сохранить информацию о Шаблонах документов", ex);
            }
        }
        /// <summary>
        /// Попытка сохранить информацию о массовой публикации в ЖДП.
        /// </summary>
        /// <param name="manProcId">Id текущей процедуры.</param>
        /// <param name="userId">Id пользователя, который запустил действие.</param>
        /// <param name="actionType">Тип действия.</param>
        /// <param name="newInfo">Новая информация о массовой публикации.</param>
        /// <param name="oldInfo">Старая информация о массовой публикации.</param>
        public static void TrySaveMassMediaPublicationInfoInDB(Guid manProcId, Guid userId,
            ActionType actionType, ManagerProcedureDS.ManagerProcedureRow newInfo, ManagerProcedureDS.ManagerProcedureRow oldInfo = null)
        {
            try
            {
                string info = LogDescriptionHelper.GetEditLogDescription(newInfo, oldInfo);

                if (!string.IsNullOrEmpty(info))
                {
                    string description = LogDescriptionHelper.GetLogDescription(newInfo, actionType);
                    LogsController.RecordNewLogInfo(manProcId, userId, description,
                        SectionType.MassMediaPublications.GetDatabaseValue(),
                        info, "ManagerProcedure",
                        Guid.Empty, Guid.Empty, new DateTime(0), string.Empty);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытки сохранить информацию о Массовой публикации в ЖДП", ex);
            }
        }
        #endregion

        #endregion

        #region Конструкторы

        /// <summary>
        /// Конструктор контроллера для журнала действий.
        /// </summary>
        public ActionLogController()
        { }

        #endregion
    }
}
