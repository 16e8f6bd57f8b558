/*
 * Contact kinds for the debtor workers code; Person is 0 and each next member adds one.
 */
namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public enum ContactType
    {
        Person,
        Court,
        Organization,
        Press,
        Fiscal,
        Bank,
        Tax,
        Competent,
        SelfRegulatory,
    }
}
