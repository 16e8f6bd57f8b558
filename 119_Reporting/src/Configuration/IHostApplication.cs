/*
 * Declares a late-bound COM dispatch interface, identified by its GUID, through which the program
 * can read a host application's name, version, build, path and product code, and ask the host to
 * quit.
 */
using Microsoft.Win32;
using System;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Configuration
{
    /// <summary>
    /// TypeIdentifier lets this local declaration count as equivalent to the same COM type declared
    /// elsewhere, and DefaultMember makes Name the default property; each member is called through
    /// its DispId, so these numbers must match the host's.
    /// </summary>
    [DefaultMember("Name")]
    [TypeIdentifier]
    [ComImport]
    [Guid("00020970-0000-0000-C000-000000000046")]
    public interface IHostApplication
    {
        [DispId(0)]
        string Name
        {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(24)]
        string Version
        {
            [DispId(24)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(47)]
        string Build
        {
            [DispId(47)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(81)]
        string Path
        {
            [DispId(81)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// The three optional ref arguments are marshaled as VARIANTs; their meaning is defined by
        /// the host, not here.
        /// </summary>
        [DispId(1105)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Quit([In] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object p0, [In] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object p1, [In] [Optional] [MarshalAs(UnmanagedType.Struct)] ref object p2);

        [DispId(404)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ProductCode();
    }
}
