/*
 * Collects the document bodies of one manager procedure's completed actions, ordered by completion
 * date from earliest to latest.
 */
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService
{
    public class ActionReportService
    {
        private Guid manProc;

        public ActionReportService(Guid manProcId)
        {
            manProc = manProcId;
        }

        public List<string> GetActionReport()
        {
            ActionStatusDS actionStatusDS = ActionStatusBO.GetByProcedure(manProc);
            // Drops rows whose body is null, empty or whitespace only, and rows with no done date,
            // before sorting by done date.
            var actionStatusRows = (from x in actionStatusDS.ActionStatus where !x.Isdocument_bodyNull() && x.document_body.Trim() != string.Empty && !x.Isdone_dateNull() orderby x.done_date select x).ToList();
            return new List<string>((from x in actionStatusRows select x.document_body).ToList());
        }
    }
}
