/*
 * Carries a search outcome for RbnkBank items: a completion flag and the items found.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using System.Collections.Generic;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public class RbnkBankResultArgs : ISearchResult<RbnkBank>
    {
        public bool IsDone { get; set; }
        public IEnumerable<RbnkBank> Results { get; set; }
    }
}
