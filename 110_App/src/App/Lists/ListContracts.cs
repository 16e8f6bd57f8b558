/*
 * Declares the binding contracts between list and form controls and the IReportable2 records they
 * load and save, along with small code enums. Several members are set-only properties, such as
 * SetReadOnly, so callers can assign them but cannot read them back through these interfaces.
 */
using System;
using System.Windows.Forms;
using App.Adapters2;
using App.Core2;
using App.Forms3;

namespace App.Lists
{
    public delegate void ControlAction(Control control);

    public interface IFormCommands
    {
        void Attach(IComposite composite);
        void Detach(IComposite composite);
        void Load(IReportable2 item);
        bool SetEnabled { get; set; }
        bool SetReadOnly { set; }
    }

    public interface IValueHolder
    {
        Type GetSelectedType { get; set; }
        EventHandler GetSelectionChanged { get; set; }
        bool SetValue { set; }
        void Bind(IReportable2 item);
    }

    public interface IDateSink
    {
        DateTime SetDate { set; }
        /// <summary>
        /// TryValidate reports its outcome through the bool result and can also replace the
        /// caller's message through ref. The caller's variable must be assigned before the call and
        /// may hold a different string afterwards.
        /// </summary>
        bool TryValidate(ref string message);
    }

    public interface INamedItem
    {
        string GetErrorCount { get; }
    }

    public enum StatusCode : int
    {
        Status0 = 0,
        Status1 = 1,
        Status2 = 2,
        Status3 = 3,
        Status4 = 4,
        Status5 = 5,
        Status6 = 6,
    }

    public enum ResultCode : int
    {
        Result0 = 0,
        Result1 = 1,
    }

    public enum PhaseCode : int
    {
        Phase0 = 0,
        Phase1 = 1,
        Phase2 = 2,
    }

    public enum LevelCode : int
    {
        Level0 = 0,
        Level1 = 1,
        Level2 = 2,
    }

    /// <summary>
    /// Internal to this assembly. Load and Save take the same IReportable2 parameter, and Create
    /// returns a new item of that interface type.
    /// </summary>
    internal interface IItemBinder
    {
        void Load(IReportable2 item);
        void Save(IReportable2 item);
        Type ItemType { get; }
        bool SetReadOnly { set; }
        IReportable2 Create();
    }

    public interface IActionTrigger
    {
        void Trigger();
    }

    public interface IActionHandler
    {
        void LoadRecord(IReportable2 item);
        void SaveRecord(IReportable2 item);
        void Handle();
        void Commit();
        bool SetReadOnly { set; }
    }

    public interface IUnitHandler
    {
        void Bind(PrimaryRecord record);
        void Push(PrimaryRecord record);
        void Dispatch(IReportable2 item);
        bool SetReadOnly { set; }
    }

    public interface ICounterSource
    {
        int GetCount { get; set; }
        int Height { get; set; }
        DateTime Timestamp { get; set; }
    }

    /// <summary>
    /// Backed by byte, so an unchecked cast from a larger int keeps only the low byte; for example,
    /// (LocaleTag)256 yields K. EnumTitles gives each member a code and a short title: 0 with К and
    /// 1 with ФК.
    /// </summary>
    public enum LocaleTag : byte
    {
        [EnumTitles("0", "К")]
        K = 0,
        [EnumTitles("1", "ФК")]
        FK = 1,
    }

    public enum ChannelKind : int
    {
        Channel0 = 0,
        Channel1 = 1,
        Channel2 = 2,
    }

    public enum ModeKind : int
    {
        Mode0 = 0,
        Mode1 = 1,
    }

    public enum RegionKind : int
    {
        Region0 = 0,
        Region1 = 1,
        Region2 = 2,
        Region3 = 3,
        Region4 = 4,
        Region5 = 5,
    }
}
