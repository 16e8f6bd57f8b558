/*
 * Builds a ShipmentInfo summary of one procedure. A contact row supplies the carrier number. The
 * procedure row supplies the case number, formatted dates and status texts. The procedure's
 * continuation records become a list of period labels. The two public entry points differ only in
 * where the procedure and contact rows come from: a repository lookup or an already loaded
 * PersonalPropertyContext. Both seed a stop date from the procedure row and pass it by ref to
 * BuildContinuePeriods, which may replace or clear it, so the Remarks date is formatted only after
 * that call.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Reports2
{
    using App.Core;
    using App.Forms2;
    using App.Resources;
    using BankCards;
    using CreditorRegistry;
    using DataAccess;
    using DataSync;
    using OBVEVO.Domain.Procedures;

    public class ProcedureInfoBuilder
    {
        public static ShipmentInfo BuildProcedureInfo(
            ManagerProcedureDataSet.ManagerProcedureRow aProcedure, DateTime aMoneyDate)
        {
            BankContactCollection aProcedureInfo = AddressRepository.LoadByKey(aProcedure.IdentifierValue2, null, null);
            if (aProcedureInfo.Contacts.Count == 0)
            {
                // поскольку в нашей БД нет записи о данной процедуре возвращаем не звполненый обект данной структуры , что бы деведжг гет не падал
                return new ShipmentInfo();
            }
            // Only the first contact row is used; any further rows in the collection are ignored.
            BankContactCollection.ContactRow _procedureInstance = aProcedureInfo.Contacts[0];

            // The stop date starts as DateValue8 when Column15 is set and is null otherwise. It is
            // only a seed, because BuildContinuePeriods receives it by ref and may overwrite or
            // clear it.
            DateTime? _stopDate = null;
            if (!aProcedure.IsColumn15Null())
            {
                _stopDate = aProcedure.DateValue8;
            }

            // This call must run before Remarks is filled in. It can set the stop date to a
            // continuation date, or null it when the matching continuation is resolved after
            // aMoneyDate.
            ReportLabels[] _periods = BuildContinuePeriods(ProcedureService.GetContinueInfosAscending(aProcedure), aMoneyDate, ref _stopDate);

            ShipmentInfo retVal = new ShipmentInfo();
            retVal.SetCarrier(!_procedureInstance.IsNumberNull() ? _procedureInstance.Number : null);
            retVal.SetTrackingNumber(!aProcedure.IsCaseNumberNull() ? aProcedure.CaseNumber : null);

            PropertyRecord debtorInfo = new PropertyRecord();
            debtorInfo.Description = !aProcedure.IsColumn03Null() ? DateFormatter.FormatDate(aProcedure.DateValue5) : null;
            debtorInfo.Location = DateFormatter.FormatDate(aProcedure.DateValue1);
            debtorInfo.Owner = !aProcedure.IsColumn36Null() ? DateFormatter.FormatDate(aProcedure.DateValue13) : null;
            debtorInfo.Valuation = !aProcedure.IsColumn37Null() ? DateFormatter.FormatDate(aProcedure.DateValue14) : null;
            // When Column37 is set, Encumbrance uses the same source as Valuation. Otherwise it
            // falls back to DateValue3, whereas Valuation is null in that case.
            debtorInfo.Encumbrance = !aProcedure.IsColumn37Null() ? DateFormatter.FormatDate(aProcedure.DateValue14) : DateFormatter.FormatDate(aProcedure.DateValue3);
            debtorInfo.Status = DateFormatter.FormatDate(aProcedure.DateValue2);
            // Reads the stop date as adjusted by BuildContinuePeriods, not the value seeded from
            // the row.
            debtorInfo.Remarks = _stopDate.HasValue ? DateFormatter.FormatDate(_stopDate) : null;
            // An empty period list is stored as null rather than as an empty array.
            debtorInfo.Dependents = _periods.Any() ? _periods : null;
            retVal.SetDestination(debtorInfo);

            // A ShortValue1 of zero selects one pair of resource strings for Status and
            // RemarksText; any other value, negatives included, selects the other pair.
            retVal.SetStatus(aProcedure.ShortValue1 == 0 ? StringTable.ym() : StringTable.aoI());
            retVal.SetRemarksText(aProcedure.ShortValue1 == 0 ? StringTable.aoH() : StringTable.aog());
            // True only when Column20 is null and either Column21 is null or TextValue7 is null or
            // empty. For example, Column20 null, Column21 set and TextValue7 empty gives true.
            retVal.SetIsDelivered(aProcedure.IsColumn20Null() && (aProcedure.IsColumn21Null() || string.IsNullOrEmpty(aProcedure.TextValue7)));

            return retVal;
        }

        /// <summary>
        /// Same mapping as BuildProcedureInfo. The procedure row is the context's OwnerLink and the
        /// contact comes from FindSchedule, and a null contact yields an empty ShipmentInfo.
        /// </summary>
        public static ShipmentInfo BuildProcedureInfoFromContext(
                                                            PersonalPropertyContext aContext,
                                                            DateTime aMoneyDate)
        {
            ManagerProcedureDataSet.ManagerProcedureRow aProcedure = aContext.OwnerLink;

            BankContactCollection.ContactRow _procedureInstance = aContext.FindSchedule(aProcedure.IdentifierValue2);
            if (_procedureInstance == null)
            {
                // поскольку в нашей БД нет записи о данной процедуре возвращаем не звполненый обект данной структуры , что бы деведжг гет не падал
                return new ShipmentInfo();
            }

            DateTime? _stopDate = null;
            if (!aProcedure.IsColumn15Null())
            {
                _stopDate = aProcedure.DateValue8;
            }

            ReportLabels[] _periods = BuildContinuePeriods(ProcedureService.GetContinueInfosAscending(aProcedure), aMoneyDate, ref _stopDate);

            ShipmentInfo retVal = new ShipmentInfo();
            retVal.SetCarrier(!_procedureInstance.IsNumberNull() ? _procedureInstance.Number : null);
            retVal.SetTrackingNumber(!aProcedure.IsCaseNumberNull() ? aProcedure.CaseNumber : null);

            PropertyRecord debtorInfo = new PropertyRecord();
            debtorInfo.Description = !aProcedure.IsColumn03Null() ? DateFormatter.FormatDate(aProcedure.DateValue5) : null;
            debtorInfo.Location = DateFormatter.FormatDate(aProcedure.DateValue1);
            debtorInfo.Owner = !aProcedure.IsColumn36Null() ? DateFormatter.FormatDate(aProcedure.DateValue13) : null;
            debtorInfo.Valuation = !aProcedure.IsColumn37Null() ? DateFormatter.FormatDate(aProcedure.DateValue14) : null;
            debtorInfo.Encumbrance = !aProcedure.IsColumn37Null() ? DateFormatter.FormatDate(aProcedure.DateValue14) : DateFormatter.FormatDate(aProcedure.DateValue3);
            debtorInfo.Status = DateFormatter.FormatDate(aProcedure.DateValue2);
            debtorInfo.Remarks = _stopDate.HasValue ? DateFormatter.FormatDate(_stopDate) : null;
            debtorInfo.Dependents = _periods.Any() ? _periods : null;
            retVal.SetDestination(debtorInfo);

            retVal.SetStatus(aProcedure.ShortValue1 == 0 ? StringTable.ym() : StringTable.aoI());
            retVal.SetRemarksText(aProcedure.ShortValue1 == 0 ? StringTable.aoH() : StringTable.aog());
            retVal.SetIsDelivered(aProcedure.IsColumn20Null() && (aProcedure.IsColumn21Null() || string.IsNullOrEmpty(aProcedure.TextValue7)));

            return retVal;
        }

        /// <summary>
        /// Turns continuation records up to aDate into period labels and adjusts the caller's stop
        /// date. Example: aDate is 10 Mar, A continued 1 Feb and resolved 5 Feb, B continued 1 Mar
        /// with neither a court nor a resolution date. B is unresolved and nothing lies after 10
        /// Mar, so the stop date becomes the latest date, 1 Mar. B sits on that date with no
        /// resolution date, so the stop date stays. Both pass the filter and sort A (5 Feb) then B
        /// (1 Mar).
        /// </summary>
        private static ReportLabels[] BuildContinuePeriods(IEnumerable<ProcedureContinueInfo> aContinueInfos, DateTime aDate, ref DateTime? aStopDate)
        {
            List<ReportLabels> _result = new List<ReportLabels>();

            // With no continuations the result is empty and the stop date is left as passed in.
            if (aContinueInfos.Any() == false)
            {
                return _result.ToArray();
            }

            // When any continuation lacks both a court document date and a resolution date, the
            // seeded stop date is discarded. It becomes the first continuation date strictly after
            // aDate, or the latest one if none is after it.
            if (aContinueInfos.Any(x => !x.CourtDocDate.HasValue && !x.ResoluteDate.HasValue))
            {
                aContinueInfos = aContinueInfos.OrderBy(x => x.ProcedureContinueDate);

                var _firstItemAfterDate = aContinueInfos.FirstOrDefault(x => x.ProcedureContinueDate > aDate);

                if (_firstItemAfterDate != null)
                    aStopDate = _firstItemAfterDate.ProcedureContinueDate;
                else
                    aStopDate = aContinueInfos.LastOrDefault()?.ProcedureContinueDate;
            }

            // Without a stop date, the latest continuation date is the anchor whose record decides
            // below whether a stop date is kept.
            DateTime ad = aStopDate.HasValue ? aStopDate.Value : aContinueInfos.Max(x => x.ProcedureContinueDate);

            var _item = aContinueInfos.FirstOrDefault(x => x.ProcedureContinueDate == ad);

            // If no continuation falls exactly on the anchor date, no labels are produced and the
            // stop date is returned unchanged.
            if (_item != null)
            {
                DateTime? _resolvedDate = _item.ResoluteDate ?? _item.CourtDocDate;
                // A resolution date, or failing that a court document date, after aDate clears the
                // stop date, so it is refilled at the end from the listed items.
                if (_resolvedDate.HasValue && _resolvedDate.Value > aDate)
                {
                    aStopDate = null;
                }

                // Keeps items whose resolution date is on or before aDate. Items without one are
                // kept if their court document date is absent or on or before aDate. The query is
                // deferred and is evaluated again by LastOrDefault below.
                var _sortedItems = aContinueInfos
                    .Where(x => x.ResoluteDate.HasValue
                        ? x.ResoluteDate.Value <= aDate
                        : !x.CourtDocDate.HasValue || x.CourtDocDate.Value <= aDate)
                    .OrderBy(x => GetResolutionDate(x));

                foreach (var item in _sortedItems)
                {
                    var _item1 = new ReportLabels();
                    // A missing court or resolution date is shown as StringTable.ao(); present
                    // dates use the StringTable.ci() format.
                    _item1.Caption = item.CourtDocDate == null ? StringTable.ao() : item.CourtDocDate.Value.ToString(StringTable.ci());
                    _item1.Note = item.ResoluteDate == null ? StringTable.ao() : item.ResoluteDate.Value.ToString(StringTable.ci());
                    _item1.Footnote = item.ProcedureContinueDate.ToString(StringTable.ci());

                    _result.Add(_item1);
                }

                // Refills a cleared or never-set stop date with the continuation date of the last
                // listed item in resolution order. It stays null when no item passed the filter.
                if (aStopDate == null)
                {
                    aStopDate = _sortedItems.LastOrDefault()?.ProcedureContinueDate;
                }
            }

            return _result.ToArray();
        }

        /// <summary>
        /// Sort key for periods: the resolution date, else the court document date, else the
        /// continuation date, so every item gets a non-null key.
        /// </summary>
        private static DateTime? GetResolutionDate(ProcedureContinueInfo aa)
        {
            if (aa.ResoluteDate.HasValue)
            {
                return aa.ResoluteDate;
            }
            else if (aa.CourtDocDate.HasValue)
            {
                return aa.CourtDocDate;
            }
            else
            {
                return aa.ProcedureContinueDate;
            }
        }
    }
}
