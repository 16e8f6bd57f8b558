/*
 * Turns a file extension into a loaded, initialised IFilter for one file. The extension picks a
 * DLL under the Filters folder beside the application and a class id. FilterRegister loads a class
 * factory from that DLL, and the factory creates the filter. IPersistFile then opens the file
 * before Init. LoadIFilter is the entry point for other classes and returns null whenever a step
 * yields no usable filter.
 */
using FilterInterop;
using FilterConstants;
using System;

namespace OBVEVO.Search
{
    internal static class FilterLoader
    {
        private static IFilter LoadFilter(string extension)
        {
            GetDllInfo(extension, out string dll_name, out string clsid);

            var path = string.Format("{0}\\Filters\\{1}", AppDomain.CurrentDomain.BaseDirectory, dll_name);
            if (!string.IsNullOrEmpty(path))
                return GetIFilter(path, clsid.ToString());
            else
                return null;
        }

        private static void GetDllInfo(string extension, out string dll_name, out string clsid)
        {
            dll_name = string.Empty;
            clsid = string.Empty;

            // The pointer size tells a 32-bit process from a 64-bit one. Office filters come from
            // the Office folder in 32-bit processes and from Office64 otherwise; the HTML filter
            // has a single folder.
            bool is32Process = IntPtr.Size == 4;

            const string CLSID_OLEFilter = "{f07f3920-7b8c-11cf-9be8-00aa004b9986}";
            const string CLSID_OOXMLFilter = "{5A98B233-3C59-4B31-944C-0E560D85E6C3}";
            const string CLSID_XMLFilter = "{F90DFE0C-CBDF-41FF-8598-EDD8F222A2C8}";
            const string CLSID_HTMFilter = "{e0ca5340-4534-11cf-b952-00aa0051fe20}";

            // Extensions match case-insensitively, and an extension not listed leaves both
            // dll_name and clsid empty.
            switch (extension.ToLower())
            {
                case ".doc":
                case ".xls":
                    dll_name = (!is32Process ? @"Office64" : @"Office") + @"\offfilt.dll";
                    clsid = CLSID_OLEFilter;
                    break;

                case ".docx":
                    dll_name = (!is32Process ? @"Office64" : @"Office") + @"\offfiltx.dll";
                    clsid = CLSID_OOXMLFilter;
                    break;

                // .xlsx uses the same DLL as .docx but a different class id.
                case ".xlsx":
                    dll_name = (!is32Process ? @"Office64" : @"Office") + @"\offfiltx.dll";
                    clsid = CLSID_XMLFilter;
                    break;

                case ".htm":
                case ".html":
                    dll_name = @"html\nlhtml.dll";
                    clsid = CLSID_HTMFilter;
                    break;
            }
        }

        internal static IFilter LoadIFilter(string filename, string extension)
        {
            var filter = LoadFilter(extension);
            if (filter == null)
                return null;

            var persistFile = filter as System.Runtime.InteropServices.ComTypes.IPersistFile;

            // A filter without IPersistFile cannot be given the file, so it falls through to the
            // same release as a failed Init.
            if (persistFile != null)
            {
                // initialize
                persistFile.Load(filename, 0);

                // set some default flags
                IFILTER_INIT uFlags =
                      IFILTER_INIT.CANON_PARAGRAPHS
                    | IFILTER_INIT.HARD_LINE_BREAKS
                    | IFILTER_INIT.CANON_HYPHENS
                    | IFILTER_INIT.CANON_SPACES
                    | IFILTER_INIT.APPLY_INDEX_ATTRIBUTES
                    | IFILTER_INIT.FILTER_OWNED_VALUE_OK;

                IFILTER_FLAGS flags;

                // Only S_OK keeps the filter, and the caller then owns the COM object;
                // FilterReader releases it in Dispose.
                if (filter.Init(uFlags, 0, IntPtr.Zero, out flags) == FilterReturnCode.S_OK)
                    return filter;
            }

            // This is not and IFilter..abandon!
            System.Runtime.InteropServices.Marshal.ReleaseComObject(filter); return null;
        }

        private static IFilter GetIFilter(string dllPath, string clsid)
        {
            var factory = FilterRegister.LoadFilter(dllPath, clsid);
            if (factory == null)
                return null;

            Guid guid = new Guid("89BCB740-6119-101A-BCB7-00DD010655AF");
            factory.CreateInstance(null, ref guid, out object ifilter);
            return ifilter as IFilter;
        }
    }
}
