/*
 * Base of both bank-detail forms; IsStructed tells the subclasses apart and can only be set inside
 * the assembly.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public abstract class BankDetails
    {
        public bool IsStructed { get; internal set; } 
    }
}
