/*
 * Holds the filters for an account summary view: which kinds of income and outcome rows to
 * include, a date range or an all-time switch, and a cap at the first 50 rows. Clone makes an
 * independent copy, and GetShowAllRowsSettings builds a preset with every filter turned on.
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
        /// Nullable, so an unset start can be told apart from a chosen one; DateEnd is not nullable
        /// and stays DateTime.MinValue unless set.
        /// </summary>
        public DateTime? DateBegin { get; set; }
        public DateTime DateEnd { get; set; }
        public bool ShowForAllTime { get; set; }
        public bool ShowFirst50Rows { get; set; }
        public bool UseShowAllSettings { get; set; }
        public Guid ManProcId { get; set; }

        public AccountSummarySettings()
        {
            // Only this property gets a non-default value; every Show flag starts false, DateBegin
            // null and ManProcId Guid.Empty.
            ShowFirst50Rows = true;
        }

        public AccountSummarySettings Clone()
        {
            // Every property is a value type or nullable value type, so the copy shares no state
            // with the original.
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

        public static AccountSummarySettings GetShowAllRowsSettings()
        {
            // ManProcId is not set here and stays Guid.Empty; the dates span DateTime.MinValue to
            // DateTime.MaxValue so no row is cut by date.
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
