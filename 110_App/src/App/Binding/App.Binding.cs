/*
 * Declares small interfaces and one enum, none of which has a body. Several interfaces model
 * properties as overloaded method pairs: a parameterless getter and a one-argument void setter
 * with the same name, so callers read with City() and write with City("x"). The types refer to
 * each other, for example IWorkspace hands out an IDateRecord and IPersonQuery.Find takes an
 * IValueBox. Other types come from the imported namespaces.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using App.Adapters2;
using App.Formats;
using App.Forms3;
using App.Controls;

namespace App.Binding
{
    public interface IPersonLink
    {
        IOwnerRecord Owner();
    }

    /// <summary>
    /// Numbering starts at 1, so default(Status2) and an unassigned field hold 0, which matches no
    /// member; a cast integer can be checked with Enum.IsDefined before it is trusted.
    /// </summary>
    public enum Status2
    {
        Active = 1,
        ActiveAlt = 2,
        Inactive = 3
    }

    public interface IAddressBook
    {
        string Street();
        void Street(string value);
        string City();
        void City(string value);
        string Postcode();
        void Postcode(string value);
    }

    public interface IValueBox
    {
        object Value();
        void Value(object value);
    }

    public interface INameInfo
    {
        string Name();
        bool IsSet();
    }

    public interface IPersonQuery
    {
        IEnumerable<IReportable2> Search(IGroupedItems items, RecordKind kind);
        IReportable2 Find(IValueBox value);
    }

    public interface IProfileSource
    {
        [SpecialName]
        IPersonRecord Profile();
    }

    /// <summary>
    /// Record has only a getter, while Sheet, Title and Caption each pair a getter with a setter.
    /// </summary>
    public interface IRecordView
    {
        IReportable2 Record();
        IDetailsProvider Sheet();
        void Sheet(IDetailsProvider provider);
        string Title();
        void Title(string value);
        string Caption();
        void Caption(string value);
        void Refresh();
    }

    public interface IKeyValue
    {
        string Key();
        void Key(string value);
    }

    public interface IItemList
    {
        System.Collections.IList ReadLastSequence();
        IJobState Lookup(IRecipientKey key);
    }

    public interface IDateRecord
    {
        DateTime Date();
        void Date(DateTime value);
        string Title();
        void Title(string value);
        string Note();
        void Note(string value);
        string Tag();
        void Tag(string value);
    }

    public interface IWorkspace
    {
        IDateRecord Current();
        ITimestamps Settings();
    }

    public interface IAliasSource
    {
        IRecipientContact Alias();
    }

    public interface INamePair
    {
        string First();
        string Second();
    }

    public interface IPairWriter
    {
        void Write(string key, string value);
    }

    public interface IFlagHolder
    {
        bool Enabled();
        void Enabled(bool value);
    }

    public interface ITitleHolder
    {
        string Title();
        void Title(string value);
    }
}
