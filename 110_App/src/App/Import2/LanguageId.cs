/*
 * Carries the same TypeIdentifier and values as DisplayLanguage, but is not marked ComVisible.
 */
using System.Runtime.InteropServices;

namespace App.Import2
{
    [TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoAppLanguageID")]
    public enum LanguageId
    {
        English = 1,
        Japanese = 2,
        Korean = 3,
        Chinese = 4,
        Hebrew = 5,
    }
}
