/*
 * Converts NameValueCollection to and from Dictionary. Get joins multiple values for a key with
 * commas, and FromSerialized restores that joined string as one value.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;

namespace valvinia
{
    [Serializable]
    public static class NameValueCollectionU
    {
        public static Dictionary<string, string> ToSerialize(this NameValueCollection settings)
        {
            var d = new Dictionary<string, string>();
            foreach (var item in settings.Keys)
            {
                // A null key in settings makes Dictionary.Add throw ArgumentNullException.
                d.Add((string)item, settings.Get((string)item));
            }
            return d;
        }

        public static NameValueCollection FromSerialized(Dictionary<string, string> settings)
        {
            var e = new NameValueCollection();
            foreach (var item in settings.Keys)
            {
                e.Add((string)item, settings[(string)item]);
            }
            return e;
        }
    }
}
