/*
 * Declares COM-visible interfaces, enums and delegates that describe a document of sheets, ranges,
 * cells, rows, columns, records, and text and chart settings. None of them has a body. The types
 * are linked through return values: an IRangeSource yields IRangeCollection, IFieldSet,
 * ITextSettings and IChartSettings, and those lead on to ICellStyle, IRecord and IContentInfo.
 * Values are exposed as getter and setter method overloads rather than properties. Many members
 * take params object[] or are overloaded by argument type, so the member a call binds to depends
 * on the static types of its arguments.
 */
using System;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using App.Binding;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
namespace Contracts
{
    /// <summary>
    /// Extends IDisposable, so a holder can scope it with a using block. DataType() returns a Type
    /// while Data() returns an untyped object, so callers test or cast Data() themselves.
    /// </summary>
    [ComVisible(true)]
    public interface ISessionInfo : IDisposable
    {
        Type DataType();
        object Data();
    }

    [ComVisible(true)]
    public interface ITableSource
    {
        global::App.Import2.IWorksheetHost Table();
        IContentInfo Row(int index);
    }

    /// <summary>
    /// GetField looks up by name and GetCell by int index. Both return object and need converting,
    /// while Total, Average and Maximum already return double.
    /// </summary>
    [ComVisible(true)]
    public interface IFieldSet
    {
        object GetField(string bstrVariableName);
        double Total();
        object GetCell(int index);
        string Title();
        string Subtitle();
        double Average();
        string Footer();
        double Maximum();
    }

    /// <summary>
    /// Width, Height, Left, Top, LastModified, Container and Caption each pair a getter with a
    /// one-argument setter, while Layout, Style, Style2 and Anchor are read-only.
    /// </summary>
    [ComVisible(true)]
    public interface IChartSettings
    {
        DateTime LastModified();
        void LastModified(DateTime value);
        double Width();
        void Width(double value);
        IRecord Layout();
        double Height();
        void Height(double value);
        ITextSettings Container();
        void Container(ITextSettings container);
        double Left();
        void Left(double value);
        double Top();
        void Top(double value);
        ITableSource Style();
        ITableSource Style2();
        string Caption();
        void Caption(string value);
        bool IsBetween(DateTime from, DateTime to);
        /// <summary>
        /// Evaluate, Compute and Calculate take params object[], so a call with no arguments passes
        /// an empty array, and any mix of values arrives untyped as object.
        /// </summary>
        bool Evaluate(params object[] args);
        void Apply(ICellStyle style, IContentInfo content);
        void Apply2(ICellStyle style, IContentInfo content);
        bool Compute(params object[] args);
        bool IsEmpty2();
        bool Contains(IRecord record);
        bool IsVisible();
        bool IsLocked();
        bool IsFrozen();
        int Index();
        bool Calculate(params object[] args);
        IChartSettings Copy(params object[] args);
        int Depth();
        IPivots Parent();
        int Rank();
        bool IsDirty();
        int Size();
        string Describe(int index);
        string Summary();
        void Refresh(params object[] args);
        void Reset();
        void Clear();
        void Close();
        /// <summary>
        /// Resize(5) binds to this int overload as an exact match, while Resize() and Resize(5, 6)
        /// bind to the params object[] overload.
        /// </summary>
        void Resize(int size);
        bool IsReady();
        void Open();
        string Name();
        void Resize(params object[] args);
        IRecord Anchor();
        bool HasItem(int index);
        void Flush();
        void Sort();
        bool IsSorted();
        void Rebuild();
        object Lookup(string bstrVariableName);
    }

    /// <summary>
    /// Text and Tag pair a getter with a setter. Several members are overloaded with different
    /// return types, so the argument list also decides what comes back.
    /// </summary>
    [ComVisible(true)]
    public interface ITextSettings
    {
        string Text();
        void Text(string bstrValue);
        string Tag();
        void Tag(string bstrValue);
        ITextSettings Header();
        ITextSettings Footer();
        /// <summary>
        /// This overload returns string, while the Format that takes a leading string returns bool.
        /// Format("x") binds to the bool overload, because string to string is a better conversion
        /// than string to object. Format() with no arguments binds here.
        /// </summary>
        string Format(params object[] args);
        string Alignment();
        int Indent();
        bool IsBold();
        bool Merge(ITextSettings other);
        bool Apply(params object[] args);
        string Apply2(params object[] args);
        bool Enable3(bool value);
        ITextSettings Clone();
        string FontName();
        string Prefix();
        bool Compare(ITextSettings other);
        bool Truncate(string text, int length);
        bool Format(string format, params object[] args);
        /// <summary>
        /// The three-argument and four-argument Set differ only by the trailing ReplaySelect flag,
        /// which has no default, so callers pick the overload by passing or omitting it.
        /// </summary>
        bool Set(string VariableName, object Data, bool MoveCaretToDataBeginning);
        bool IsItalic();
        bool Enable(bool value);
        bool Set(string VariableName, object Data, bool MoveCaretToDataBeginning, bool ReplaySelect);
        bool Update(params object[] args);
        bool Enable4(bool value);
        bool Enable2(bool value);
        DateTime Round(DateTime time, bool flag);
        /// <summary>
        /// Unlike Merge(other), which returns bool, this overload returns ITextSettings, so adding
        /// the flag changes the result type.
        /// </summary>
        ITextSettings Merge(ITextSettings other, bool flag);
        ITextSettings Parent();
        int Toggle(bool value);
        void Reset();
        void Clear();
        void Append(string bstrName);
        void Flush();
        string Pad(string text);
        void Insert(string bstrValue);
        void Apply3(params object[] args);
        void Close();
        void Open();
        void Rebuild();
        bool Lock(bool value);
        bool IsLocked();
        void Validate();
        object Label(string bstrVariableName);
        object Stamp(DateTime Time);
        object Snapshot();
        double Ratio();

    }

