/*
 * Holds one sequence of search portions with its enumerator and hands out items one at a time,
 * releasing both as soon as the sequence runs out. Set replaces the current sequence, IsEnded
 * reports whether anything is held, and TryToGetNextPortion advances it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace OBVEVO.SharpUtils.AsyncSearch
{
    class PortionsEnumerator : IDisposable
    {
        IEnumerable portions;
        IEnumerator enumerator;

        public void Dispose()
        {
            // The finally blocks clear each field even when its Dispose throws.
            try
            {
                if (portions is IDisposable d)
                {
                    d.Dispose();
                }
            }
            finally
            {
                portions = null;
            }
            try
            {
                if (enumerator is IDisposable d)
                {
                    d.Dispose();
                }
            }
            finally
            {
                enumerator = null;
            }
        }

        public void Set(IEnumerable enumerable)
        {
            // Releases the previous sequence before taking the new one; a null sequence or null
            // enumerator leaves the holder ended.
            this.Dispose();
            this.portions = enumerable;
            if(this.portions!=null)
            {
                this.enumerator = this.portions.GetEnumerator();
            }
            if(this.portions==null || this.enumerator==null)
            {
                this.Dispose();
            }
        }

        public bool IsEnded()
        {
            return portions==null || enumerator==null;
        }

        public object
            TryToGetNextPortion()
        {
            // A null return means either the end, after which both fields are released, or a null
            // item, which leaves them in place.
            if(portions!=null && enumerator!=null && enumerator.MoveNext())
            {
                return enumerator.Current;
            }
            this.Dispose();
            return null;
        }
    }
}
