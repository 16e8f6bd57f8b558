/*
 * Declares the contracts linking record accessors, hierarchy nodes, control hosts, document
 * loaders and event sources; none of them contains code. A hierarchy node attaches or creates
 * record accessors and merges other nodes, a control host binds either a node or a plain object,
 * and a document loader attaches to an IComNode together with an event source. Get and Set methods
 * flagged SpecialName act as property accessors, and Add/Remove pairs act as event subscription.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using App.Elements;

namespace App.Appointments
{
    public interface IValueBox
    {
        object GetValue();
    }

    public interface IRecordAccessor
    {
        [SpecialName]
        string GetKey();
        [SpecialName]
        object GetData();
        [SpecialName]
        void SetData(object value);
        [SpecialName]
        object GetOwner();
        [SpecialName]
        void SetOwner(object value);
        void Load(string source);
        /// <summary>
        /// The element is built for the XmlDocument passed in. An XmlElement belongs to the
        /// document that created it, so it must go through ImportNode before it is appended to
        /// another document.
        /// </summary>
        XmlElement ToXml(XmlDocument document);
    }

    public interface IStateControl
    {
        void Start();
        void Stop();
        void Clear();
    }

    public interface INamedItems
    {
        [SpecialName]
        string GetName();
        [SpecialName]
        string GetDisplayName();
        [SpecialName]
        string GetCode();
        [SpecialName]
        string GetHint();
        [SpecialName]
        string GetPrefix();
        [SpecialName]
        ArrayList GetItems();
    }

    /// <summary>
    /// Resolve takes the same name string as Bind. IBinderAlt and IResolverAlt repeat this shape
    /// and differ only in returning IControlHost or IDocumentLoader.
    /// </summary>
    public interface IBinder
    {
        void Bind(string name, Type type);
        IHierarchyNode Resolve(string name);
    }

    public interface IBinderAlt
    {
        void Bind(string name, Type type);
        IControlHost Resolve(string name);
    }

    public interface IEventSource
    {
        [SpecialName]
        void AddValidated(ChangeHandler handler);
        [SpecialName]
        void RemoveValidated(ChangeHandler handler);
        [SpecialName]
        void AddChanged(ChangeHandler handler);
        [SpecialName]
        void RemoveChanged(ChangeHandler handler);
        [SpecialName]
        void AddLoaded(EventHandler handler);
        [SpecialName]
        void RemoveLoaded(EventHandler handler);
        [SpecialName]
        void AddClosed(EventHandler handler);
        [SpecialName]
        void RemoveClosed(EventHandler handler);
        void SelectIndex(int index);
        void ScrollTo(int index);
        bool Validate();
        bool Confirm();
        bool ShowFor(Form form);
        void Close();
    }

    public interface IResultProvider
    {
        [SpecialName]
        DialogResult GetResult();
    }

    public enum ToggleState
    {
        Off = 0,
        On = 1,
    }

    /// <summary>
    /// Every owner parameter defaults to null. C# takes an optional parameter's default from the
    /// declared type at the call site, so a call through this interface passes null whatever
    /// default an implementing class declares.
    /// </summary>
    [ComVisible(true)]
    public interface IVersionChecker
    {
        void CheckVersion(Version version, IWin32Window owner = null);
        void Show(IWin32Window owner = null);
        bool CanClose();
        void Hide(IWin32Window owner = null);
        void Activate(IWin32Window owner = null);
        bool Contains(Guid id);
        void Focus(IWin32Window owner = null);
    }

    public interface IContextApplier
    {
        void Apply(IComNode node);
    }

    public interface IResolver
    {
        void Bind(string name, Type type);
        void Reset();
        void Attach(DocumentInfo info);
        DocumentInfo Find(string name);
        IComNode Lookup(string name);
        IComNode Make(string name, object source);
    }

    public interface IHierarchyNode
    {
        [SpecialName]
        string GetName();
        [SpecialName]
        string GetTitle();
        [SpecialName]
        void SetName(string value);
        [SpecialName]
        string GetCaption();
        [SpecialName]
        ToggleState GetMode();
        [SpecialName]
        void SetMode(ToggleState value);
        bool IsEnabled();
        /// <summary>
        /// Attach takes an existing record accessor, while Create produces one from a name and a
        /// source object, the same argument pair that IResolver.Make takes.
        /// </summary>
        void Attach(IRecordAccessor record);
        IRecordAccessor Create(string name, object source);
        ICollection GetChildren();
        bool HasErrors();
        ICollection GetErrors();
        void Merge(IHierarchyNode node);
        void Write(object target, bool overwrite = true);
        XmlElement ToXml(XmlDocument document);
    }

    public interface IControlHost
    {
        [SpecialName]
        Control GetControl();
        [SpecialName]
        void SetControl(Control value);
        [SpecialName]
        DockStyle GetDock();
        [SpecialName]
        void SetDock(DockStyle value);
        /// <summary>
        /// Bind is overloaded. An argument statically typed as IHierarchyNode picks the first
        /// overload, and a node held in an object variable goes to the second.
        /// </summary>
        void Bind(IHierarchyNode node);
        void Bind(object source);
    }

    public interface IResolverAlt
    {
        void Bind(string name, Type type);
        IDocumentLoader Resolve(string name);
    }

    public interface IDocumentLoader
    {
        void Attach(IComNode node, IEventSource source);
        void Detach();
        void Load(string path);
        void Open(string path, bool readOnly);
    }

    /// <summary>
    /// This is the handler type for the Validated and Changed add/remove methods of IEventSource,
    /// with ProgressEventArgs as its event data.
    /// </summary>
    public delegate void ChangeHandler(object sender, ProgressEventArgs e);
}