    /// <summary>
    /// Extends IDisposable, so the object that hands out Cells, Worksheets, Ranges and the other
    /// sub-objects can be scoped with a using block by its holder.
    /// </summary>
    [ComVisible(true)]
    public interface IRangeSource : IDisposable
    {
        IRangeCollection Cells();
        /// <summary>
        /// Sheet and Sheet2 both look up an IFieldSet by name. Ranges returns a single
        /// ITextSettings, and Range(name) returns one by name.
        /// </summary>
        IFieldSet Sheet(string bstrVariableName);
        bool Visible(bool value);
        bool Find(string text);
        global::App.Import2.IWorksheetHost Workbook();
        IWorksheetView Worksheets();
        INames Names();
        IStyles Styles();
        IBorders Borders();
        IFonts Fonts();
        IPivots Pivots();
        IBatchOperation Charts();
        IRecord Shapes();
        IFieldSet Comments();
        IFieldSet Sheet2(string bstrVariableName);
        IChartSettings Hyperlinks();
        IValidations Validations();
        IFilters Filters();
        IEventSink Groups();
        ITextSettings Ranges();
        ITextSettings Range(string bstrVariableName);
        ITables Tables();
        ICellStyle Columns();
        IRows Rows();
        IAreas Areas();
        ILists Lists();
        IWindows Windows();
        IFieldValues Formats();
        object Value(string bstrVariableName);
        bool Contains(string text);
        DateTime Created();
        DateTime Modified();
        object Owner();
        object Copy(object source);
        object Format(string bstrVariableName);

    }

    [ComVisible(true)]
    public interface ICellStyle
    {
        bool IsBold();
        int Level();
        string Label();
        string Code();
    }
    [ComVisible(true)]
    public interface IValueConverter2
    {
        object Convert(object value);
    }

    [ComVisible(true)]
    public interface ILinkInfo
    {
        string Address();
        string Target();
        string Display();
    }

    /// <summary>
    /// Mode is read as a string but written as a bool, so a value from the getter cannot be passed
    /// straight back to the setter.
    /// </summary>
    [ComVisible(true)]
    public interface IDocumentEvents
    {
        void Register(IRangeSource source);
        string Mode();
        void Mode(bool value);
    }

    /// <summary>
    /// Implicit values run from 0 to 6, so Empty is both the first member and the value of an unset
    /// field.
    /// </summary>
    [ComVisible(true)]
    public enum ContentKind
    {
        Empty,
        EmptyAlt,
        Text,
        TextAlt,
        Number,
        NumberAlt,
        Formula
    }

    [ComVisible(true)]
    public delegate void ValueChangedHandler(object sender, ItemEventArgs e);
    /// <summary>
    /// Left and LeftAlt are set explicitly to 0 and 1 and Center is 2. IPageInfo.Orientation
    /// returns this enum.
    /// </summary>
    [ComVisible(true)]
    public enum Alignment
    {
        Left = 0,
        LeftAlt = 1,
        Center = 2
    }

    [ComVisible(true)]
    public interface IDocumentPart
    {
        string Title();
        string Title2();
        string Author();
        string Author2();
        string Subject();
        string Subject2();
    }

    [ComVisible(true)]
    public interface IMetadata
    {
        string Version();
        string Version2();
        string Revision();
    }

