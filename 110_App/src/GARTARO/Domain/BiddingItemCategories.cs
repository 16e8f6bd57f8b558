/*
 * The categories take implicit values 0 to 6, so None is the default value.
 */
namespace GARTARO.Domain
{
    public enum BiddingItemCategories
    {
        None,
        Immovable,
        Movable,
        Equipment,
        Securities,
        DebtorDebts,
        Other
    }
}
