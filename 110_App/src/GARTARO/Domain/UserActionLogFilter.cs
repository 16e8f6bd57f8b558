/*
 * Holds criteria for querying the user action log: an optional date range, text filters, a sort
 * column and a direction.
 */
using System;

namespace GARTARO.Domain
{
    public class UserActionLogFilter
    {
        public DateTime? DateBegin { get; set; }
        public DateTime? DateFinish { get; set; }
        public string ActEvent { get; set; }
        public string AuthorUsername { get; set; }
        public string ProcedureName { get; set; }
        public string NameSection { get; set; }
        public UserActionLogSortBy SortBy { get; set; }
        public bool IsSortAscending { get; set; }

        public UserActionLogFilter()
        {
            // Defaults mean no date bounds, text filters empty rather than null, SortBy None and
            // ascending order.
            DateBegin = null;
            DateFinish = null;
            ActEvent = string.Empty;
            AuthorUsername = string.Empty;
            ProcedureName = string.Empty;
            NameSection = string.Empty;
            SortBy = UserActionLogSortBy.None;
            IsSortAscending = true;
        }
    }
}
