/*
 * Declares the read-side contracts for records, catalog entries, record links, list state, flag
 * sets, item collections and editable form controls. Four of them are marked COM-visible, so
 * clients outside .NET can read them as properties. No member has a body, so all behaviour lives
 * in the implementing classes.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Adapters2;

namespace App.Access
{
    /// <summary>
    /// COM-visible. Reordering or inserting members shifts the slots that early-bound COM clients
    /// call by position, so add new members only at the end.
    /// </summary>
    [ComVisible(true)]
    public interface ITextProvider
    {
        string GetTitle { get; }
        string Name { get; }
        string Description { get; }
    }

    /// <summary>
    /// Implementers must also supply ICloneable.Clone, which returns object, so callers cast the
    /// copy back to IRecordSource.
    /// </summary>
    [ComVisible(true)]
    public interface IRecordSource : ICloneable
    {
        string Parent { get; }
        string GetInstance { get; }
        double Quantity { get; }
        double Amount { get; }
        SortField Owner { get; }
        string Comment { get; }
        string Note { get; }
    }

    [ComVisible(true)]
    public interface ICatalogEntry
    {
        string GetName { get; }
        string Description { get; }
        string Customer { get; }
        IFieldNames GetOwner { get; }
    }

    [ComVisible(true)]
    public interface IRecordLinks
    {
        ZoomLevel GetRecord { get; }
        string GroupName { get; }
        ICatalogEntry GetLinkedEntry { get; }
        string GroupTotal { get; }
    }

    /// <summary>
    /// Zero is explicit here, so an unassigned field of this type holds Kind0.
    /// </summary>
    public enum ItemKind : int
    {
        Kind0 = 0,
        Kind1 = 1,
        Kind2 = 2,
        Kind3 = 3,
        Kind4 = 4,
    }

    public interface IControlHost
    {
        string GetCaption { get; }
        string GetTooltip { get; }
        string GetPropertyName { get; }
        bool IsRequired { get; }
        bool AllowsEditing { get; }
        /// <summary>
        /// ReadValue and WriteValue take the source or target as object, so each implementation
        /// must check or cast it itself.
        /// </summary>
        string ReadValue(object source);
        void WriteValue(object target, string value);
        Control GetHostControl();
    }

    public interface IListState
    {
        string Caption { get; }
        bool IsExpanded { get; }
        bool IsFiltered { get; }
        bool IsGrouped { get; }
        int Count { get; }
        /// <summary>
        /// Entries is set-only: callers can push entries in but cannot read them back through this
        /// interface.
        /// </summary>
        ListStateEntry[] Entries { set; }
    }

    public interface IFlagSet
    {
        bool IsEnabled { get; set; }
        bool Option2 { get; set; }
        bool Option3 { get; set; }
        bool Option4 { get; set; }
        bool IsVisible { get; set; }
        bool Option6 { get; set; }
    }

    public interface IItemCollection
    {
        IList GetItems { get; }
        object Key { get; }
        object Left { get; }
        object Right { get; }
        string FormatKey(object key);
        bool IsResolved();
        void ResolveAllRight();
        void ResolveAllLeft();
    }

    public interface IPayloadSource
    {
        PayloadSection GetSection { get; }
    }
}
