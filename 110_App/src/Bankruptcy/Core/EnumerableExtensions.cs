/*
 * Adds a ForEach extension that runs an action on each item of a sequence, in enumeration order.
 */
using System;
using System.Collections.Generic;

namespace Bankruptcy.Core
{
    public static class EnumerableExtensions
    {
        public static void ForEach<T>(this IEnumerable<T> items, Action<T> action)
        {
            foreach (T item in items)
            {
                action(item);
            }
        }
    }
}
