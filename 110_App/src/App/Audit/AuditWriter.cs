/*
 * Records changes to several kinds of data rows in an audit journal, with one static WriteAudit
 * overload per row type. Each overload asks LogTextExtensions.DescribeChange for a description
 * built from the new row and the optional earlier row, and stops there when that text is null or
 * empty. Otherwise it builds action text from the row and the operation type. It then passes both
 * to AuditStore.A, together with a section value, StringTable entries and an identifier. Every
 * overload catches any exception and only logs it, so a failed audit never reaches the caller, and
 * the static logger is the only shared state.
 */
using System;
using App.Data4;
using App.Resources;
using OBVEVO.Domain.Logs;

namespace App.Audit
{
    /// <summary>
    /// The overloads differ only in the row type, the section value, the StringTable entries and
    /// which row field, if any, supplies the identifier. A new row type needs its own overload that
    /// follows the same pattern.
    /// </summary>
    public class AuditWriter
    {
        /// <summary>
        /// One logger for the whole class, used by the catch block of every overload.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(AuditWriter));

        /// <summary>
        /// Запись операции в журнал
        /// </summary>
        /// <param name="rootControlId"></param>
        /// <param name="controlId"></param>
        /// <param name="operationType"></param>
        /// <param name="dto"></param>
        /// <param name="dtoBefore"></param>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::CreditorRegistry.DebtAccount.ItemListRow dto, global::CreditorRegistry.DebtAccount.ItemListRow dtoBefore = null)
        {
            // The row field read for the identifier is also inside the try, so a null dto that
            // reaches dto.A ends in a logged error instead of an exception for the caller.
            try
            {
                // Формируем json с новыми данными объекта
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                // An empty or null description means no journal entry, and GetActionText is not
                // called either.
                if (!string.IsNullOrEmpty(changes))
                {
                    // Action text is built only once there is something to record.
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.BankruptcyEstate), changes, StringTable.tJ(), dto.A, default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                // The exception is logged with a fixed message and not rethrown, so the caller
                // cannot tell whether the entry was written.
                log.Error(StringTable.cfK(), ex);
            }
        }

        /// <summary>
        /// Пишем в журнал изменений
        /// </summary>
        /// <param name="rootControlId"></param>
        /// <param name="controlId"></param>
        /// <param name="operationType"></param>
        /// <param name="dto"></param>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::CreditorRegistry.DebtorsDataSet.DebtorsRow dto, global::CreditorRegistry.DebtorsDataSet.DebtorsRow dtoBefore = null)
        { 
            // dtoBefore defaults to null when the caller passes only the new row, and that null
            // goes straight into DescribeChange.
            try
            {
                // Формируем json с новыми данными объекта
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                // Same guard as the other overloads: an empty description writes nothing.
                if (!string.IsNullOrEmpty(changes))
                {
                    // This overload passes dto.RecordId as the identifier to AuditStore.A, while
                    // the item list overload passes dto.A.
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.BankruptcyEstate), changes, StringTable.tJ(), dto.RecordId, default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                // Uses its own StringTable entry for the log message, and the caller keeps
                // running.
                log.Error(StringTable.cfk(), ex);
            }
        }

        /// <summary>
        /// Пишем в журнал изменений
        /// </summary>
        /// <param name="rootControlId"></param>
        /// <param name="controlId"></param>
        /// <param name="operationType"></param>
        /// <param name="dto"></param>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::CreditorRegistry.AccountSet.AccountEntry dto, global::CreditorRegistry.AccountSet.AccountEntry dtoBefore = null)
        {
            // Account entries are filed under the BankAccounts section instead of
            // BankruptcyEstate, with dto.A as the identifier.
            try
            {
                // Формируем json с новыми данными объекта
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                if (!string.IsNullOrEmpty(changes))
                {
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.BankAccounts), changes, StringTable.cfL(), dto.A, default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                // Failure is logged and swallowed as in the other overloads.
                log.Error(StringTable.cfl(), ex);
            }
        }

        /// <summary>
        /// Пишем в журнал изменений
        /// </summary>
        /// <param name="rootControlId"></param>
        /// <param name="controlId"></param>
        /// <param name="operationType"></param>
        /// <param name="dto"></param>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::DataSync.DebtorBankCardDataSet.DebtorBankCardRow dto, global::DataSync.DebtorBankCardDataSet.DebtorBankCardRow dtoBefore = null)
        {
            // Card rows are filed under the BankCards section and identified by dto.Id.
            try
            {
                // Формируем json с новыми данными объекта
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                if (!string.IsNullOrEmpty(changes))
                {
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.BankCards), changes, StringTable.arh(), dto.Id, default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                log.Error(StringTable.cfM(), ex);
            }
        }

        /// <summary>
        /// Пишем в журнал изменений
        /// </summary>
        /// <param name="rootControlId"></param>
        /// <param name="controlId"></param>
        /// <param name="operationType"></param>
        /// <param name="dto"></param>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::DataSync.R.ContractLink dto, global::DataSync.R.ContractLink dtoBefore = null)
        {
            // No row field is passed as the identifier here: default(Guid) fills that argument,
            // and the entry is filed under Documents.
            try
            {
                // Формируем json с новыми данными объекта
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                if (!string.IsNullOrEmpty(changes))
                {
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.Documents), changes, StringTable.cfm(), default(Guid), default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                // Uses the same log message as the DocumentRow overload below.
                log.Error(StringTable.cfN(), ex);
            }
        }

        /// <summary>
        /// Пишем в журнал изменений
        /// </summary>
        /// <param name="rootControlId"></param>
        /// <param name="controlId"></param>
        /// <param name="operationType"></param>
        /// <param name="dto"></param>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::CreditorRegistry.DocumentDataSet.DocumentRow dto, global::CreditorRegistry.DocumentDataSet.DocumentRow dtoBefore = null)
        {
            // Also filed under Documents with default(Guid) in the identifier argument, but with a
            // different StringTable entry than the contract link overload.
            try
            {
                // Формируем json с новыми данными объекта
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                if (!string.IsNullOrEmpty(changes))
                {
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.Documents), changes, StringTable.BLv(), default(Guid), default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                // Shares its log message with the contract link overload.
                log.Error(StringTable.cfN(), ex);
            }
        }

        /// <summary>
        /// Procedure rows are filed under the Procedures section. Guid.Empty, the same value as
        /// default(Guid), fills the identifier argument.
        /// </summary>
        public static void WriteAudit(Guid rootControlId, Guid controlId, ActionType operationType, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow dto, global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow dtoBefore = null)
        {
            try
            {
                string changes = LogTextExtensions.DescribeChange(dto, dtoBefore);

                // As in every overload, nothing is written unless DescribeChange returned a
                // non-empty description.
                if (!string.IsNullOrEmpty(changes))
                {
                    string actionText = LogTextExtensions.GetActionText(dto, operationType);

                    // Пишем в БД
                    AuditStore.A(rootControlId, controlId, actionText, EnumExtension.GetDatabaseValue(SectionType.Procedures), changes, StringTable.arY(), Guid.Empty, default(Guid), default(DateTime), StringTable.ao());
                }
            }
            catch (Exception ex)
            {
                // Any failure in describing or storing the change is logged here and not passed
                // on.
                log.Error(StringTable.cfn(), ex);
            }
        }
    }
}
