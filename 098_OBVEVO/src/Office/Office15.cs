/*
 * Declares COM interop interfaces, delegates and enums for Office command bars, so managed code
 * can create bars and controls through Add and receive control events. Each event comes as three
 * parts: a dispatch source interface, a delegate with the same signature, and a managed event
 * interface tied to the source. TypeIdentifier marks each declaration as equivalent to the
 * same-named Office type in other assemblies.
 */
using global::System;
using global::System.CodeDom.Compiler;
using global::System.Reflection;
using global::System.Runtime.CompilerServices;
using global::System.Runtime.InteropServices;

namespace Office
{
	/// <summary>
	/// The Guid picks the Office interface this binds to; it must equal Office's for calls to reach
	/// the right object.
	/// </summary>
	[ComImport]
	[Guid("000C0302-0000-0000-C000-000000000046")]
	[TypeIdentifier]
	[DefaultMember("Item")]
	public interface _CommandBars : _IMsoDispObj, System.Collections.IEnumerable
	{
		
		/// <summary>
		/// DispId -4 is the standard enumerator member. The custom marshaler turns the IEnumVARIANT
		/// that Office returns into a .NET IEnumerator so foreach works, and new replaces the
		/// IEnumerable declaration with this marshaled one.
		/// </summary>
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		new System.Collections.IEnumerator GetEnumerator();

		
		/// <summary>
		/// Every argument is an optional VARIANT; a C# caller may leave any of them out, and
		/// Type.Missing is then passed in its place.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CommandBar Add(
			[MarshalAs(UnmanagedType.Struct)]
			[In][Optional] object Name,
			[MarshalAs(UnmanagedType.Struct)]
			[In][Optional] object Position,
			[MarshalAs(UnmanagedType.Struct)]
			[In][Optional] object MenuBar,
			[MarshalAs(UnmanagedType.Struct)]
			[In][Optional] object Temporary);
	}

	[TypeIdentifier]
	[ComImport]
	[Guid("000C0306-0000-0000-C000-000000000046")]
	[DefaultMember("Item")]
	public interface CommandBarControls : _IMsoDispObj, System.Collections.IEnumerable
	{
		/// <summary>
		/// Same optional-VARIANT pattern as _CommandBars.Add, with five arguments that may each be
		/// omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809344)]
		[return: MarshalAs(UnmanagedType.Interface)]
		CommandBarControl Add(
					[MarshalAs(UnmanagedType.Struct)]
					[In][Optional] object Type,
					[MarshalAs(UnmanagedType.Struct)]
					[In][Optional] object Id,
					[MarshalAs(UnmanagedType.Struct)]
					[In][Optional] object Parameter,
					[MarshalAs(UnmanagedType.Struct)]
					[In][Optional] object Before,
					[MarshalAs(UnmanagedType.Struct)]
					[In][Optional] object Temporary);
	}

	/// <summary>
	/// Values must equal the COM ones: msoButtonUp is 0 implicitly, Down -1 and Mixed 2, so
	/// renumbering would send the wrong state.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoButtonState")]
	public enum MsoButtonState
	{
		msoButtonUp,
		msoButtonDown = -1,
		msoButtonMixed = 2
	}

	/// <summary>
	/// The first four take 0 to 3 by order, then the values jump to 7, 11, 14 and 15; these exact
	/// numbers cross to COM.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoButtonStyle")]
	public enum MsoButtonStyle
	{
		msoButtonAutomatic,
		msoButtonIcon,
		msoButtonCaption,
		msoButtonIconAndCaption,
		msoButtonIconAndWrapCaption = 7,
		msoButtonIconAndCaptionBelow = 11,
		msoButtonWrapCaption = 14,
		msoButtonIconAndWrapCaptionBelow = 15
	}

	/// <summary>
	/// Each member redeclares a CommandBarControl one with new, so calls through a CommandBarPopup
	/// reference use the DispIds and marshaling given here.
	/// </summary>
	[ComImport]
	[Guid("000C030A-0000-0000-C000-000000000046")]
	[TypeIdentifier]
	public interface CommandBarPopup : CommandBarControl
	{

		/// <summary>
		/// Caption crosses COM as a BSTR both ways.
		/// </summary>
		[DispId(1610874883)]
		new string Caption { [DispId(1610874883)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1610874883)] [MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(1610874880)]
		new bool BeginGroup { [MethodImpl(MethodImplOptions.InternalCall)] [DispId(1610874880)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] [DispId(1610874880)] set; }

		[DispId(1610874915)]
		new string Tag { [DispId(1610874915)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1610874915)] [MethodImpl(MethodImplOptions.InternalCall)] [param: In] [param: MarshalAs(UnmanagedType.BStr)] set; }

		/// <summary>
		/// Read-only child control collection; items go in through CommandBarControls.Add.
		/// </summary>
		[DispId(1610940417)]
		new CommandBarControls Controls { [DispId(1610940417)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
	}

	/// <summary>
	/// Combo box control: text members cross as BSTR, sizes as int, and Style as MsoComboStyle.
	/// </summary>
	[TypeIdentifier]
	[ComImport]
	[Guid("000C030C-0000-0000-C000-000000000046")]
	public interface _CommandBarComboBox : CommandBarControl
	{
		[DispId(1610874883)]
		string Caption
		{
			[DispId(1610874883)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1610874883)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(1610874880)]
		bool BeginGroup
		{
			[DispId(1610874880)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610874880)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		[DispId(1610874915)]
		string Tag
		{
			[DispId(1610874915)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1610874915)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		[DispId(1610874923)]
		int Width
		{
			[DispId(1610874923)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610874923)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		/// <summary>
		/// Text goes as a BSTR; Index is an optional VARIANT that may be omitted, passing
		/// Type.Missing.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610940416)]
		void AddItem([In][MarshalAs(UnmanagedType.BStr)] string Text, [In][Optional][MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(1610940420)]
		int DropDownWidth
		{
			[DispId(1610940420)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610940420)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		/// <summary>
		/// Typed as MsoComboStyle, whose only named values are 0 and 1.
		/// </summary>
		[DispId(1610940430)]
		MsoComboStyle Style
		{
			[DispId(1610940430)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
			[DispId(1610940430)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			set;
		}

		[DispId(1610940432)]
		string Text
		{
			[DispId(1610940432)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(1610940432)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}
	}

	/// <summary>
	/// Outgoing dispatch interface: because it is IDispatch-based, calls reach the sink by DispId 1
	/// rather than by vtable slot, and PreserveSig leaves the signature without HRESULT rewriting.
	/// </summary>
	[TypeIdentifier]
	[Guid("000C0354-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[ComImport]
	public interface _CommandBarComboBoxEvents
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void Change([In][MarshalAs(UnmanagedType.Interface)] CommandBarComboBox Ctrl);
	}

	/// <summary>
	/// Handler type for the managed Change event; its parameter matches the dispatch method.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office._CommandBarComboBoxEvents_ChangeEventHandler")]
	public delegate void _CommandBarComboBoxEvents_ChangeEventHandler([In][MarshalAs(UnmanagedType.Interface)] CommandBarComboBox Ctrl);

	/// <summary>
	/// ComEventInterface ties this managed interface to the source above, so adding a handler to
	/// Change becomes a COM event subscription.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office._CommandBarComboBoxEvents_Event")]
	[ComEventInterface(typeof(_CommandBarComboBoxEvents), typeof(_CommandBarComboBoxEvents))]
	[ComImport]
	public interface _CommandBarComboBoxEvents_Event
	{
		event _CommandBarComboBoxEvents_ChangeEventHandler Change;
	}

	[TypeIdentifier]
	[Guid("000C0351-0000-0000-C000-000000000046")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[ComImport]
	public interface _CommandBarButtonEvents
	{
		/// <summary>
		/// CancelDefault is marshaled in and out by reference, so a value written by the handler
		/// goes back to the caller.
		/// </summary>
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
		void Click([In][MarshalAs(UnmanagedType.Interface)] CommandBarButton Ctrl, [In][Out] ref bool CancelDefault);
	}

	/// <summary>
	/// Keeps the ref bool, so managed Click handlers can change CancelDefault too.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office._CommandBarButtonEvents_ClickEventHandler")]
	public delegate void _CommandBarButtonEvents_ClickEventHandler([In][MarshalAs(UnmanagedType.Interface)] CommandBarButton Ctrl, [In][Out] ref bool CancelDefault);

	/// <summary>
	/// Subscribe to Click here rather than implementing the dispatch interface directly.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office._CommandBarButtonEvents_Event")]
	[ComEventInterface(typeof(_CommandBarButtonEvents), typeof(_CommandBarButtonEvents))]
	[ComImport]
	public interface _CommandBarButtonEvents_Event
	{
		event _CommandBarButtonEvents_ClickEventHandler Click;
	}

	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoComboStyle")]
	public enum MsoComboStyle
	{
		msoComboNormal,
		msoComboLabel
	}

	/// <summary>
	/// Numbered by order from msoBarLeft 0 to msoBarMenuBar 6, e.g. msoBarPopup is 5; inserting a
	/// member would shift every later value.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoBarPosition")]
	public enum MsoBarPosition
	{
		msoBarLeft,
		msoBarTop,
		msoBarRight,
		msoBarBottom,
		msoBarFloating,
		msoBarPopup,
		msoBarMenuBar
	}

	/// <summary>
	/// Implicit values run 0 to 22, e.g. msoControlButton 1, msoControlPopup 10, msoControlActiveX
	/// 22; the order must stay fixed to match COM.
	/// </summary>
	[TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Office.MsoControlType")]
	public enum MsoControlType
	{
		msoControlCustom,
		msoControlButton,
		msoControlEdit,
		msoControlDropdown,
		msoControlComboBox,
		msoControlButtonDropdown,
		msoControlSplitDropdown,
		msoControlOCXDropdown,
		msoControlGenericDropdown,
		msoControlGraphicDropdown,
		msoControlPopup,
		msoControlGraphicPopup,
		msoControlButtonPopup,
		msoControlSplitButtonPopup,
		msoControlSplitButtonMRUPopup,
		msoControlLabel,
		msoControlExpandingGrid,
		msoControlSplitExpandingGrid,
		msoControlGrid,
		msoControlGauge,
		msoControlGraphicCombo,
		msoControlPane,
		msoControlActiveX
	}

}
