/*
 * Adds a GetDescription extension to ConfigurationUnbound values that returns what
 * CodeAndDescriptionAttribute.GetDescription gives for the value.
 */
using OBVEVO.Common.CS.DataMap;

namespace GALRIRIX.PrintEnvelope
{
    public static class ConfigurationUnboundExtensions
    {
        public static string GetDescription(this ConfigurationUnbound cu)
        {
            return CodeAndDescriptionAttribute.GetDescription(cu);
        }
    }
}
