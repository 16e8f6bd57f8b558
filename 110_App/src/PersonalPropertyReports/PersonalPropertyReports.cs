/*
 * Declares contracts for finding, saving, converting and building data, none with a body. The
 * generic ones shape T differently: IFactory and IQueryBuilder require a public parameterless
 * constructor, IEntityStore can write an id back through ref, and IRepository fills omitted flags
 * with defaults. The property store takes the caller's IDbTransaction on its writes, and ISession
 * is disposable and attaches item sets to documents.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Web.Security;
using App.CreditorDemands;
using GARTARO.DBHelpers;
using App.Core2;
using App.Quarters;
using Interop.Mimelio.Subsidiary.Model;
using App.Import2;
using App.Access;
namespace PersonalPropertyReports
{
    public interface IRepository<T>
    {
        /// <summary>
        /// Omitted flags take flag1 false, flag2 true, flag3 false and flag4 false, so Find("x")
        /// behaves as Find("x", false, true, false, false).
        /// </summary>
        T Find(string text, bool flag1 = false, bool flag2 = true, bool flag3 = false, bool flag4 = false);
        T FindById(Guid id, bool flag = false);
    }

    public interface IAccessorSource
    {
        global::App.Formats2.IRegistryCatalog Source();
        void Source(global::App.Formats2.IRegistryCatalog catalog);
        /// <summary>
        /// Source has a getter plus two one-argument overloads, so Source(null) is ambiguous
        /// between the IRegistryCatalog and RecoveryException forms unless null is cast.
        /// </summary>
        void Source(RecoveryException error);
        void Bind(global::App.Core2.INode node, RecoveryException error, global::App.Import2.IRecordMapper mapper);
    }

    public interface IItemSet
    {
        IEnumerable Items();
        IEnumerable Items2();
        IEnumerable Items(int index);
        string Label();
        int Count();
        global::App.CreditorDemands.PluralForm Owner();
        string Format(DateTime date, global::App.Import2.Document2 document, int count);

    }

    /// <summary>
    /// Save, Replace, Delete, DeleteAll and Exists take the caller's IDbTransaction, so several of
    /// them can share one transaction. Load, LoadAll, LoadAccounts, LoadList and CountFor take
    /// none.
    /// </summary>
    public interface IPropertyStore
    {
        Guid Save(Guid ownerId, OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item, IDbTransaction transaction);
        /// <summary>
        /// This Save leads with the item and has an optional flag, while the other Save leads with
        /// an owner Guid and has no flag.
        /// </summary>
        Guid Save(OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item, IDbTransaction transaction, bool flag = false);
        void Replace(Guid ownerId, IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> items, IDbTransaction transaction);
        OBVEVO.Domain.PersonalProperty.PersonalPropertyItem Load(Guid id);
        IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> LoadAll(Guid ownerId);
        IList<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.AccountItem> LoadAccounts(Guid ownerId);
        IList<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> LoadList(Guid ownerId);
        int CountFor(Guid ownerId);
        bool Exists(OBVEVO.Domain.PersonalProperty.PersonalPropertyItem item, IDbTransaction transaction, bool flag = false);
        void Delete(Guid id, IDbTransaction transaction);
        void DeleteAll(Guid ownerId, IDbTransaction transaction);
    }

    /// <summary>
    /// Because it is internal, only code in the same assembly can see or implement it.
    /// </summary>
    internal interface IResolver
    {
        InflectionRule[] Keys();
        InflectionRule[] Keys2();
        InflectionRule[] Entries();
        string Resolve(string word, GrammaticalCase grammaticalCase);
        string Resolve3(string word, GrammaticalCase grammaticalCase);
        string Resolve2(string word, GrammaticalCase grammaticalCase);
    }

    public interface IConverter<T, TArg>
    {
        T Convert(string text);
        string Convert(string text, TArg argument);
    }

    /// <summary>
    /// The new() constraint limits T to types with a public parameterless constructor, and
    /// transaction is null when omitted.
    /// </summary>
    public interface IFactory<T> where T : new()
    {
        T Create(Guid id, IDbTransaction transaction = null);
    }

    /// <summary>
    /// The new() constraint applies to the whole interface, including the two Build overloads that
    /// return string.
    /// </summary>
    public interface IQueryBuilder<T, TArg> where T : new()
    {
        T Build(string text, bool flag);
        T Build(string first, string second, string third, bool flag);
        string Build(string text, TArg argument, bool flag);
        string Build(string first, string second, string third, TArg argument, bool flag);
    }

    public interface IEntityStore<T>
    {
        T Fetch(Guid id, IDbTransaction transaction = null);
        /// <summary>
        /// id is passed by ref, so Store can replace the caller's Guid. Callers must pass an
        /// assignable variable, not a literal or a property.
        /// </summary>
        void Store(T entity, ref Guid id, IDbTransaction transaction = null);
    }

    public interface ILabelProvider
    {
        string LabelFor(int index);
    }

    /// <summary>
    /// Extends IDisposable, so a holder can scope a session with a using block.
    /// </summary>
    public interface ISession : IDisposable
    {
        IEnumerable Items();
        IItemSet ItemAt(int index);
        string SessionId();
        bool IsOpen();
        void Attach(IItemSet item, global::App.Import2.Document2 document);
    }
}
