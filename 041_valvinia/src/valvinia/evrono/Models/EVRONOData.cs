/*
 * Groups a manager, a debtor and PAU, which is held through the IMethod interface.
 */
using valvinia.mod.evrono;

namespace valvinia.evrono.Models
{
    public class EVRONOData
    {
        public EVRONOManager manager { get; set; }
        public EVRONODebtor debtor { get; set; }
        public IMethod PAU { get; set; }
    }
}
