/*
 * Declares a COM-visible three-state view mode and an interface for objects that return a DateTime
 * timestamp.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AmaCore
{
    [ComVisible(true)]
    public enum ViewMode
    {
        Off = 0,
        Compact = 1,
        Expanded = 2,
    }

    [ComVisible(true)]
    public interface ITimestamped
    {
        [SpecialName]
        DateTime GetTimestamp();
    }
}
