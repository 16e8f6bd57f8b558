/*
 * Names guide identifiers by fixed integer values, zero meaning unknown.
 */
namespace MIRENOR.App.Core.Guide
{
    internal enum GuidesUrls
    {
        Unknown = 0,
        MIRENORMain = 62
    }
}
