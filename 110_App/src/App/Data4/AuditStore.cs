#region

using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using GARTARO.DBHelpers;
using App.Resources;
using CreditorRegistry;
using DataSync;
using OBVEVO.Domain.Logs;

#endregion

namespace App.Data4
{
    /// <summary>
    ///     Интерфейс доступа к лог-модулю
    /// </summary>
    [ComVisible(true)]
    public class AuditStore
    {
        /// <summary>
        /// Rows accumulate here until Save pushes them out. Nothing in this class clears the set
        /// after Save, so a second Save passes the same rows again.
        /// </summary>
        private UserActionLogDataSet _logData;

        private UserActionLogDataSet LogData
        {
            get { return _logData; }
            set { _logData = value; }
        }

        /// <summary>
        /// Пустой конструктр, создает базу данных в памяти
        /// </summary>
        public AuditStore()
        {
            // A fresh, empty set. The static Log, LogDocument and LogChange helpers each build
            // one, so every call writes exactly its own rows.
            LogData = new UserActionLogDataSet();
        }

        /// <summary>
        ///     Конструктор, работает с DataSet, полученным из хранимой процедуры.
        /// </summary>
        /// <param name="logData">Ссылка на DataSet</param>
        public AuditStore(UserActionLogDataSet logData)
        {
            // The caller's set is used as is, not copied. Rows added here appear in that set, and
            // Save writes whatever rows it already held.
            LogData = logData;
        }

        /// <summary>
        /// Every row gets a new LogId and the current local time. Callers of AddRecord cannot
        /// supply either one.
        /// </summary>
        private UserActionLogDataSet.UserActionLogRow NewLogRow()
        {
            UserActionLogDataSet.UserActionLogRow row = LogData.UserActionLog.NewUserActionLogRow();
            // A fresh Guid per row keeps two records of the same action on the same record
            // distinct.
            row.LogId = Guid.NewGuid();
            row.RecordDate = DateTime.Now;
            return row;
        }

        /// <summary>
        ///     Добавление записи в БД памяти
        /// </summary>
        /// <param name="tableName">Название таблицы.</param>
        /// <param name="section">Секция.</param>
        /// <param name="recordId">Guid записи</param>
        /// <param name="description">Описание изменений.</param>
        /// <param name="action">Действие.</param>
        /// <param name="userId">Guid пользователя.</param>
        /// <param name="procedureId">Guid учетной процедуры.</param>
        public void AddRecord(string tableName, string section, Guid recordId, string description, string action, Guid userId, Guid procedureId)
        {
            // The row is only detached until the Add call below. Setting columns first means the
            // table sees a filled row when it is attached.
            UserActionLogDataSet.UserActionLogRow row = this.NewLogRow();

            row.ActionType = action;
            row.UserId = userId;
            row.ManProcId = procedureId;
            row.Description = description;
            row.SectionType = section;
            row.RecordId = recordId;
            row.TableName = tableName;

            // The row goes into the in-memory table only. Nothing reaches the database until Save
            // is called.
            LogData.UserActionLog.AddUserActionLogRow(row);
        }

