/*
 * Builds the CaseData summary of a procedure, either from a single ManagerProcedureRow or from a
 * PersonalPropertyContext that holds the related rows in memory. Each Build overload first reads
 * the manager report form JSON and takes counts from it when it is present, otherwise it computes
 * them: the row helpers go to repositories and loaders, the context helpers work on the context's
 * registries and statements. Numeric fields use -1 for a value that is not available. Most private
 * helpers come in row and context pairs so both Build paths fill the same CaseData fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using GARTARO.Domain;
using AmaCore;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace Reports2
{
    public class ReportFactory
    {
        /// <summary>
        /// Creditor type codes and kind codes shared by GetMeetingAmount and both decision counters
        /// when they select creditors through context.GetRecordIdsByCodes.
        /// </summary>
        private static readonly byte[] IncludedTypeCodes = new byte[] { 1, 2, 3, 10 };
        private static readonly byte[] IncludedKindCodes = new byte[] { 1, 2, 3, 4 };

        /// <summary>
        /// Fills CaseData in a fixed order: debtor record, case text, expiry text, form or computed
        /// counts, then the creditor count and meeting amount for the optional date, which defaults
        /// to now in CountCreditors.
        /// </summary>
        public static CaseData Build(ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            RegistryReportData reportData = new JavaScriptSerializer().Deserialize<RegistryReportData>(row.ManagerReport_FormData);
            CaseData result = new CaseData();
            result.Procedure = CreateDebtorRecord(row);
            // With form data the case text is taken from the form as is, even when it is null;
            // without it the decision date and number are looked up.
            result.CaseNumber = reportData != null ? reportData.NotificationCreditorsText : GetDecisionText(row);
            result.CourtName = GetExpiryDateText(row);
            // Convert.ToInt64 throws on a non-numeric form string; an empty or missing value gives
            // -1 instead.
            result.Expenses = reportData != null && !string.IsNullOrEmpty(reportData.DeclaredAndReviewed) ? Convert.ToInt64(reportData.DeclaredAndReviewed) : -1L;
            int undefined = -1;
            result.Income = undefined;
            if (reportData != null)
            {
                result.Balance = string.IsNullOrEmpty(reportData?.DecisionsWereMadeToInclude) ? undefined : Convert.ToInt64(reportData.DecisionsWereMadeToInclude);
                result.Deposit = string.IsNullOrEmpty(reportData?.DecisionToRefuse) ? undefined : Convert.ToInt64(reportData.DecisionToRefuse);
                result.Income = string.IsNullOrEmpty(reportData?.TotalReviewedClaim) ? undefined : Convert.ToInt64(reportData?.TotalReviewedClaim);
            }
            else if (reportData == null)
            {
                // Without form data both counts come from AmountQueries for IdentifierValue4 and
                // Income is their sum, so counts of 3 and 2 give an Income of 5.
                result.Balance = AmountQueries.GetRecordCountByKey(row.IdentifierValue4);
                result.Deposit = AmountQueries.GetRowCountByKey(row.IdentifierValue4);
                result.Income = result.Balance + result.Deposit;
            }
            result.Reserve = CountCreditors(row, date);
            result.Total = GetMeetingAmount(row);
            return result;
        }

        /// <summary>
        /// Same flow as the row overload, but the fallback counts come from CountIncludeDecisions
        /// and CountRefuseDecisions over the context's claim rows instead of database queries.
        /// </summary>
        public static CaseData Build(PersonalPropertyContext context, DateTime? date = null)
        {
            RegistryReportData reportData = new JavaScriptSerializer().Deserialize<RegistryReportData>(context.OwnerLink.ManagerReport_FormData);
            CaseData result = new CaseData();
            result.Procedure = CreateDebtorRecord(context);
            result.CaseNumber = reportData != null ? reportData.NotificationCreditorsText : GetDecisionText(context);
            result.CourtName = GetExpiryDateText(context);
            result.Expenses = reportData != null && !string.IsNullOrEmpty(reportData.DeclaredAndReviewed) ? Convert.ToInt64(reportData.DeclaredAndReviewed) : -1L;
            result.Balance = reportData != null && !string.IsNullOrEmpty(reportData.DecisionsWereMadeToInclude) ? Convert.ToInt64(reportData.DecisionsWereMadeToInclude) : -1L;
            result.Deposit = reportData != null && !string.IsNullOrEmpty(reportData.DecisionToRefuse) ? Convert.ToInt64(reportData.DecisionToRefuse) : -1L;
            int undefined = -1;
            result.Income = undefined;
            if (reportData != null)
            {
                result.Balance = string.IsNullOrEmpty(reportData?.DecisionsWereMadeToInclude) ? undefined : Convert.ToInt64(reportData.DecisionsWereMadeToInclude);
                result.Deposit = string.IsNullOrEmpty(reportData?.DecisionToRefuse) ? undefined : Convert.ToInt64(reportData.DecisionToRefuse);
                result.Income = string.IsNullOrEmpty(reportData?.TotalReviewedClaim) ? undefined : Convert.ToInt64(reportData?.TotalReviewedClaim);
            }
            else if (reportData == null)
            {
                result.Balance = CountIncludeDecisions(context);
                result.Deposit = CountRefuseDecisions(context);
                result.Income = result.Balance + result.Deposit;
            }
            result.Reserve = CountCreditors(context, date);
            result.Total = GetMeetingAmount(context);
            return result;
        }

        /// <summary>
        /// Every text field starts as an empty string and is filled only when its column is
        /// non-null, so the record never carries null strings. Dates use ToShortDateString and
        /// follow the current culture.
        /// </summary>
        private static DebtorRecord CreateDebtorRecord(ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            Guid addressId = Guid.Empty;
            // When the address column is null, Guid.Empty is passed on to the address lookup.
            if (!row.IsColumn00Null())
            {
                addressId = row.IdentifierValue1;
            }
            DebtorRecord record = new DebtorRecord();
            record.Address = AddressRepository.GetDisplayAddress(addressId, true, true);
            record.CaseNumber = string.Empty;
            record.CourtName = string.Empty;
            record.CaseDate = string.Empty;
            record.ManagerName = string.Empty;
            record.AppointmentDate = string.Empty;
            if (!row.IsColumn01Null())
            {
                record.CaseNumber = row.TextValue1;
            }
            if (!row.IsColumn24Null())
            {
                record.CourtName = row.TextValue10;
            }
            if (!row.IsColumn02Null())
            {
                record.CaseDate = row.DateValue4.ToShortDateString();
            }
            if (!row.IsColumn32Null())
            {
                record.ManagerName = row.TextValue15;
            }
            if (!row.IsColumn29Null())
            {
                record.AppointmentDate = row.DateValue12.ToShortDateString();
            }
            return record;
        }

        private static DebtorRecord CreateDebtorRecord(PersonalPropertyContext context)
        {
            Guid addressId = Guid.Empty;
            if (!context.OwnerLink.IsColumn00Null())
            {
                addressId = context.OwnerLink.IdentifierValue1;
            }
            DebtorRecord record = new DebtorRecord();
            // The address row is found in the context's preloaded data through FindSchedule rather
            // than loaded by id.
            record.Address = AddressRepository.FormatAddress(context.FindSchedule(addressId), true, true);
            record.CaseNumber = string.Empty;
            record.CourtName = string.Empty;
            record.CaseDate = string.Empty;
            record.ManagerName = string.Empty;
            record.AppointmentDate = string.Empty;
            if (!context.OwnerLink.IsColumn01Null())
            {
                record.CaseNumber = context.OwnerLink.TextValue1;
            }
            if (!context.OwnerLink.IsColumn24Null())
            {
                record.CourtName = context.OwnerLink.TextValue10;
            }
            if (!context.OwnerLink.IsColumn02Null())
            {
                record.CaseDate = context.OwnerLink.DateValue4.ToShortDateString();
            }
            if (!context.OwnerLink.IsColumn32Null())
            {
                record.ManagerName = context.OwnerLink.TextValue15;
            }
            if (!context.OwnerLink.IsColumn29Null())
            {
                record.AppointmentDate = context.OwnerLink.DateValue12.ToShortDateString();
            }
            return record;
        }

        /// <summary>
        /// Maps the procedure kind to an action kind id; kinds other than the three listed return
        /// an empty string at once. Otherwise the result is the decision date of the first matching
        /// action, followed by StringTable.ValueSeparator and the decision number when one is set.
        /// </summary>
        private static string GetDecisionText(ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            Guid actionKindId = Guid.Empty;
            string text = string.Empty;
            RecordHelper.OwnershipType2 kind = RecordHelper.FindAssetType(row.KindId, null);
            switch (kind)
            {
                case RecordHelper.OwnershipType2.method:
                    actionKindId = CommonHelpers.GuidFromLong(1146L);
                    break;
                case RecordHelper.OwnershipType2.process:
                    actionKindId = CommonHelpers.GuidFromLong(1162L);
                    break;
                case RecordHelper.OwnershipType2.question:
                    actionKindId = CommonHelpers.GuidFromLong(1342L);
                    break;
                default:
                    return text;
            }
            DataSync.ReportDataSet actions = ActionRepository.FindAction(row.IdentifierValue4, actionKindId, null);
            // Only the first action returned is used; an action that is not decided or has no
            // decision date leaves the text empty, and the number alone is never shown.
            if (actions.ReportItems.Count > 0)
            {
                DataSync.ReportDataSet.ReportItemRow action = actions.ReportItems[0];
                if (action.IsDecided && !action.IsDecisionDateNull())
                {
                    text += action.DecisionDate.ToShortDateString();
                    if (!action.IsDecisionNumberNull())
                    {
                        if (!string.IsNullOrEmpty(text))
                        {
                            text += StringTable.ValueSeparator();
                        }
                        text += action.DecisionNumber;
                    }
                }
            }
            return text;
        }

        private static string GetDecisionText(PersonalPropertyContext context)
        {
            string text = string.Empty;
            RecordHelper.OwnershipType2 kind = context.Occupancy;
            Guid actionKindId;
            switch (kind)
            {
                case RecordHelper.OwnershipType2.method:
                    actionKindId = CommonHelpers.GuidFromLong(1146L);
                    break;
                case RecordHelper.OwnershipType2.process:
                    actionKindId = CommonHelpers.GuidFromLong(1162L);
                    break;
                case RecordHelper.OwnershipType2.question:
                    actionKindId = CommonHelpers.GuidFromLong(1342L);
                    break;
                default:
                    return text;
            }
            DataSync.ReportDataSet.ReportItemRow action = context.FindInvoiceLine(actionKindId);
            // FindInvoiceLine can return null here, which gives an empty text just as a missing
            // action does in the row overload.
            if (action != null && action.IsDecided && !action.IsDecisionDateNull())
            {
                text += action.DecisionDate.ToShortDateString();
                if (!action.IsDecisionNumberNull())
                {
                    if (!string.IsNullOrEmpty(text))
                    {
                        text += StringTable.ValueSeparator();
                    }
                    text += action.DecisionNumber;
                }
            }
            return text;
        }

        private static string GetExpiryDateText(ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            DateTime expiryDate = ProcedureService.GetExpiryDate(row);
            // DateTime.MinValue marks a missing expiry date and becomes an empty string; any other
            // date is formatted with StringTable.CachedString961.
            if (DateTime.Equals(expiryDate, DateTime.MinValue))
            {
                return string.Empty;
            }
            return expiryDate.ToString(StringTable.CachedString961());
        }

        private static string GetExpiryDateText(PersonalPropertyContext context)
        {
            DateTime expiryDate = GetExpiryDate(context);
            if (DateTime.Equals(expiryDate, DateTime.MinValue))
            {
                return string.Empty;
            }
            return expiryDate.ToString(StringTable.CachedString961());
        }

        /// <summary>
        /// A stored date in DateValue10 wins whenever Column17 is non-null. Otherwise the date is
        /// calculated from DateValue4, but only when that column is set and its year is after 1900;
        /// in every other case MinValue is returned.
        /// </summary>
        private static DateTime GetExpiryDate(PersonalPropertyContext context)
        {
            if (context.OwnerLink.IsColumn17Null())
            {
                if (!context.OwnerLink.IsColumn02Null())
                {
                    if (context.OwnerLink.DateValue4.Year > 1900)
                    {
                        return CalculateExpiryDate(context);
                    }
                }
                return DateTime.MinValue;
            }
            return context.OwnerLink.DateValue10;
        }

        /// <summary>
        /// Adds one month for the simpleRestructure kind, three months when
        /// DebtorRepository.IsDefaultDebtor accepts the PortfolioLink, and two months otherwise.
        /// AddMonths clamps to the month end, so a day-31 start plus one month lands on the last
        /// day of a shorter month.
        /// </summary>
        private static DateTime CalculateExpiryDate(PersonalPropertyContext context)
        {
            if (context.OwnerLink.KindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.simpleRestructure))
            {
                return context.OwnerLink.DateValue4.AddMonths(1);
            }
            if (DebtorRepository.IsDefaultDebtor(context.PortfolioLink))
            {
                return context.OwnerLink.DateValue4.AddMonths(3);
            }
            return context.OwnerLink.DateValue4.AddMonths(2);
        }

        /// <summary>
        /// Delegates to DataSetLoader2.GetCountAt for the procedure's IdentifierValue4 and narrows
        /// the result to int.
        /// </summary>
        private static int CountCreditors(ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            return (int)DataSetLoader2.GetCountAt(row.IdentifierValue4, date ?? DateTime.Now);
        }

        private static long CountCreditors(PersonalPropertyContext context, DateTime? date = null)
        {
            byte[] typeCodes = new byte[] { 1, 2, 3, 10 };
            date = date ?? DateTime.Now;
            // Starts with creditor rows that are their own primary row, have Value5 set, were
            // entered by the date and have one of the listed type codes.
            List<CreditorRegistryDataSet.CreditorRow> creditors = context.Statements.Creditors
                .Where(c => c.SessionId == c.PrimaryId && !c.IsValue5Null() && c.EntryDate <= date && typeCodes.Contains(c.TypeCode))
                .ToList();
            // Iterating a copy lets rows be removed from the list inside the loop without breaking
            // the enumeration.
            foreach (CreditorRegistryDataSet.CreditorRow creditor in creditors.ToArray())
            {
                // Only claims not yet given an ordinal, or created after the date, count; the
                // query is lazy and is evaluated again by each Count and Any below.
                IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> claims = context.Statements.CreditorRegistries
                    .Where(r => r.CreditorId == creditor.SessionId && (r.IsOrdinalNull() || r.Created > date));
                if (claims.Count() == 0)
                {
                    creditors.Remove(creditor);
                    continue;
                }
                // A creditor whose claims are all rank 1 or not their own profile row stays only
                // if some rank-1 claim has a positive sum from SumStatementAmounts.
                if (!claims.Any(r => r.Identifier == r.ProfileId && r.Rank != 1))
                {
                    if (!claims.Any(r => r.Rank == 1 && context.SumStatementAmounts(r.Identifier) > decimal.Zero))
                    {
                        creditors.Remove(creditor);
                        continue;
                    }
                }
                // A creditor that has passed the checks above is still removed when none of its
                // claims is active.
                if (!claims.Any(r => r.IsActive))
                {
                    creditors.Remove(creditor);
                }
            }
            // Rows sharing a RegistryId count once, so three surviving rows with two distinct
            // RegistryId values give 2.
            return creditors.Select(c => c.RegistryId).Distinct().Count();
        }

        /// <summary>
        /// Returns -1 when no meeting is found for Stage0; otherwise the sum at the first meeting's
        /// date from DataSetLoader2.GetSumAtDateB.
        /// </summary>
        private static decimal GetMeetingAmount(ManagerProcedureDataSet.ManagerProcedureRow row)
        {
            decimal amount = decimal.MinusOne;
            ClaimResult meetings = BulletinRepository.FetchWithConnection(row.IdentifierValue4, ProcedureStage.Stage0, null);
            if (meetings.CreditorMeetings.Count > 0)
            {
                ClaimResult.CreditorMeetingRow meeting = meetings.CreditorMeetings[0];
                amount = DataSetLoader2.GetSumAtDateB(row.IdentifierValue4, meeting.MeetingDate);
            }
            return amount;
        }

        /// <summary>
        /// Returns -1 when there is no PrimaryRecord; otherwise the sum of claim amounts included
        /// at its meeting date, which is 0 if no claim qualifies.
        /// </summary>
        private static decimal GetMeetingAmount(PersonalPropertyContext context)
        {
            decimal amount = decimal.MinusOne;
            if (context.PrimaryRecord != null)
            {
                List<Guid> countedSuppliers = new List<Guid>();
                // The countedSuppliers list is shared across the whole Sum, so GetClaimAmount's
                // per-supplier rule depends on the order of the claim rows.
                amount = context.Statements.CreditorRegistries
                    .Where(r => IsIncludedClaim(r, IncludedTypeCodes, IncludedKindCodes, context.PrimaryRecord.MeetingDate, context))
                    .Sum(r => GetClaimAmount(r, countedSuppliers, context));
            }
            return amount;
        }

        /// <summary>
        /// Counts unverified active claims that are their own profile row and have Column41 null.
        /// Claims with Column45 null count one each, the others count once per SupplierId, so two
        /// ungrouped claims plus three grouped under two suppliers give 4.
        /// </summary>
        private static long CountIncludeDecisions(PersonalPropertyContext context)
        {
            IEnumerable<Guid> creditorIds = context.GetRecordIdsByCodes(IncludedTypeCodes, IncludedKindCodes);
            IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> claims = context.Statements.CreditorRegistries
                .Where(r => creditorIds.Contains(r.CreditorId) && r.ProfileId == r.Identifier && !r.IsVerified && r.IsColumn41Null() && r.IsActive);
            return claims.Count(r => r.IsColumn45Null())
                + claims.Where(r => !r.IsColumn45Null()).GroupBy(r => r.SupplierId).Count();
        }

        /// <summary>
        /// Uses the same counting rule as CountIncludeDecisions, but selects archived claims with
        /// no ordinal instead of active ones.
        /// </summary>
        private static long CountRefuseDecisions(PersonalPropertyContext context)
        {
            IEnumerable<Guid> creditorIds = context.GetRecordIdsByCodes(IncludedTypeCodes, IncludedKindCodes);
            IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> claims = context.Statements.CreditorRegistries
                .Where(r => creditorIds.Contains(r.CreditorId) && r.ProfileId == r.Identifier && !r.IsVerified && r.IsColumn41Null() && r.IsArchived && r.IsOrdinalNull());
            return claims.Count(r => r.IsColumn45Null())
                + claims.Where(r => !r.IsColumn45Null()).GroupBy(r => r.SupplierId).Count();
        }

        /// <summary>
        /// A claim is included when its creditor matches the type and kind codes, it is its own
        /// profile row, it is active, it started by the date and it has no ordinal or was created
        /// after the date; the id set is fetched again for each claim.
        /// </summary>
        private static bool IsIncludedClaim(CreditorRegistryDataSet.CreditorRegistryRow claim, byte[] typeCodes, byte[] kindCodes, DateTime date, PersonalPropertyContext context)
        {
            return context.GetRecordIdsByCodes(typeCodes, kindCodes).Contains(claim.CreditorId)
                && claim.Identifier == claim.ProfileId
                && claim.IsActive
                && claim.StartDate2 <= date
                && (claim.IsOrdinalNull() || claim.Created > date);
        }

        /// <summary>
        /// For a claim with Column45 set, only the first unverified claim of each SupplierId adds
        /// an amount, so two such claims of one supplier with Fee2 100 and 50 add 100. A rank-1
        /// claim with Column41 set adds its statement sum, any other adds Fee2.
        /// </summary>
        private static decimal GetClaimAmount(CreditorRegistryDataSet.CreditorRegistryRow claim, List<Guid> countedSuppliers, PersonalPropertyContext context)
        {
            if (!claim.IsColumn45Null())
            {
                if (claim.IsVerified || countedSuppliers.Contains(claim.SupplierId))
                {
                    return decimal.Zero;
                }
                countedSuppliers.Add(claim.SupplierId);
            }
            if (!claim.IsColumn41Null() && claim.Rank == 1)
            {
                return context.SumStatementAmounts(claim.Identifier);
            }
            return claim.Fee2;
        }
    }
}
