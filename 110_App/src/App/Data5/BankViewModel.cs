/*
 * Change tracker for Bank values; BankRepository uses it as the payload of ItemFounded events.
 */
namespace App.Data5
{
    using System.Collections.Generic;
    using GARTARO.Data.CS.DebtorWorkers.Models;

    public class BankViewModel : IChangeTracker<Bank>
    {
        public bool HasChanges { get; set; }

        public IEnumerable<Bank> Changes { get; set; }
    }
}
