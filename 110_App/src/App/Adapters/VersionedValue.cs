using App.Search;
using App.Quarters;

namespace App.Adapters
{
    /// <summary>
    /// A value paired with a version counter. Readers compare versions to detect changes.
    /// </summary>
    public class VersionedValue : IRankedEntity, IValueStore
    {
        public int version;
        public object currentValue;

        public int GetRank()
        {
            lock (this)
            {
                return version;
            }
        }

        public virtual object Value()
        {
            lock (this)
            {
                return currentValue;
            }
        }

        public virtual void Value(object value)
        {
            lock (this)
            {
                currentValue = value;
                // Every write bumps the version, even when the new value equals the old one.
                version++;
            }
        }

        /// <summary>
        /// When the versions differ, copies this value and version into other and returns true.
        /// Returns false when they are equal. Locks this, then other, and other must be a
        /// VersionedValue or the cast throws.
        /// </summary>
        public bool Precedes(IRankedEntity other)
        {
            VersionedValue target = (VersionedValue)other;

            lock (this)
            {
                if (version == target.GetRank())
                {
                    return false;
                }

                lock (target)
                {
                    target.version = version;
                    target.currentValue = currentValue;
                }

                return true;
            }
        }
    }
}
