/*
 * Holds the display filter for an account summary: which kinds of rows to show, a date range or an
 * all-time switch, a 50-row limit, and the ManProcId the filter belongs to. The constructor turns
 * on only the row limit. Clone makes an independent copy. GetShowAllRowsSettings builds a preset
 * that turns on every row kind with no limit.
 */
using System;

namespace GARTARO.Domain
{
    public class AccountSummarySettings
    {
        public bool ShowIncomes { get; set; }
        public bool ShowOutcomes { get; set; }
        public bool ShowUnacceptedOutcomes { get; set; }
        public bool ShowOutcomesOnBankCommision { get; set; }
        public bool ShowPaymentsWithoutBankCommision { get; set; }
        /// <summary>
        /// DateBegin can be null, but DateEnd cannot; if DateEnd is never set, it stays at
        /// DateTime.MinValue.
        /// </summary>
        public DateTime? DateBegin { get; set; }
        public DateTime DateEnd { get; set; }
        public bool ShowForAllTime { get; set; }
        public bool ShowFirst50Rows { get; set; }
        public bool UseShowAllSettings { get; set; }
        public Guid ManProcId { get; set; }

        public AccountSummarySettings()
        {
            // Every other flag starts false, so a new instance shows no row kinds until a caller
            // sets them.
            ShowFirst50Rows = true;
        }


        /// <summary>
        /// клонирует объект
        /// </summary>
        public AccountSummarySettings Clone()
        {
            // Every property is a value type or a nullable value type, so changing the copy never
            // changes the original.
            return new AccountSummarySettings
            {
                ShowIncomes = ShowIncomes,
                ShowOutcomes = ShowOutcomes,
                ShowUnacceptedOutcomes = ShowUnacceptedOutcomes,
                ShowOutcomesOnBankCommision = ShowOutcomesOnBankCommision,
                ShowPaymentsWithoutBankCommision = ShowPaymentsWithoutBankCommision,
                DateBegin = DateBegin,
                DateEnd = DateEnd,
                ShowForAllTime = ShowForAllTime,
                ShowFirst50Rows = ShowFirst50Rows,
                UseShowAllSettings = UseShowAllSettings,
                ManProcId = ManProcId
            };
        }

        /// <summary>
        /// ManProcId is not set here and stays Guid.Empty, so callers must assign it themselves.
        /// </summary>
        public static AccountSummarySettings GetShowAllRowsSettings()
        {
            return new AccountSummarySettings
            {
                UseShowAllSettings = true,
                ShowIncomes = true,
                ShowOutcomes = true,
                ShowUnacceptedOutcomes = true,
                ShowOutcomesOnBankCommision = true,
                ShowPaymentsWithoutBankCommision = true,
                ShowFirst50Rows = false,
                ShowForAllTime = true,
                DateBegin = DateTime.MinValue,
                DateEnd = DateTime.MaxValue
            };
        }
    }
}
