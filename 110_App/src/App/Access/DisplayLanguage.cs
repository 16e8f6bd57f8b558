/*
 * Language IDs exposed to COM. TypeIdentifier links this enum to the type named
 * Office.MsoAppLanguageID.
 */
using System.Runtime.InteropServices;

namespace App.Access
{
    [TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoAppLanguageID")]
    [ComVisible(true)]
    public enum DisplayLanguage
    {
        English = 1,
        Japanese = 2,
        Korean = 3,
        Chinese = 4,
        Hebrew = 5,
    }
}
