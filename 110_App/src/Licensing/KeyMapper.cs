/*
 * Maps text keys from the string table to KeyKind values. Each lookup builds a new dictionary and
 * scans it for an exact, ordinal match, and unmatched keys fall back to the enum default.
 */
using System.Collections.Generic;
using System.Linq;
using App.Resources;

namespace Licensing
{
    public class KeyMapper
    {
        static Dictionary<string, KeyKind> GetKeys()
        {
            // The initializer calls Add, so two string-table entries with equal text make this
            // throw ArgumentException on every FindKind call.
            Dictionary<string, KeyKind> keys = new Dictionary<string, KeyKind>{

                { StringTable.KeyVariant01(), KeyKind.Variant01 }
               ,{ StringTable.KeyVariant02(), KeyKind.Variant02 }

               ,{ StringTable.KeyVariant03(), KeyKind.Variant03 }
               ,{ StringTable.KeyVariant04(), KeyKind.Variant04 }

               ,{ StringTable.KeyVariant05(), KeyKind.Variant05 }
               ,{ StringTable.KeyVariant06(), KeyKind.Variant06 }

               ,{ StringTable.KeyVariant07(), KeyKind.Variant07 }
               ,{ StringTable.KeyVariant08(), KeyKind.Variant08 }

               ,{ StringTable.KeyVariant09(), KeyKind.Variant09 }
               ,{ StringTable.KeyVariant10(), KeyKind.Variant10 }

               ,{ StringTable.KeyAppPaths(), KeyKind.AppPaths }
               ,{ StringTable.KeyVariant12(), KeyKind.Variant12 }

               ,{ StringTable.KeyVariant13(), KeyKind.Variant13 }
               ,{ StringTable.KeyVariant14(), KeyKind.Variant14 }

               ,{ StringTable.KeyVariant15(), KeyKind.Variant15 }
               ,{ StringTable.KeyVariant16(), KeyKind.Variant16 }

               ,{ StringTable.KeyVariant17(), KeyKind.Variant17 }
               ,{ StringTable.KeyVariant18(), KeyKind.Variant18 }

               };

            return (keys);
        }

        public static KeyKind FindKind(string key)
        {
            // This scans the pairs in order instead of using the dictionary's hashed lookup.
            var query = from item in GetKeys() where item.Key == key select item;

            // A miss, including a null key, gives a default pair whose Value is 0 (Variant01), so
            // it looks the same as a real Variant01 match.
            return query.FirstOrDefault().Value;
        }

        /// <summary>
        /// Members are numbered from 0 in declaration order, so reordering them changes the
        /// fallback that FindKind returns.
        /// </summary>
        public enum KeyKind
        {
            Variant01,
            Variant02,
            Variant03,
            Variant04,
            Variant05,
            Variant06,
            Variant07,
            Variant08,
            Variant09,
            Variant10,
            AppPaths,
            Variant12,
            Variant13,
            Variant14,
            Variant15,
            Variant16,
            Variant17,
            Variant18
        }
    }
}
