/*
 * Carries a bank search outcome: whether the search finished and the banks it found.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using System.Collections.Generic;

namespace GARTARO.Data.CS.DebtorWorkers.Search
{
    public class BankResultArgs : ISearchResult<Bank>
    {
        public bool IsDone { get; set; }
        public IEnumerable<Bank> Results { get; set; }
    }
}
