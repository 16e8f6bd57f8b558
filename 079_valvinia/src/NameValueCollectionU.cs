/*
 * Converts settings between a NameValueCollection and a string Dictionary, so they can travel in a
 * serializable form and be rebuilt.
 */
using System.Collections.Generic;
using System.Collections.Specialized;

namespace valvinia
{
    [System.Serializable]
    public static class NameValueCollectionU
    {
        public static Dictionary<string, string> ToSerialize(this NameValueCollection settings)
        {
            var dir = new Dictionary<string,string>();
            foreach (string key in settings.Keys)
            {
                // Get joins a key's several values with commas, so each key becomes one entry.
                dir.Add(key, settings.Get(key));
            }

            return dir;
        }

        public static NameValueCollection FromSerialized(Dictionary<string,string> settings)
        {
            var nvc = new NameValueCollection();
            foreach(var key in settings.Keys)
            {
                // Each dictionary key is unique, so every rebuilt key holds one value, even a
                // comma-joined one.
                nvc.Add(key, settings[key]);
            }

            return nvc;
        }
    }
}
