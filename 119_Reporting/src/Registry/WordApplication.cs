using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Configuration;

namespace Registry
{
    /// <summary>
    /// Word's application object as OfficeInfoReport creates it by CLSID: the embedded COM type of its
    /// default interface, whose members stand in IHostApplication.
    /// </summary>
    [ComImport]
    [Guid("00020970-0000-0000-C000-000000000046")]
    [TypeIdentifier]
    public interface WordApplication : IHostApplication
    {
    }
}
