/*
 * COM interop declarations for Office language settings, which the runtime matches to the Office
 * type library by GUID and name. The enum chooses which language to ask about. The interface
 * exposes an indexer that returns an integer language identifier for that choice.
 */
using System.Runtime.InteropServices;

namespace Office {
    [System.Runtime.InteropServices.TypeIdentifierAttribute("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoAppLanguageID")]
    public enum MsoAppLanguageID {
        
        msoLanguageIDInstall = 1,
        
        msoLanguageIDUI = 2,
        
        msoLanguageIDHelp = 3,
        
        msoLanguageIDExeMode = 4,
        
        msoLanguageIDUIPrevious = 5,
    }
    
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("000C0353-0000-0000-C000-000000000046")]
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    public interface LanguageSettings : _IMsoDispObj {
        
        /// <summary>
        /// Exposed to COM under the name LanguageID with dispatch id 1. Callers index it by a value
        /// such as msoLanguageIDUI.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerNameAttribute("LanguageID")]
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1)))]
        int this[[System.Runtime.InteropServices.InAttribute()] MsoAppLanguageID Id] {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            get;
        }
    }
}
