/*
 * COM-visible host object with a broad mix of members: string and bool getters, bool setters,
 * index-based Set methods that return bool, and variadic Invoke, Execute and Apply calls. It also
 * navigates a tree through Parent, GetChild and GetChildWith. Getter and setter names often
 * differ, so the member that writes a value cannot be told from the one that reads it.
 */
using System;
using System.Runtime.InteropServices;

namespace App.Import2
{
    [ComVisible(true)]
    public interface IWorksheetHost
    {
        string GetName();

        void Name(string value);

        string GetDisplayName();

        void Code(string value);

        bool GetCode();

        void IsVisible(bool value);

        bool GetHint();

        void IsProtected(bool value);

        bool GetPrefix();

        void IsCalculated(bool value);

        bool GetItems();

        void IsLocked(bool value);

        bool Sheet();

        /// <summary>
        /// Sheet is overloaded: the parameterless form and the bool form both return bool.
        /// </summary>
        bool Sheet(bool value);

        /// <summary>
        /// Because Args is params, a call with no arguments passes an empty array.
        /// </summary>
        bool Invoke(params object[] Args);

        bool SetText(string text);

        bool SetObject(IWorksheetHost host);

        bool GetChildren();

        string IsEmpty();

        string ToXml();

        global::Contracts.D GetItem();

        bool IsLocked();

        int Count();

        IWorksheetHost Parent();

        bool IsVisibleRow();

        int Selected(bool value);

        bool Compare(IWorksheetHost other);

        int Handle();

        global::Contracts.ICellStyle Execute(params object[] Args);

        bool SetFlag(int index, bool value);

        bool SetMode(int index, bool value);

        bool SetOption(int index, bool value);

        bool SetState(int index, bool value);

        DateTime SetDate(DateTime value);

        global::Contracts.D Copy(global::Contracts.D item);

        IWorksheetHost GetChild(int index);

        IWorksheetHost GetChildWith(IWorksheetHost host, bool value);

        string Title();

        bool SetEnabled(bool value);

        void Refresh(bool value);

        void Apply(params object[] Args);

        void Reset();

        void SetRead(bool value);

        void Close();
    }
}
