/*
 * Abstraction over the current time, so callers can supply a clock other than the system one.
 */
using System;

namespace OBVEVO.Common.CS
{
    public interface ITimeProvider
    {
        DateTime Now { get; }
    }
}
