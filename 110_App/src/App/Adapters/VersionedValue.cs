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
        /// Returns false when they are equal. Locks this, releases it, then locks other, and other must be a
        /// VersionedValue or the cast throws.
        /// </summary>
        public bool Precedes(IRankedEntity other)
        {
            VersionedValue target = (VersionedValue)other;
            int sourceVersion;
            object sourceValue;

            lock (this)
            {
                sourceVersion = version;
                sourceValue = currentValue;
            }

            lock (target)
            {
                if (sourceVersion == target.version)
                {
                    return false;
                }

                target.version = sourceVersion;
                target.currentValue = sourceValue;
            }

            return true;
        }
    }
}
