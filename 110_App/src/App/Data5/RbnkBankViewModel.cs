/*
 * Change tracker for RbnkBank values: a changed flag plus the changed items.
 */
namespace App.Data5
{
    using System.Collections.Generic;
    using GARTARO.Data.CS.DebtorWorkers.Models;

    public class RbnkBankViewModel : IChangeTracker<RbnkBank>
    {
        public bool HasChanges { get; set; }

        public IEnumerable<RbnkBank> Changes { get; set; }
    }
}
