using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.ReportPreviewPersonal.Report.Helpers
{
    public static partial class SortHelper
    {
        /// <summary>
        /// Sorts by the key converted with valueSelector (a date kept as text, for example); items whose
        /// key is empty keep their order and go last or first as nullsLast says.
        /// </summary>
        public static IEnumerable<T> SortByField<T, TKey, TValue>(IEnumerable<T> source, Func<T, TKey> keySelector, bool descending, bool nullsLast, Func<TKey, TValue> valueSelector)
        {
            var items = source.ToList();
            var withValue = items.Where(x => HasValue(keySelector(x)));
            var empty = items.Where(x => !HasValue(keySelector(x)));
            var sorted = descending
                ? withValue.OrderByDescending(x => valueSelector(keySelector(x)))
                : withValue.OrderBy(x => valueSelector(keySelector(x)));
            return nullsLast ? sorted.Concat(empty) : empty.Concat(sorted);
        }
    }
}
