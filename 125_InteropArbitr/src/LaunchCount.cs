/*
 * Says whether something is launched a single time or repeatedly.
 */
namespace Interop.Arbitr
{
    public enum LaunchCount
    {
        LaucnhOnce	=0,
        LaunchManyTimes=1
    }
}
