#region

using System;
using System.Runtime.InteropServices;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;
using SecLogs = OBVEVO.Domain.Logs;

#endregion

namespace App.Data4
{
    /// <summary>
    ///     Вспомогательный модуль для работы с лог-модулем.
    /// </summary>
    [StandardModule]
    [ComVisible(true)]
    public sealed class AuditLogModule
    {
        /// <summary>
        ///     Метод для автоматического добавления записи непосредственно в объект лог-менаджера
        /// </summary>
        /// <param name="logData">DtMan (Лог-менаджер)</param>
        /// <param name="logInfo">Запись лога</param>
        public static void AddLog(UserActionLogDataSet logData, SecLogs.LogInfo logInfo)
        {
            // FillRow sets LogId and RecordDate exactly as stored in logInfo. They are not
            // defaulted here, so a LogInfo built outside CreateLogInfo keeps whatever it carries.
            UserActionLogDataSet.UserActionLogRow row = logData.UserActionLog.NewUserActionLogRow();
            FillRow(row, logInfo);
            logData.UserActionLog.AddUserActionLogRow(row);
        }

        /// <summary>
        ///     Метод для автоматического добавления записи непосредственно в объект лог-менаджера (Тип 2)
        /// </summary>
        /// <param name="logData">DtMan (Лог-менаджер)</param>
        /// <param name="procedureId">ManProc_id (Идентификатор УП)</param>
        /// <param name="userId">UserId (Идентификатор пользователя, производившего действие)</param>
        /// <param name="action">ActionType (Действие)</param>
        /// <param name="section">SectionType (Секция, в которой было изменение)</param>
        /// <param name="description">Description (Описание действия)</param>
        /// <param name="tableName">TableName (Таблица, в которой произошли изменения)</param>
        /// <param name="recordId">Guid записи в таблице</param>
        /// <param name="logId">Guid записи в логах</param>
        /// <param name="dateChange">Дата производства действия</param>
        /// <param name="filePath">Путь к файлу</param>
        public static void AddLog(UserActionLogDataSet logData,
            Guid procedureId, Guid userId,
            string action, string section,
            string description, string tableName,
            Guid recordId = new Guid(),
            Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = "")
        {
            // The row is filled fully before it is attached to the table.
            UserActionLogDataSet.UserActionLogRow row = logData.UserActionLog.NewUserActionLogRow();
            FillRow(row, procedureId, userId, action, section, description, tableName, recordId, logId, dateChange, filePath);
            logData.UserActionLog.AddUserActionLogRow(row);
        }

        /// <summary>
        ///     Заполняет строку лога данными записи, переводя ActionType и SectionType в строки, пригодные для записи.
        /// </summary>
        /// <param name="row">Строка лога</param>
        /// <param name="logInfo">Запись лога</param>
        public static void FillRow(UserActionLogDataSet.UserActionLogRow row, SecLogs.LogInfo logInfo)
        {
            row.LogId = logInfo.LogId;
            row.ManProcId = logInfo.ManProcId;
            row.UserId = logInfo.UserId;
            row.RecordId = logInfo.RecordId;
            row.RecordDate = logInfo.RecordDate;
            // Enums are stored as their database strings. ParseActionType and ParseSectionType
            // read them back.
            row.ActionType = SecLogs.EnumExtension.GetDatabaseValue(logInfo.ActionType);
            row.SectionType = SecLogs.EnumExtension.GetDatabaseValue(logInfo.SectionType);
            row.Description = logInfo.Description;
            row.TableName = logInfo.TableName;
            row.FilePath = logInfo.FilePath;
        }

        /// <summary>
        ///     Заполняет строку лога переданными данными.
        /// </summary>
        /// <param name="row">Строка лога</param>
        /// <param name="procedureId">Идентификатор УП</param>
        /// <param name="userId">Идентификатор пользователя</param>
        /// <param name="action">Действие</param>
        /// <param name="section">Секция</param>
        /// <param name="description">Описание</param>
        /// <param name="tableName">Таблица</param>
        /// <param name="recordId">Guid записи в таблице</param>
        /// <param name="logId">Guid записи в логах</param>
        /// <param name="dateChange">Дата производства действия</param>
        /// <param name="filePath">Путь к файлу</param>
        public static void FillRow(UserActionLogDataSet.UserActionLogRow row,
            Guid procedureId, Guid userId,
            string action, string section,
            string description, string tableName,
            Guid recordId = new Guid(),
            Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = "")
        {
            // An empty Guid is replaced with a new one. A log id passed in explicitly is kept
            // unchanged.
            row.LogId = logId == default(Guid) ? Guid.NewGuid() : logId;
            row.ManProcId = procedureId;
            row.UserId = userId;
            row.RecordId = recordId;
            // An unset date (DateTime.MinValue) becomes the local current time.
            row.RecordDate = DateTime.Compare(dateChange, DateTime.MinValue) == 0 ? DateTime.Now : dateChange;
            row.ActionType = action;
            row.SectionType = section;
            row.Description = description;
            row.TableName = tableName;
            row.FilePath = filePath;
        }
    }
}
