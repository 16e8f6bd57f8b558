/*
 * Byte-backed wage levels: Full is zero, Half one and NoPay two.
 */
namespace OBVEVO.Domain.DebtorFamily
{
    public enum LivingWageTypes : byte
    {
        Full = 0,
        Half = 1,
        NoPay = 2
    }
}
