/*
 * Declares COM interop types for Word: a bookmark with its name, Range and character Start and
 * End, plus the application's before-close and before-save events. The events follow the same
 * three-part pattern: a dispatch source interface, matching delegates, and a managed event
 * interface linked by ComEventInterface. Together these let managed code subscribe with ordinary
 * events, and each handler receives the document and the Cancel flags by reference.
 */
using global::System.CodeDom.Compiler;
using global::System.Reflection;
using global::System.Runtime.CompilerServices;
using global::System.Runtime.InteropServices;

namespace Word
{
	[ComImport]
	[DefaultMember("Name")]
	[Guid("00020968-0000-0000-C000-000000000046")]
	[TypeIdentifier]
	public interface Bookmark
	{
		/// <summary>
		/// DispId 0 is the default dispatch member, matching DefaultMember("Name"), so a bare
		/// dispatch read of a bookmark yields its name.
		/// </summary>
		[DispId(0)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; }

		[DispId(1)]
		Range Range { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(1)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		/// <summary>
		/// Start and End have setters, so writing them moves the bookmark's bounds.
		/// </summary>
		[DispId(3)]
		int Start { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(3)] get; [MethodImpl(MethodImplOptions.InternalCall)] [DispId(3)] [param: In] set; }

		[DispId(4)]
		int End { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(4)] get; [MethodImpl(MethodImplOptions.InternalCall)] [DispId(4)] [param: In] set; }
	}

	[ComImport]
	[Guid("000209FE-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeIdentifier]
	public interface ApplicationEvents2
	{
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(6)]
		void DocumentBeforeClose([In][MarshalAs(UnmanagedType.Interface)] Document Doc, [In] ref bool Cancel);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(8)]
		void DocumentBeforeSave([In][MarshalAs(UnmanagedType.Interface)] Document Doc, [In] ref bool SaveAsUI, [In] ref bool Cancel);
	}


	[TypeIdentifier("00020905-0000-0000-c000-000000000046", "Word.ApplicationEvents2_DocumentBeforeCloseEventHandler")]
	public delegate void ApplicationEvents2_DocumentBeforeCloseEventHandler([In][MarshalAs(UnmanagedType.Interface)] Document Doc, [In] ref bool Cancel);

	[TypeIdentifier("00020905-0000-0000-c000-000000000046", "Word.ApplicationEvents2_DocumentBeforeSaveEventHandler")]
	public delegate void ApplicationEvents2_DocumentBeforeSaveEventHandler([In][MarshalAs(UnmanagedType.Interface)] Document Doc, [In] ref bool SaveAsUI, [In] ref bool Cancel);


	[ComImport]
	[TypeIdentifier("00020905-0000-0000-c000-000000000046", "Word.ApplicationEvents2_Event")]
	[ComEventInterface(typeof(ApplicationEvents2), typeof(ApplicationEvents2))]
	public interface ApplicationEvents2_Event
	{
		event ApplicationEvents2_DocumentBeforeCloseEventHandler DocumentBeforeClose;
		event ApplicationEvents2_DocumentBeforeSaveEventHandler DocumentBeforeSave;
	}
}
