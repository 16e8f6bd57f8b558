/*
 * Pairs one control host with the collection that owns it, and reads and writes the host's values
 * through the owner's key, left and right selectors. TryResolve compares the key and left values
 * and copies one of them into the right value, and ResolveAsRight and ResolveAsLeft call it first.
 */
namespace App.Access
{
    public class Candidate
    {
        /// <summary>
        /// Holds the values; every read and write below goes through this host.
        /// </summary>
        private IControlHost host;

        /// <summary>
        /// Supplies the Key, Left and Right selector objects that are passed to the host's
        /// ReadValue and WriteValue.
        /// </summary>
        private IItemCollection owner;

        public Candidate(IItemCollection owner, IControlHost host)
        {
            this.owner = owner;
            this.host = host;
        }

        public IControlHost Item()
        {
            return this.host;
        }

        public string ItemText()
        {
            return this.host.GetTooltip;
        }

        public string ItemName()
        {
            return this.host.GetCaption;
        }

        public string KeyValue()
        {
            // Reads the host again on each call and caches nothing, so TryResolve sees the current
            // host values.
            return this.host.ReadValue(this.owner.Key);
        }

        public string LeftValue()
        {
            return this.host.ReadValue(this.owner.Left);
        }

        public string RightValue()
        {
            return this.host.ReadValue(this.owner.Right);
        }

        public void SetRightValue(string value)
        {
            this.host.WriteValue(this.owner.Right, value);
        }

        /// <summary>
        /// Writes the right value and returns true when one of the two rule groups below matches;
        /// otherwise it writes nothing.
        /// </summary>
        public bool TryResolve()
        {
            // Left is copied when there is no key, when left is at least as long as key, when they
            // are equal, or when key is the placeholder. For example, key "ab" and left "abcd"
            // give 4 >= 2, so right becomes "abcd"; a null key copies left, even when left is
            // null.
            if (this.KeyValue() == null || (this.LeftValue() != null && this.LeftValue().Length >= this.KeyValue().Length) || this.LeftValue() == this.KeyValue() || this.KeyValue() == App.Resources.StringTable.PlaceholderValue())
            {
                this.SetRightValue(this.LeftValue());
                return true;
            }
            // For example, key "abc" and left "ab" fail the first group, and 3 > 2 here writes
            // "abc" as the right value.
            if (this.LeftValue() == null || this.KeyValue().Length > this.LeftValue().Length || this.LeftValue() == App.Resources.StringTable.PlaceholderValue())
            {
                this.SetRightValue(this.KeyValue());
                return true;
            }
            return false;
        }

        /// <summary>
        /// Writes the key value as right only when TryResolve returns false.
        /// </summary>
        public virtual void ResolveAsRight()
        {
            if (!this.TryResolve())
            {
                this.SetRightValue(this.KeyValue());
            }
        }

        /// <summary>
        /// Writes the left value as right only when TryResolve returns false.
        /// </summary>
        public virtual void ResolveAsLeft()
        {
            if (!this.TryResolve())
            {
                this.SetRightValue(this.LeftValue());
            }
        }

        public System.Windows.Forms.Control GetControl()
        {
            return this.host.GetHostControl();
        }

        public bool HasConflict()
        {
            // Reports the host's IsRequired flag.
            return this.host.IsRequired;
        }
    }
}
