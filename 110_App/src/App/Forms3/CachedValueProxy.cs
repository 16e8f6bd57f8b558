/*
 * Wraps another IControlHost and keeps the value of one target object in memory. That value is
 * read from the wrapped host on construction, reads and writes for that target use the copy, and
 * Commit writes the copy back. Other targets and all other members pass straight through to the
 * wrapped host.
 */
namespace App.Forms3 {
    using System;
    using System.Windows.Forms;
    using App.Access;

    public class CachedValueProxy : IControlHost {
        private IControlHost inner;
        private object cachedKey;
        private string cachedValue;

        /// <summary>
        /// Constructor
        /// </summary>
        public CachedValueProxy(IControlHost host, object key) { 
            Set(host, key);
        }

        /// <summary>
        /// Initialize
        /// </summary>
        /// <param name="target">Object whose value is cached</param>
        private void Set(IControlHost host, object target) {
            inner = host;
            cachedKey = target;
            // Read once here; later changes made directly on the wrapped host are not seen.
            cachedValue = inner.ReadValue(cachedKey);
        }
        
        public void Commit() {
            // Writes the cached value back whether or not it was changed.
            inner.WriteValue(cachedKey, cachedValue);
        }

        #region Public methods of the IControlHost interface implementation

        public string GetCaption() {
            return inner.GetCaption();
        }
    
        public string GetTooltip() {
            return inner.GetTooltip();
        }
    
        public string GetPropertyName() {
            return inner.GetPropertyName();
        }
    
        public bool IsRequired() {
            return inner.IsRequired();
        }
    
        public bool AllowsEditing() {
            return inner.AllowsEditing();
        }
    
        public string ReadValue(object target) {
            // Targets are compared by reference, so a different object equal to the key still goes
            // to the wrapped host.
            if (target != cachedKey)
                return inner.ReadValue(target);
            return cachedValue;
        }

        public void WriteValue(object target, string value) {
            if (target == cachedKey)
                cachedValue = value;
            else
                inner.WriteValue(target, value);
        }
        
        public Control GetHostControl() {
            return inner.GetHostControl();
        }

        #endregion
    }
}
