/*
 * Moves each report in a list to the stored, ready, approved or sent status. Each method skips
 * reports that already have the target status. For the rest it asks the preview bridge for a file
 * name from the report's ManProcId and resets the period to the quarter that QuarterHelper gives
 * for the current date. It then fills any missing earlier-stage dates with the current time and
 * sets editability through the bridge. The only shared state is the injected bridge.
 */
using OBVEVO.Domain.MassReport;
using OBVEVO.SharpUtils;
using GARTARO.MassReport.Interfaces;
using System;
using System.Collections.Generic;

namespace GARTARO.MassReport.Core.Services
{
    internal class ReportActionService
    {
        /// <summary>
        /// Supplies file names and editability changes; all four methods call it for every report
        /// they change.
        /// </summary>
        private readonly IReportPreviewBridge _reportPreviewBridge;

        public ReportActionService(IReportPreviewBridge reportPreviewBridge)
        {
            _reportPreviewBridge = reportPreviewBridge;
        }

        /// <summary>
        /// Устанавливает статус отчётов в "Сохранён"
        /// </summary>
        internal void MakeStore(List<Report> reports)
        {
            // The list must not be null; an empty list changes nothing. Reports are changed in
            // place, not copied.
            foreach (Report report in reports)
            {
                // Reports already stored are skipped, so repeated calls leave their file name,
                // dates and period untouched.
                if (report.Status != ReportStatus.Stored)
                {
                    report.Status = ReportStatus.Stored;
                    report.FileName = _reportPreviewBridge.SetFileName(report.ManProcId);
                    // Unlike the later stages, this overwrites the stored date every time. It also
                    // clears the ready date, because the report goes back to an editable state.
                    report.StoredDate = DateTime.Now;
                    report.PeriodStartDate = QuarterHelper.GetQuarterByDate(DateTime.Now).StartDate;
                    report.PeriodEndDate = QuarterHelper.GetQuarterByDate(DateTime.Now).EndDate;
                    report.ReadyDate = null;
                    // Only this method passes true, so only stored reports become editable; the
                    // other three pass false.
                    _reportPreviewBridge.ChangeDocumentEditability(report, true);
                }
            }
        }

        /// <summary>
        /// Устанавливает статус отчётов в "Готов"
        /// </summary>
        internal void MakeReady(List<Report> reports)
        {
            foreach (Report report in reports)
            {
                if (report.Status != ReportStatus.Ready)
                {
                    report.Status = ReportStatus.Ready;
                    report.FileName = _reportPreviewBridge.SetFileName(report.ManProcId);
                    report.PeriodStartDate = QuarterHelper.GetQuarterByDate(DateTime.Now).StartDate;
                    report.PeriodEndDate = QuarterHelper.GetQuarterByDate(DateTime.Now).EndDate;
                    // Null and DateTime.MinValue both count as unset, so only a missing stored
                    // date gets the current time and an existing one is kept.
                    if (report.StoredDate == null || report.StoredDate == DateTime.MinValue)
                        report.StoredDate = DateTime.Now;
                    report.ReadyDate = DateTime.Now;
                    // Clears any approve date left from an earlier approval, so MakeApproved sets
                    // a fresh one.
                    report.ApproveDate = null;
                    _reportPreviewBridge.ChangeDocumentEditability(report, false);
                }
            }
        }

        /// <summary>
        /// Устанавливает статус отчётов в "Согласован"
        /// </summary>
        internal void MakeApproved(List<Report> reports)
        {
            foreach (Report report in reports)
            {
                if (report.Status != ReportStatus.Approved)
                {
                    report.Status = ReportStatus.Approved;
                    report.FileName = _reportPreviewBridge.SetFileName(report.ManProcId);
                    report.PeriodStartDate = QuarterHelper.GetQuarterByDate(DateTime.Now).StartDate;
                    report.PeriodEndDate = QuarterHelper.GetQuarterByDate(DateTime.Now).EndDate;
                    if (report.StoredDate == null || report.StoredDate == DateTime.MinValue)
                        report.StoredDate = DateTime.Now;
                    if (report.ReadyDate == null || report.ReadyDate == DateTime.MinValue)
                        report.ReadyDate = DateTime.Now;
                    report.ApproveDate = DateTime.Now;
                    // Clearing the sent date means that if this report is later passed to
                    // MakeSent, it gets a new sent date.
                    report.SentDate = null;
                    _reportPreviewBridge.ChangeDocumentEditability(report, false);
                }
            }
        }

        /// <summary>
        /// Устанавливает статус отчётов в "Отправлен"
        /// </summary>
        internal void MakeSent(List<Report> reports)
        {
            foreach (Report report in reports)
            {
                if (report.Status != ReportStatus.Sent)
                {
                    report.Status = ReportStatus.Sent;
                    report.FileName = _reportPreviewBridge.SetFileName(report.ManProcId);
                    report.PeriodStartDate = QuarterHelper.GetQuarterByDate(DateTime.Now).StartDate;
                    report.PeriodEndDate = QuarterHelper.GetQuarterByDate(DateTime.Now).EndDate;
                    if (report.StoredDate == null || report.StoredDate == DateTime.MinValue)
                        report.StoredDate = DateTime.Now;
                    if (report.ReadyDate == null || report.ReadyDate == DateTime.MinValue)
                        report.ReadyDate = DateTime.Now;
                    // Example: a ready report with no approve date that is sent now gets the same
                    // current time for ApproveDate and SentDate, and keeps its stored and ready
                    // dates.
                    if (report.ApproveDate == null || report.ApproveDate == DateTime.MinValue)
                        report.ApproveDate = DateTime.Now;
                    report.SentDate = DateTime.Now;
                    _reportPreviewBridge.ChangeDocumentEditability(report, false);
                }
            }
        }
    }
}
