/*
 * Combines two IWrapper instances into one that applies w1 first and then w2 to the same object;
 * SafeCreate builds such a pair even when one half is missing.
 */
namespace OBVEVO.Common.CS
{
    /// <summary>
    /// "Композиция" двух обвёрток. Обвёртка, полученная применением <code>Wrap</code> к объекту
    /// o будет иметь значение, равное <code>w2.Wrap(w1.Wrap(o))</code>
    /// </summary>
    public class WrapperComposition : IWrapper
    {
        public IWrapper w1;
        public IWrapper w2;

        public WrapperComposition(IWrapper w1, IWrapper w2)
        {
            this.w1 = w1;
            this.w2 = w2;
        }
        #region IWrapper Members

        public object Wrap(object o)
        {
            return w2.Wrap(w1.Wrap(o));
        }

        #endregion

        /// <summary>
        /// Returns the other wrapper alone when one is null, and null when both are; only two
        /// non-null wrappers get composed.
        /// </summary>
        public static IWrapper SafeCreate(IWrapper w1, IWrapper w2)
        {
            if (w1 != null)
                if (w2 != null)
                {
                    return new WrapperComposition(w1, w2);
                }
                else
                    return w1;
            else
                return w2;
        }
    }
}
