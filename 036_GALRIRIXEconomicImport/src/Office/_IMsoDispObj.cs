namespace Office
{
    /// <summary>
    /// The base of the Office objects (embedded interop type, as LanguageSettings in Office.cs);
    /// the import uses none of its members.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("000C0300-0000-0000-C000-000000000046")]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface _IMsoDispObj
    {
    }
}
