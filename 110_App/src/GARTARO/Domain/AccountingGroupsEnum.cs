/*
 * Numbers the accounting groups from 0 to 4, with NotDefined at -1, outside that range.
 */
namespace GARTARO.Domain
{
    public enum AccountingGroupsEnum
    {
        NotDefined = -1,
        OwnFoundsAU = 0,
        DebtorsFounds = 1,
        Cashbox = 2,
        Mortgage = 3,
        Makings = 4,
    }
}
