/*
 * Keeps a name, an id and an object in a Hashtable under keys taken from the string table. Writes
 * only add a key that is absent, so the first value stored under a key wins and later writes are
 * ignored. Because the constructor stores the name, WritePrimaryText never changes it afterwards.
 */
using System.Collections;
using App.Resources;

namespace App.Import2
{
    public class SettingsStore
    {
        public const string IdKey = "id";
        public const string NameKey = "name";
        public const string ObjectKey = "object";

        /// <summary>
        /// Visible to subclasses. Its keys are the strings returned by the string table.
        /// </summary>
        protected Hashtable Values;

        public object ReadPrimary()
        {
            return Lookup(StringTable.StoreIdKey());
        }

        public void WritePrimary(object value)
        {
            StoreIfAbsent(StringTable.StoreIdKey(), value);
        }

        public string ReadPrimaryText()
        {
            return Lookup(StringTable.StoreNameKey()) as string;
        }

        public void WritePrimaryText(string value)
        {
            StoreIfAbsent(StringTable.StoreNameKey(), value);
        }

        public object ReadSecondary()
        {
            return Lookup(StringTable.StoreObjectKey());
        }

        public void WriteSecondary(object value)
        {
            StoreIfAbsent(StringTable.StoreObjectKey(), value);
        }
        #region Constructors
        public SettingsStore(string name)
        {
            Values = new Hashtable();
            WritePrimaryText(name);
        }

        #endregion

        #region Public methods

        public void StoreIfAbsent(string key, object value)
        {
            // Hashtable.Add throws on a duplicate key, and this check turns a repeated write into
            // a no-op.
            if (!Values.ContainsKey(key))
            {
                Values.Add(key, value);
            }
        }

        /// <summary>
        /// Returns null both for a missing key and for a key stored with a null value.
        /// </summary>
        public object Lookup(string key)
        {
            if (Values.ContainsKey(key))
            {
                return Values[key];
            }
            return null;
        }

        public override string ToString()
        {
            // Returns the name passed to the constructor.
            return ReadPrimaryText();
        }
        #endregion
    }
}
