/*
 * Drives the export-settings dialog for user action logs. It opens FormExportProps modally and
 * passes itself in, so the form can call back for the procedure list, the earliest log date of a
 * selection, the filtered logs and warning alerts. OpenForm returns the rows the form stored only
 * when the dialog ends with OK, and an empty sequence otherwise.
 */
using GARTARO.ActionLog.DAO;
using GARTARO.Data.CS.Documents.ExportExcel;
using GARTARO.Data.CS.UserActionLog.BO;
using GARTARO.Data.CS.UserActionLog.Forms;
using GARTARO.Data.CS.UserActionLog.Models;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.LogsDS;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;


namespace GARTARO.Data.CS.UserActionLog.Controllers
{
    public class UserActionLogController
    {
        private readonly UserActionProcedureDAO procedureDAO;
        private IWin32Window owner;

        public UserActionLogController(IWin32Window owner, UserActionProcedureDAO procedureDAO)
        {
            this.owner = owner;
            this.procedureDAO = procedureDAO;
        }

        public IEnumerable<LogsRow> OpenForm()
        {
            FormExportProps ourForm = new FormExportProps(this);

            if (ourForm.ShowDialog(owner) == DialogResult.OK)
            {
                return ourForm.Logs;
            }

            return Enumerable.Empty<LogsRow>();
        }

        public List<ProcedureInfoModel> GetProcedures(IDbConnection connection)
        {
            return procedureDAO.GetProcedures(connection);
        }
        
        /// <summary>
        /// If the selection size equals the total procedure count, the earliest log is requested
        /// over all procedures. Otherwise the ids are sent to the DAO in chunks.
        /// </summary>
        public DateTime GetEarliestLogDate(IDbConnection connection, List<Guid> guidList)
        {
            DateTime date = DateTime.Now.AddDays(-7);

            ActionLogDAO actionDAO = new ActionLogDAO(connection);

            if (procedureDAO.GetProceduresCount(connection) == guidList.Count)
            {
                date = actionDAO.GetFirstUserActionLog();
            }
            else
            {
                const int LIMIT = 500;
                // Each id's index divided by 500 forms the group key, so 1,200 ids give groups of
                // 500, 500 and 200. The grouping is lazy and evaluated when the DAO enumerates it.
                var groupedGuids = guidList.Select((id, index) => new { id, index })
                   .GroupBy(e => e.index / LIMIT)
                   .Select(group => group.Select(e => e.id).ToList());
                date = actionDAO.GetFirstUserActionLog(groupedGuids);
            }

            return date;
        }
        /// <summary>
        /// Keeps logs whose procedure id is among the selected guids and whose change date falls
        /// between PeriodStart and PeriodEnd inclusive. Only the date part is compared, so an entry
        /// at 23:59 on the end day is kept. The result is a deferred query, so the filters run
        /// again on each enumeration.
        /// </summary>
        public IEnumerable<LogsRow> GetFilteredLogs(ExportUserActionLogModel resiveModel)
        {
            var logs = LogsBO.GetAllWithInfo().Logs.Where(g => resiveModel.ProcedureGuids.Contains(g.manproc_id))
                .Where(g => (g.date_change.Date.CompareTo(resiveModel.PeriodStart.Date) >= 0 && g.date_change.Date.CompareTo(resiveModel.PeriodEnd.Date) <= 0));

            // The section filter applies only when at least one chapter is unchecked. With every
            // chapter checked, or an empty list, all sections pass.
            if (!HasAllChapter(resiveModel.Chapters))
            {
                var chaptersNames = GetChaptersNames(resiveModel.Chapters);
                logs = logs.Where(g => chaptersNames.Contains(g.name_section));
            }

            return logs;
        }
        /// <summary>
        /// ANDs IsChecked over all chapters, so an empty list yields true.
        /// </summary>
        private bool HasAllChapter(List<Chapter> chapters)
        {
            bool hasAllChapter = true;
            foreach (var chapter in chapters)
            {
                hasAllChapter &= chapter.IsChecked;
            }
            return hasAllChapter;
        }
        /// <summary>
        /// Collects the names of checked chapters, which must match name_section exactly.
        /// </summary>
        private List<string> GetChaptersNames(List<Chapter> chapters)
        {
            var chaptersNames = new List<string>();
            foreach (var chapter in chapters)
            {
                if (chapter.IsChecked)
                {
                    chaptersNames.Add(chapter.Name);
                }
            }
            return chaptersNames;
        }
        /// <summary>
        /// Shows an informational alert parented to the owner window.
        /// </summary>
        public void ShowWarnMessage(string message)
        {
            Alert.Info(owner, message);
        }
    }
}
