/*
 * Enumerates statistics section codes with explicit, fixed integer values.
 */
namespace MIRENOR.App.Core.RAMS
{
    internal enum RAMSStatisticsSections
    {
        MIRENORUtilCreateNewArchive = 448,
        MIRENORUtilOpenArchive = 449,
        MIRENORUtilAddDocument = 482
    }
}
