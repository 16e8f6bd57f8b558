/*
 * Base record for counterparties; Type and IsPhysical can only be set inside the assembly, as the
 * subclass constructors do.
 */
using System;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class Contact
    {
        public Guid ContactId { get; set; }
        public ContactType Type { get; internal set; }
        public bool IsPhysical { get; internal set; }
        public string Description { get; set; }
    }
}
