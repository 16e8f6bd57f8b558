/*
 * Converts a NameValueCollection to a string Dictionary and back, so settings can be held in a
 * serializable form. ToSerialize stores one string per key, and FromSerialized adds each pair
 * back.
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
            var result = new Dictionary<string, string>();
            foreach(var key in settings.Keys)
            {
                // Get joins several values under one key with commas, so ("a", ["1","2"]) becomes
                // "a" → "1,2". Dictionary.Add throws on a null key.
                result.Add((string)key, settings.Get((string)key));
            }
            return result;
        }

        public static NameValueCollection FromSerialized(Dictionary<string, string> settings)
        {
            var result = new NameValueCollection();
            foreach(var key in settings.Keys)
            {
                result.Add((string)key, settings[key]);
            }
            return result;
        }
    }
}