        /// <summary>
        /// Добавление записи об изменении договора о долевом участии
        /// </summary>
        /// <param name="row"> Договор о долевом участии </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(AccountDataSet.TransactionRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // The numeric column is cast straight to ReportSection. Values outside Added, Changed
            // and Deleted add an empty suffix, so the action text stays unchanged.
            action += this.GetActionText((RecordHelper.ReportSection)row.Amount);
            // All register-related overloads log under the registry section text and take the
            // row's own table name. Only the id column differs between them.
            this.AddRecord(row.Table.TableName, StringTable.RegistrySectionText(), row.TransactionId, description, action, userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об изменении вступившего в силу реестра
        /// </summary>
        /// <param name="row"> Вступивший в силу реестр </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(InternalDataSet.RecordRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // Same cast as in the transaction overload, here taken from Quantity.
            action += this.GetActionText((RecordHelper.ReportSection)row.Quantity);
            this.AddRecord(row.Table.TableName, StringTable.RegistrySectionText(), row.TrackingId, description, action, userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об изменении движения реестра
        /// </summary>
        /// <param name="row"> Движение реестра </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(InternalDataSet.InternalDataRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // Here the section value comes from Count rather than Quantity.
            action += this.GetActionText((RecordHelper.ReportSection)row.Count);
            this.AddRecord(row.Table.TableName, StringTable.RegistrySectionText(), row.OrderId, description, action, userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об истечении срок реестра
        /// </summary>
        /// <param name="row"> Истечение срок реестра </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(InternalDataSet.FlagRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // The record id for this kind of row is RecordId, not TrackingId.
            action += this.GetActionText((RecordHelper.ReportSection)row.Quantity);
            this.AddRecord(row.Table.TableName, StringTable.RegistrySectionText(), row.RecordId, description, action, userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об требовании к АУ
        /// </summary>
        /// <param name="row"> Требование к АУ </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(InternalDataSet.PaymentRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // Same pattern as the flag rows: section from Quantity, id from RecordId.
            action += this.GetActionText((RecordHelper.ReportSection)row.Quantity);
            this.AddRecord(row.Table.TableName, StringTable.RegistrySectionText(), row.RecordId, description, action, userId, procedureId);
        }

        /// <summary>
        ///     Представление действия в виде удобочитаемой строчки.
        /// </summary>
        /// <param name="section">Действие</param>
        /// <returns>Строка</returns>
        public string GetActionText(RecordHelper.ReportSection section)
        {
            // ReSharper disable once SwitchStatementMissingSomeCases
            // Смысл в том что всё равно выбираем значения по умолчанию, какой бы тип действия мы ни передали.
            switch (section)
            {
                // Only these three values produce text. Any other section yields an empty string,
                // so callers can append the result unconditionally.
                case RecordHelper.ReportSection.Added:
                    return StringTable.AddedText();
                case RecordHelper.ReportSection.Changed:
                    return StringTable.ChangedText();
                case RecordHelper.ReportSection.Deleted:
                    return StringTable.DeletedText();
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        ///     Добавление записи об изменении заявления о банкротстве
        /// </summary>
        /// <param name="row"> Заявление о банкротстве </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(MailOutDataSet.MailOutRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // Case-section overloads differ only in the suffix appended to the action text. The
            // action argument should not already contain it, or it will appear twice.
            this.AddRecord(row.Table.TableName, StringTable.CaseSectionText(), row.Id, description, action + StringTable.StatementSuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об изменении кредитора
        /// </summary>
        /// <param name="row"> Кредитор </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(IncomingMailDataSet.IncomingMailRow row, string action, string description, Guid userId, Guid procedureId)
        {
            this.AddRecord(row.Table.TableName, StringTable.CaseSectionText(), row.Id, description, action + StringTable.CreditorSuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об протоколе
        /// </summary>
        /// <param name="row"> Протокол </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(RecordSet4.RecordRow row, string action, string description, Guid userId, Guid procedureId)
        {
            this.AddRecord(row.Table.TableName, StringTable.CaseSectionText(), row.Id, description, action + StringTable.ProtocolSuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об реестре требований кредиторов
        /// </summary>
        /// <param name="row"> Реестр требований кредиторов </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(ProcedureHelper.ClaimRegistryRow row, string action, string description, Guid userId, Guid procedureId)
        {
            this.AddRecord(row.Table.TableName, StringTable.CaseSectionText(), row.Id, description, action + StringTable.ClaimRegistrySuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об реестре требований текущих платежей
        /// </summary>
        /// <param name="row"> Реестр требований текущих платежей </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(CurrentPaymentRegistryDataSet.CurrentPaymentRegistryRow row, string action, string description, Guid userId, Guid procedureId)
        {
            this.AddRecord(row.Table.TableName, StringTable.CaseSectionText(), row.Id, description, action + StringTable.CurrentPaymentsSuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об сообщении
        /// </summary>
        /// <param name="row"> Сообщение </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(ChangeSet.ChangeRow row, string action, string description, Guid userId, Guid procedureId)
        {
            this.AddRecord(row.Table.TableName, StringTable.CaseSectionText(), row.Id, description, action + StringTable.MessageSuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об документе
        /// </summary>
        /// <param name="row"> Документ </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(BankContactCollection.ContactRow row, string action, string description, Guid userId, Guid procedureId)
        {
            // Contact rows are logged under the contact section, though the suffix is the document
            // one.
            this.AddRecord(row.Table.TableName, StringTable.ContactSectionText(), row.Id, description, action + StringTable.DocumentSuffix(), userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об комментарии
        /// </summary>
        /// <param name="row"> Комментарий </param>
        /// <param name="action"> Действие</param>
        /// <param name="description"> Описание </param>
        /// <param name="userId"> Guid пользователя</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(CreditorRegistryDataSet.CreditorRegistryRow row, string action, string description, Guid userId, Guid procedureId, bool primarySection = false, bool secondarySection = false)
        {
            // primarySection takes precedence: if both flags are true, the primary text is used.
            string section;

            if (primarySection)
            {
                section = StringTable.CreditorPrimarySectionText();
            }
            else
            {
                if (secondarySection)
                {
                    section = StringTable.CreditorSecondarySectionText();
                }
                else
                {
                    section = StringTable.CreditorSectionText();
                }
            }

            // Unlike the other overloads, no suffix is added to the action text. The row id comes
            // from Identifier.
            this.AddRecord(row.Table.TableName, section, row.Identifier, description, action, userId, procedureId);
        }

        /// <summary>
        ///     Добавление записи об счёте
        /// </summary>
        /// <param name="row"> Счёт </param>
        /// <param name="description"> Описание</param>
        /// <param name="action"> Действие </param>
        /// <param name="user"> Пользователь</param>
        /// <param name="procedureId"> Guid учетной процедуры</param>
        public void AddRecord(BankAccountDataSet.BankAccountRow row, string description, string action, global::GARTARO.Domain.User user, Guid procedureId)
        {
            // Parameter order here is description, then action, the reverse of the other
            // overloads. user must not be null, since its Id is read directly.
            this.AddRecord(row.Table.TableName, StringTable.AccountSectionText(), row.Id, description, action, user.Id, procedureId);
        }

        /// <summary>
        ///     Переносит все записи из БД памяти в БД на постоянной основе.
        /// </summary>
        /// <param name="transaction">Транзакция или null</param>
        public void Save(IDbTransaction transaction = null)
        {
            // Writes every row the set currently holds, including rows already saved by an earlier
            // call. With a null transaction the call runs without one.
            UserActionLogDataAccess.InsertLogs(LogData, transaction);
        }

        /// <summary>
        ///     Статичный способ добавить запись в базу логов на основании начальных данных и сведений о созданном файле.
        /// </summary>
        /// <param name="procedureId">ManProcId</param>
        /// <param name="userId">UserId</param>
        /// <param name="documentKind">Вид документа. Записывается в описание события.</param>
        /// <param name="filePath">Путь к создаваемому файлу. Записывается в лог вместе с описанием события</param>
        /// <param name="recordId">RecordId, по умолчанию Guid.Empty</param>
        /// <param name="actionType">Действие, по умолчанию ActionType.GenerateDocument</param>
        /// <param name="sectionType">Тип секции, по умолчанию SectionType.Documents</param>
        /// <param name="tableName">Наименование таблицы с данными, по умолчанию "Document".</param>
        public static void LogDocument(Guid procedureId, Guid userId, string documentKind, string filePath,
            Guid recordId = new Guid(), ActionType actionType = ActionType.GenerateDocument,
            SectionType sectionType = SectionType.Documents, string tableName = "Document")
        {
            // An empty or whitespace path means no document was produced. Nothing is logged in
            // that case, and no exception is raised.
            if (string.IsNullOrWhiteSpace(filePath))
            {
                return;
            }

            // Проверка наличия созданного документа производится в этом же методе.
            if (!File.Exists(filePath))
            {
                return;
            }

            // Passing Guid.Empty and DateTime.MinValue makes CreateLogInfo generate a new log id
            // and stamp the current time.
            LogInfo logInfo = CreateLogInfo(procedureId, userId, actionType, sectionType, BuildDocumentDescription(documentKind, filePath), tableName, recordId, Guid.Empty, DateTime.MinValue, filePath);

            // A throwaway store, so only this one record is saved.
            AuditStore store = new AuditStore();
            store.Add(logInfo);
            store.Save();
        }

        /// <summary>
        ///     Статичный способ добавить запись в базу логов на основании начальных данных.
        /// </summary>
        /// <param name="procedureId">Guid УП </param>
        /// <param name="userId">Guid пользователя, произведший действие </param>
        /// <param name="actionType">Тип действия</param>
        /// <param name="sectionType">Тип секции</param>
        /// <param name="description">Описание события</param>
        /// <param name="tableName">Название таблицы/секции, в которой произведено действие. </param>
        /// <param name="recordId">Guid записи в таблице. Необязательный параметр. </param>
        /// <param name="logId">Guid записи в логах </param>
        /// <param name="dateChange">Дата производства действия </param>
        /// <param name="filePath">Путь к файлу. Заполняется только при создании печатных форм/документов</param>
        public static void Log(Guid procedureId, Guid userId, ActionType actionType, SectionType sectionType,
            string description, string tableName, Guid recordId = new Guid(),
            Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = "")
        {
            // Default logId and dateChange are replaced with a new Guid and the current time
            // inside CreateLogInfo.
            LogInfo logInfo =
                CreateLogInfo(procedureId, userId, actionType, sectionType, description, tableName, recordId, logId, dateChange, filePath);

            AuditStore store = new AuditStore();
            store.Add(logInfo);
            store.Save();
        }

        /// <summary>
        ///     Статичный способ добавить запись в базу логов на основании начальных данных. Тип 2 (Внесение изменений)
        /// </summary>
        /// <param name="ownerId">Guid Основной записи </param>
        /// <param name="userId">Guid пользователя, произведший действие </param>
        /// <param name="action">Тип действия</param>
        /// <param name="section">Тип секции</param>
        /// <param name="description">Описание события</param>
        /// <param name="tableName">Название таблицы/секции, в которой произведано действие. </param>
        /// <param name="recordId">Guid записи в таблице. Необязательный параметр. </param>
        /// <param name="logId">Guid записи в логах </param>
        /// <param name="dateChange">Дата производства действия </param>
        /// <param name="filePath">Путь к файлу. Заполняется только при создании печатных форм/документов</param>
        public static void LogChange(Guid ownerId, Guid userId, string action, string section,
            string description, string tableName, Guid recordId = new Guid(),
            Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = "")
        {
            // Action and section stay as raw strings here. They are not converted from the enums.
            AuditStore store = new AuditStore();
            store.AddChange(ownerId, userId, action, section, description, tableName, recordId, logId, dateChange, filePath);
            store.Save();
        }

        /// <summary>
        ///     Сформировать описание события для журнала логов о созданном документе.
        /// </summary>
        /// <param name="documentKind">Вид документа.</param>
        /// <param name="filePath">Абсолютный путь к файлу.</param>
        /// <returns>Готовая строка для записи лога на постоянной основе</returns>
        public static string BuildDocumentDescription(string documentKind, string filePath)
        {
            // Produces the kind line, a blank line, then the path line, in that order.
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat(StringTable.DocumentKindFormat(), documentKind).AppendLine();
            builder.AppendLine();
            builder.AppendFormat(StringTable.DocumentPathFormat(), filePath);
            return builder.ToString();
        }

        /// <summary>
        ///     Добавление лога
        /// </summary>
        public void Add(LogInfo logInfo)
        {
            // Converts the enum values to their database strings when filling the row.
            AuditLogModule.AddLog(LogData, logInfo);
        }


        /// <summary>
        ///     Редактирование записи лога (Тип 2 - Внесение изменений в CP)
        /// </summary>
        /// <param name="ownerId">Id существующей основной записи</param>
        /// <param name="userId">ID пользователя</param>
        /// <param name="action">Тип действия</param>
        /// <param name="section">Секция, в которой совершено действие</param>
        /// <param name="description">Описание</param>
        /// <param name="tableName">Таблица, в которой совершено действие</param>
        public void AddChange(Guid ownerId, Guid userId, string action, string section,
            string description, string tableName, Guid recordId = new Guid(),
            Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = "")
        {
            // Default logId and dateChange are resolved in FillRow, the same way as in
            // CreateLogInfo.
            AuditLogModule.AddLog(LogData, ownerId, userId, action, section, description, tableName, recordId, logId, dateChange, filePath);
        }

        /// <summary>
        ///     Преобразует строку лога в запись лога.
        /// </summary>
        /// <param name="row">Строка лога</param>
        /// <returns>Запись лога</returns>
        public static object ToLogInfo(UserActionLogDataSet.UserActionLogRow row)
        {
            // A null RecordId column maps to Guid.Empty, so reading does not throw. Action and
            // section strings are parsed back to enums, and unmatched text becomes the enums'
            // default value.
            return CreateLogInfo(row.ManProcId, row.UserId, ParseActionType(row.ActionType), ParseSectionType(row.SectionType), row.Description, row.TableName, row.IsRecordIdNull() ? Guid.Empty : row.RecordId, row.LogId, row.RecordDate, row.FilePath);
        }

        /// <summary>
        ///     Сформировать запись лога на основании начальных параметров.
        /// </summary>
        /// <returns>Запись лога</returns>
        public static LogInfo CreateLogInfo(Guid procedureId, Guid userId, ActionType actionType, SectionType sectionType,
            string description, string tableName, Guid recordId = new Guid(),
            Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = "")
        {
            // A default Guid or DateTime.MinValue counts as "not given". An explicit Guid.Empty
            // log id is therefore never kept.
            LogInfo logInfo = new LogInfo
            {
                LogId = logId == default(Guid) ? Guid.NewGuid() : logId,
                ManProcId = procedureId,
                UserId = userId,
                RecordId = recordId,
                RecordDate = DateTime.Compare(dateChange, DateTime.MinValue) == 0 ? DateTime.Now : dateChange,
                ActionType = actionType,
                SectionType = sectionType,
                Description = description,
                TableName = tableName,
                FilePath = filePath
            };

            return logInfo;
        }

        /// <summary>
        ///     Метод, необходимый для сравнения атрибутов энумов
        /// </summary>
        /// <param name="text">Строка для конвертации</param>
        /// <returns>Тип действия</returns>
        public static ActionType ParseActionType(string text)
        {
            // Matches by substring, so an action stored with an added suffix still resolves. Enum
            // values with an empty database value are skipped, because Contains("") would match
            // any text. The first match in declaration order wins. No match returns
            // default(ActionType). A null text throws.
            return Enum.GetValues(typeof (ActionType))
                .OfType<ActionType>()
                .Where(type => !string.IsNullOrEmpty(EnumExtension.GetDatabaseValue(type)))
                .FirstOrDefault(type => text.Contains(EnumExtension.GetDatabaseValue(type)));
        }

        /// <summary>
        ///     Метод, необходимый для сравнения атрибутов энумов
        /// </summary>
        /// <param name="text">Строка для конвертации</param>
        /// <returns>Тип секции</returns>
        public static SectionType ParseSectionType(string text)
        {
            // Exact match, with null treated as empty on both sides. An enum value without a
            // database value therefore matches null or empty text. No match returns
            // default(SectionType).
            return Enum.GetValues(typeof (SectionType))
                .OfType<SectionType>()
                .FirstOrDefault(type => string.Equals(EnumExtension.GetDatabaseValue(type) ?? string.Empty, text ?? string.Empty));
        }
    }
}
