/*
 * Carries one tab request to the host and back: the page sends the filter and sort, and GetData
 * fills ItemsTotalCount and TabItems before returning it.
 */
using System.Collections.Generic;
namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class QueryInfo
    {
        public long ItemsTotalCount { get; set; }
        /// <summary>
        /// Filter and sort default to new instances, so JSON that omits them still leaves them set.
        /// </summary>
        public CreditorClaimFilterModel FilterModel { get; set; } = new CreditorClaimFilterModel();
        public CreditorClaimSortModel SortModel { get; set; } = new CreditorClaimSortModel();
        public List<TabItemInfo> TabItems { get; set; }
        public TabItemInfo SelectedTabItem { get; set; }
    }
}
