/*
 * Declares grid delegates, two small enums and three COM interfaces with fixed Guids. The COM
 * interfaces derive from IUnknown only, so their methods take native slots in declaration order
 * right after the three IUnknown slots; reordering them changes which native call runs. A failing
 * HRESULT from a method without PreserveSig becomes an exception, while ProcessMessage returns its
 * raw uint result.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;
using Contracts.Mapping;

namespace App.Grid
{
    public delegate int CompareHandles(IntPtr first, IntPtr second);

    public interface IItemSource
    {
        IList GetItems();
    }

    public delegate void ItemEventHandler(object sender, ItemEventArgs e);

    public delegate void ValueEventHandler(object sender, ValueEventArgs e);

    public delegate void StateEventHandler(object sender, CellEventArgs e);

    /// <summary>
    /// The values are implicit: Off is 0 and On is 1, so Off is the default.
    /// </summary>
    public enum ProgressStartArgs
    {
        Off,
        On
    }

    /// <summary>
    /// The values run from 0 to 3 in declaration order, from None to All.
    /// </summary>
    public enum ColumnAction
    {
        None,
        Some,
        Many,
        All
    }

    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("b7d14566-0509-4cce-a71f-0a554233bd9b")]
    internal interface IComRegistrar
    {
        /// <summary>
        /// The name goes out as a null-terminated UTF-16 string.
        /// </summary>
        void Register(
            [MarshalAs(UnmanagedType.LPWStr)] string name,
            uint flags
        );
    }

    public interface IConfigurable
    {
        void RegisterHandler(EventHandler handler);

        void BindValidator(FormValidator validator);
    }

    public interface ILabelled
    {
        string GetCaption();

        void SetCaption(string caption);
    }

    public interface INameFields
    {
        string Code { get; set; }

        string Title { get; set; }

        string Category { get; set; }
    }

    public delegate void StatusEventHandler(object sender, CellEditingEventArgs e);

    public delegate void PriorityEventHandler(object sender, CellValueEventArgs e);

    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("8895b1c6-b41f-4c1c-a562-0d564250836f")]
    internal interface INativeWindowHost
    {
        /// <summary>
        /// The bounds are passed by reference, so the native side receives a pointer to the
        /// caller's Rectangle.
        /// </summary>
        void Reposition(IntPtr handle, ref Rectangle bounds);

        void Resize(ref Rectangle bounds);

        void Activate();

        void Deactivate();

        void Close();

        void GetHandle(out IntPtr handle);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        uint ProcessMessage(ref Message message);
    }

    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("b824b49d-22ac-4161-ac8a-9916e8fa3f7f")]
    internal interface IStreamPersister
    {
        void Load(IStream stream, uint size);
    }
}
