/*
 * Declares enums with explicit numbers and an interface with two string events. StatusCode is
 * internal and the rest are public. Level runs without gaps from 0 to 13.
 */
using System;

namespace Api
{
    internal enum StatusCode
    {
        Unset = -1,
        Default = 0,
    }

    public enum DisplayMode
    {
        Hidden = 0,
        Compact = 1,
        Expanded = 2,
        Collapsed = 3,
    }

    /// <summary>
    /// AllStatuses (0, the default) asks for no filter; the filter levels start at 1.
    /// </summary>
    public enum ConfigValues
    {
        AllStatuses = 0,
        Low = 1,
        Minor = 2,
        High = 3,
        Critical = 4,
    }

    public enum Level
    {
        Zero = 0,
        Tiny = 1,
        Small = 2,
        Medium = 3,
        Large = 4,
        Huge = 5,
        Wide = 6,
        Broad = 7,
        Tall = 8,
        Lofty = 9,
        Deep = 10,
        Abyssal = 11,
        Vast = 12,
        Boundless = 13,
    }

    /// <summary>
    /// Implementers raise InfoMessage and ErrorMessage with only a text payload, so subscribers
    /// receive no sender object.
    /// </summary>
    public interface SyncServiceBase
    {
        event Action<string> InfoMessage;

        event Action<string> ErrorMessage;
    }
}