    [ComVisible(true)]
    public interface IWorksheetView
    {
        global::App.Import2.IWorksheetHost Sheet3();
        /// <summary>
        /// The two Zoom overloads share no parameter types, so the argument types alone pick
        /// between a date range and an ICellStyle.
        /// </summary>
        void Zoom(DateTime from, DateTime to);
        void Zoom(ICellStyle style);
        void Caption(string text);
        void Scroll(string from, string to, int count, bool flag);
        double Width();
        double Width2();
        double Duration(DateTime from, DateTime to);
        bool Within(DateTime from, DateTime to, string text);
        void Freeze();
        /// <summary>
        /// Set(3, "a") binds to this int overload as an exact match. Set("k", "a"), or a long
        /// index, which has no implicit conversion to int, boxes to object and binds to the object
        /// overload.
        /// </summary>
        void Set(int index, string value);
        void Set(object key, string value);
        bool IsVisible();
        bool Contains(int index);
        bool Select(int index, ITextSettings settings);
        string Name();
        string Column(int index);
        double Offset(string text);
        double Offset2(string text);
        double Scale(string text);
        double Scale2(string text);
        double Top();
        double Left();
        double Bottom();
        double Right();
        double Margin();
        bool IsFull();
        bool IsPrinted();
        double Ratio(string text);
        bool Matches(int index, string text);
        IContentInfo Parent();
        void Move(int index);
        bool IsLocked();
        object Context();
    }

    /// <summary>
    /// Run(someDate) binds to the DateTime overload and returns object. Run(someDate, x) binds to
    /// the two-parameter void overload, since a normal form beats a params expansion. Any other
    /// argument list, including none, falls back to the params form.
    /// </summary>
    [ComVisible(true)]
    public interface IBatchOperation
    {
        void Run(params object[] args);
        object Run(DateTime time);
        void Run(DateTime time, object value);
    }

    [ComVisible(true)]
    public interface IRecord
    {
        string Key();
        void Key(string value);
        DateTime Stamp();
        void Stamp(DateTime value);
        IChartSettings Owner();
        string Label();
        string Code();
        bool IsActive();
        IRecord Clone();
        double Weight(string name);
        /// <summary>
        /// A call with an argument typed IRecord binds to this overload, while an argument typed
        /// object goes to object.Equals instead.
        /// </summary>
        bool Equals(IRecord other);
        /// <summary>
        /// Set(name, someDate) binds to this bool-returning overload as an exact match. Any other
        /// value boxes to object and uses the void Set, so only the DateTime form returns a result.
        /// </summary>
        bool Set(string name, DateTime value);
        object Get(string name);
        void Set(string name, object value);
        bool IsNew();
        bool IsDeleted();
    }
    [ComVisible(true)]
    public interface IFieldValues
    {
        bool HasValue();
        object Raw();
        string Text();
        string Display();
        object Get(string _VariableName_);
        object Get(int index);
    }
    [ComVisible(true)]
    public interface IEventSink
    {
        void Handle(string topic, object payload);
        string Topic();
        void Topic(string value);
        object Payload();
    }
    [ComVisible(true)]
    public interface IContentInfo
    {
        string Kind();
        string Location();
        bool IsEmpty3();
    }
    /// <summary>
    /// Range is overloaded by int index and by string name, so a numeric string such as "1" still
    /// binds to the name overload.
    /// </summary>
    [ComVisible(true)]
    public interface IRangeCollection
    {
        int Count();
        ICellStyle Range(int index);
        ICellStyle Range(string Name);

    }
    [ComVisible(true)]
    public interface IColumnInfo
    {
        string Address();
        string Display();
        string Target();
        string Letter();
        double Width();
        object Format(string BSTRVariableName);
        object Format(int index);
    }
    /// <summary>
    /// ICloneable.Clone returns object, so a copy has to be cast back to IRowInfo.
    /// </summary>
    [ComVisible(true)]
    public interface IRowInfo : ICloneable
    {
        string Key();
        string Label();
        double Height();
        double Weight();
        ContentKind Kind();
        string Code();
        string Tag();
    }

    /// <summary>
    /// This is a delegate type, not an interface, and it takes plain EventArgs.
    /// </summary>
    [ComVisible(true)]
    public delegate void IChangeHandler(object sender, EventArgs e);

    /// <summary>
    /// First is set to 1 and the later members follow as 2 through 5, so 0, the default value,
    /// names no member.
    /// </summary>
    [ComVisible(true)]
    public enum RowKind
    {
        First = 1,
        FirstAlt,
        Second,
        SecondAlt,
        Third
    }
    [ComVisible(true)]
    public interface IHeaderInfo
    {
        string Key();
        string Label();
        string Code();
        IDocumentPart Body();
    }
    [ComVisible(true)]
    public interface IPageInfo
    {
        Alignment Orientation();
        string Header();
        IHeaderInfo Margins();
        string Footer();
    }

    [ComVisible(true)]
    public delegate void RecordEventHandler(object sender, RecordEventArgs e);
    /// <summary>
    /// Source pairs a getter with a setter. GetCursor, CurrentRow and FindFirstRow take no
    /// arguments, so any state behind them is held in the implementing object.
    /// </summary>
    [ComVisible(true)]
    public interface ImportStrategy
    {
        global::App.Access.IImportSource Source();
        void Source(global::App.Access.IImportSource source);
        global::App.Access.IViewContext GetCursor();
        bool IsActive();
        global::App.Access.IImportRow CurrentRow();
        global::App.Access.IImportRow FindFirstRow();
    }
}
