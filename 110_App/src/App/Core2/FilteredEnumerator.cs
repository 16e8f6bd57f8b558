/*
 * Wraps non-generic enumerators. FilteredEnumerable hands out a FilteredEnumerator that advances
 * its source and then steps past items the IFilterMatcher rejects. RangeEnumerator skips a fixed
 * number of items as soon as it is built or reset, then yields at most Take more.
 */
using System;
using System.Windows.Forms;
using System.Collections;

namespace App.Core2
{
    public class FilteredEnumerator : IEnumerator
    {
        internal IEnumerator Inner;
        internal IFilterMatcher Filter;

        public FilteredEnumerator(IEnumerator inner, IFilterMatcher filter)
        {
            this.Inner = inner;
            this.Filter = filter;
        }

        public Object Current
        {
            get { return this.Inner.Current; }
        }

        public bool MoveNext()
        {
            // The inner move comes first, then SkipRejected advances until the filter accepts, so
            // a true result leaves an accepted item in Current.
            return this.Inner.MoveNext() && this.SkipRejected();
        }

        public void Reset()
        {
            this.Inner.Reset();
            if (this.Inner.MoveNext()) {
                this.SkipRejected();
            }
        }

        internal bool SkipRejected()
        {
            Object current = this.Current;
            // A null item ends enumeration, whether it is reached directly or while skipping, so
            // items after it are never seen.
            if (current != null) {
                while (!this.Filter.Matches(current)) {
                    if (!this.Inner.MoveNext()) {
                        return false;
                    }
                    Object next = this.Inner.Current;
                    current = next;
                    if (next == null) {
                        return false;
                    }
                }
                return true;
            }
            return false;
        }
    }

    public class FilteredEnumerable : IEnumerable
    {
        internal IEnumerable Source;
        internal IFilterMatcher Filter;

        public FilteredEnumerable(IEnumerable source, IFilterMatcher filter)
        {
            this.Source = source;
            this.Filter = filter;
        }

        public IEnumerator GetEnumerator()
        {
            return new FilteredEnumerator(this.Source.GetEnumerator(), this.Filter);
        }
    }

    public class RangeEnumerator : IEnumerator
    {
        protected IEnumerator Inner;
        protected int Skip;
        protected int Take;
        protected int Taken;

        /// <summary>
        /// Skip -1 yields nothing and Take -1 means no limit. For example, skip 2 and take 3 over
        /// ten items gives the third, fourth and fifth.
        /// </summary>
        public RangeEnumerator(IEnumerator inner, int skip, int take)
        {
            this.Inner = inner;
            this.Skip = skip;
            this.Take = take;
            // Skipping happens eagerly here, so the inner enumerator is already advanced before
            // the first MoveNext.
            this.SkipToStart();
        }

        public Object Current
        {
            get { return this.Inner.Current; }
        }

        public void Reset()
        {
            this.Inner.Reset();
            this.SkipToStart();
        }

        private void SkipToStart()
        {
            for (int skipped = 0; skipped < this.Skip; skipped++) {
                if (!this.Inner.MoveNext()) {
                    break;
                }
            }
            // Clearing Taken here lets Reset start a fresh count of Take items.
            this.Taken = 0;
        }

        public bool MoveNext()
        {
            if (this.Skip == -1 || (this.Take != -1 && this.Taken >= this.Take)) {
                return false;
            }
            // Taken counts calls rather than items returned, so calls made after the source runs
            // out still use up the budget.
            this.Taken++;
            return this.Inner.MoveNext();
        }
    }
}
