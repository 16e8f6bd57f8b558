// Stand-in for the Office core primary interop assembly (office.dll, namespace Microsoft.Office.Core):
// the language settings of an Office host, which answer with this machine's user-interface culture.
using System.Globalization;

namespace Microsoft.Office.Core
{
    public enum MsoAppLanguageID { msoLanguageIDInstall = 1, msoLanguageIDUI = 2, msoLanguageIDHelp = 3 }

    public class LanguageSettings
    {
        /// <summary>The LCID of the language asked for (the default member, as in Office); all of them are the user-interface culture here.</summary>
        [System.Runtime.CompilerServices.IndexerName("LanguageID")]
        public int this[MsoAppLanguageID Id] => CultureInfo.CurrentUICulture.LCID;
    }
}
