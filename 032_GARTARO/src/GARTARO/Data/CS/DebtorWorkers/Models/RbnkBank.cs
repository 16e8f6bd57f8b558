/*
 * A Bank subtype that marks banks built from the remote client's results, as BankSearcher creates
 * them.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class RbnkBank : Bank
    {
        public RbnkBank()
        {
        }
    }
}
