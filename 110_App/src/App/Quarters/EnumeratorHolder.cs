/*
 * Holds one sequence and its enumerator and hands items out one at a time. Load replaces what was
 * held, and Next returns null and releases both once the sequence ends. IsExhausted then stays
 * true until the next Load.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace App.Quarters
{
    internal class EnumeratorHolder : IDisposable
    {
        private IEnumerable source;

        private IEnumerator enumerator;

        /// <summary>
        /// Each field is cleared in a finally, so a throwing Dispose still leaves it null. An
        /// exception from the source's Dispose skips the enumerator's block.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (source is IDisposable)
                {
                    var d = (IDisposable)source;
                    d.Dispose();
                }
            }
            finally
            {
                source = null;
            }

            try
            {
                if (enumerator is IDisposable)
                {
                    var d = (IDisposable)enumerator;
                    d.Dispose();
                }
            }
            finally
            {
                enumerator = null;
            }
        }

        public void Load(IEnumerable ienumerable)
        {
            Dispose();

            source = ienumerable;

            if (source != null)
            {
                enumerator = source.GetEnumerator();
            }

            // A null sequence or null enumerator leaves the holder cleared, so IsExhausted is true
            // at once.
            if (source == null || enumerator == null)
            {
                Dispose();
            }
        }

        public bool IsExhausted()
        {
            return source == null || enumerator == null;
        }

        public object Next()
        {
            if (source != null && enumerator != null && enumerator.MoveNext())
            {
                return enumerator.Current;
            }

            Dispose();

            return null;
        }
    }
}
