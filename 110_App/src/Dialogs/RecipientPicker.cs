namespace Dialogs
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Windows.Forms;
    using GARTARO.ActionLog.DAO;
    using AmaCore;
    using App.Data5;
    using CreditorRegistry;
    using DataSync;

    /// <summary>
    /// Выбор получателей по журналу действий.
    /// </summary>
    public class RecipientPicker
    {
        /// <summary>
        /// Владелец диалога.
        /// </summary>
        private readonly IWin32Window owner;

        /// <summary>
        /// Чтение процедур управляющих.
        /// </summary>
        private readonly ManagerProcedureDao procedureDao;

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="RecipientPicker" />.
        /// </summary>
        /// <param name="owner">Владелец диалога.</param>
        /// <param name="procedureDao">Чтение процедур управляющих.</param>
        public RecipientPicker(IWin32Window owner, ManagerProcedureDao procedureDao)
        {
            this.owner = owner;
            this.procedureDao = procedureDao;
        }

        /// <summary>
        /// Выбрать записи в диалоге.
        /// </summary>
        /// <returns>Выбранные записи.</returns>
        public IEnumerable<ActionLogDataSet.ActionRecord> SelectRecipients()
        {
            // The form receives this picker so it can call back into it to load procedures, dates
            // and filtered records while the dialog is open.
            ExportReportForm exportForm = new ExportReportForm(this);
            if (exportForm.ShowDialog(this.owner) == DialogResult.OK)
            {
                return exportForm.GetRecords();
            }

            // Cancel or close yields an empty sequence rather than null, so callers can enumerate
            // the result without a check.
            return Enumerable.Empty<ActionLogDataSet.ActionRecord>();
        }

        /// <summary>
        /// Получить список процедур управляющих.
        /// </summary>
        /// <param name="c">Подключение к базе данных.</param>
        /// <returns>Список процедур.</returns>
        public List<ProcedureItem> LoadManagerProcedures(System.Data.IDbConnection c)
        {
            return this.procedureDao.ReadAll(c);
        }

        /// <summary>
        /// Получить дату первого действия пользователей.
        /// </summary>
        /// <param name="c">Подключение к базе данных.</param>
        /// <param name="managersGuids">Идентификаторы процедур.</param>
        /// <returns>Дата первого действия пользователей.</returns>
        public DateTime GetLastActionDate(System.Data.IDbConnection c, List<Guid> managersGuids)
        {
            // Fallback when the count check fails to match: one week before the current moment.
            DateTime dateWithoutMinute = DateTime.Now;
            DateTime result = dateWithoutMinute.AddDays(-7);
            var actionLogDAO = new ActionLogDAO(c);
            // When every procedure is selected, the unfiltered query is used; comparing counts
            // assumes the list holds no duplicates or unknown ids.
            if (this.procedureDao.CountAll(c) == managersGuids.Count)
            {
                result = actionLogDAO.GetFirstUserActionLog();
            }
            else
            {
                // Ids are split into groups of at most 500 before querying, so no single query
                // carries the whole list; 1234 ids give groups of 500, 500 and 234.
                const int constPageSize = 500;
                IEnumerable<List<Guid>> managersGroup =
                    managersGuids
                        .Select((guid, index) => new { MaGuid = guid, MaIndex = index })
                        .GroupBy(g => g.MaIndex / constPageSize)
                        .Select(g => g.Select(v => v.MaGuid).ToList());
                result = actionLogDAO.GetFirstUserActionLog(managersGroup);
            }

            return result;
        }

        /// <summary>
        /// Получить записи.
        /// </summary>
        /// <param name="parameters">Параметры получения записей.</param>
        /// <returns>Список записей.</returns>
        public IEnumerable<ActionLogDataSet.ActionRecord> FilterRecipients(ReportRequest parameters)
        {
            // The query is deferred: the filters below run only when the caller enumerates the
            // result, and each enumeration repeats them.
            IEnumerable<ActionLogDataSet.ActionRecord> records = UserActionLogDataAccess.GetAllLogsDetailed().ActionLog.Where(record =>
                parameters.Procedures.Contains(record.ProcedureId));

            // The comparison uses calendar dates only, so both bounds are inclusive whatever time
            // of day they carry.
            records = records.Where(record =>
                record.ActionDate.Date.CompareTo(parameters.PeriodStart.Date) >= 0 &&
                record.ActionDate.Date.CompareTo(parameters.PeriodEnd.Date) <= 0);

            // When every section is checked, the section filter is skipped entirely, so records
            // with a section missing from the list still pass.
            if (!this.IsAllTypesContains(parameters.Chapters))
            {
                List<string> filteredTypes = this.GetFilteredTypes(parameters.Chapters);
                records = records.Where(record => filteredTypes.Contains(record.Chapter));
            }

            return records;
        }

        /// <summary>
        /// Показать информационное сообщение.
        /// </summary>
        /// <param name="message">Текст сообщения.</param>
        public void ShowMessage(string message)
        {
            MessageDisplay.ShowInformation(this.owner, message);
        }

        /// <summary>
        /// Проверка, отмечены ли все разделы.
        /// </summary>
        /// <param name="types">Разделы.</param>
        /// <returns>Да/Нет.</returns>
        private bool IsAllTypesContains(List<ChapterItem> types)
        {
            // An empty list counts as all checked, so no section filter is applied.
            bool result = true;
            foreach (ChapterItem itemType in types)
            {
                result &= itemType.IsChecked;
            }

            return result;
        }

        /// <summary>
        /// Получить отмеченные разделы.
        /// </summary>
        /// <param name="types">Разделы, которые нужно проверить.</param>
        /// <returns>Список названий отмеченных разделов.</returns>
        private List<string> GetFilteredTypes(List<ChapterItem> types)
        {
            List<string> result = new List<string>();
            foreach (ChapterItem itemType in types)
            {
                if (itemType.IsChecked)
                {
                    result.Add(itemType.Name);
                }
            }

            return result;
        }
    }
}
