/*
 * Pairs a key record with a left record and a right-hand record, and marks the pair Changed or
 * Unchanged by comparing key and left column by column. The static save methods open one session
 * on a document and handle items in the Merge and Create states. Merge items are mapped onto their
 * key through a mapper. Create items produce a new document or credit note filled from the
 * right-hand record. The session is run once at the end. Column sets come from ColumnSets, chosen
 * by whether the record's type implements IFieldItem.
 */
using AddressSheets;
using App.Access;
using App.Adapters2;
using App.Binding;
using App.Core2;
using App.Formats2;
using App.Forms3;
using App.Import2;
using App.Lists;
using App.Resources;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace App.Formats
{
    public class RecordBinder : StatefulRuleSet
    {
        /// <summary>
        /// Default IRecordMapper used when no mapper is passed to the save methods; Map forwards to
        /// BindRow.
        /// </summary>
        public class SharedFactory : IRecordMapper
        {
            private static IRecordMapper shared;

            public App.Import2.ITypeProvider Map(INode session, App.Import2.ITypeProvider target, App.Import2.ITypeProvider source)
            {
                return RecordBinder.BindRow(session, (IReportable2)target, (IReportable2)source);
            }

            [global::System.Runtime.CompilerServices.SpecialName]
            public static IRecordMapper GetShared()
            {
                // Created on the first call, and the same instance is returned afterwards.
                if (shared == null)
                {
                    shared = new SharedFactory();
                }
                return shared;
            }
        }

        /// <summary>
        /// The right-hand record is a fresh blank made by CreateRow from the key's runtime type.
        /// </summary>
        public RecordBinder(IReportable2 key, IReportable2 left)
            : this(key, left, CreateRow(key.GetType()))
        {
        }

        /// <summary>
        /// Calls ResolveRightState through the StatefulRuleSet type and discards the result, then
        /// sets State from this class's key-versus-left comparison.
        /// </summary>
        public RecordBinder(IReportable2 key, IReportable2 left, IReportable2 right)
            : base(key, left, right, ColumnSets.SelectColumns(key))
        {
            ((StatefulRuleSet)this).ResolveRightState();
            State = this.ResolveRightState();
        }

        /// <summary>
        /// Same steps as above, but with an explicit column list instead of the key's column set,
        /// and a blank right-hand record from CreateRow.
        /// </summary>
        public RecordBinder(IReportable2 key, IReportable2 left, IControlHost[] columns)
            : base(key, left, CreateRow(key.GetType()), columns)
        {
            ((StatefulRuleSet)this).ResolveRightState();
            State = this.ResolveRightState();
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public IReportable2 SetRightState()
        {
            // Returns the key object, which the save path uses as the merge target and whose type
            // decides what Create builds.
            return (IReportable2)KeyObject;
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public IReportable2 SetLeftState()
        {
            // Returns the left object: the merge source, and what ImportPage's export writes out.
            return (IReportable2)LeftObject;
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public void SetSecondary(IReportable2 value)
        {
            LeftObject = value;
        }

        /// <summary>
        /// Renames the right-hand record in place, replacing every occurrence of one StringTable
        /// string with another in its Name3 value, then returns it. Each call repeats the
        /// replacement on the already changed name.
        /// </summary>
        [global::System.Runtime.CompilerServices.SpecialName]
        public IReportable2 ResolveLeftState()
        {
            ((INameHolder)RightObject).Name4(((IReportable2)RightObject).Name3().Replace(StringTable.Eyq(), StringTable.EyR()));
            return (IReportable2)RightObject;
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public void SetTarget(IReportable2 value)
        {
            RightObject = value;
        }

        /// <summary>
        /// Keys are shown in the trimmed party form from PartyDispatcher.
        /// </summary>
        public override string FormatKey(object key)
        {
            return PartyDispatcher.FormatPartyTrimmed((IReportable2)key);
        }

        /// <summary>
        /// Returns Changed as soon as any column of key and left differs, and Unchanged otherwise;
        /// it never returns Merge or Create.
        /// </summary>
        public ItemKind ResolveRightState()
        {
            if (!AreEqual(SetRightState(), SetLeftState()))
            {
                return ItemKind.Changed;
            }
            return ItemKind.Unchanged;
        }

        /// <summary>
        /// Uses only the first record's column set and compares the read strings ordinally,
        /// stopping at the first mismatch. A column reading "A" on one record and "a" on the other
        /// makes the pair unequal; an empty column set counts as equal.
        /// </summary>
        public static bool AreEqual(IReportable2 first, IReportable2 second)
        {
            IControlHost[] array = ColumnSets.SelectColumns(first);
            foreach (IControlHost column in array)
            {
                string text = column.ReadValue(first);
                string text2 = column.ReadValue(second);
                if (text != text2)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Blank right-hand record: RecordBase for IFieldItem types, Order for every other type.
        /// </summary>
        public static IReportable2 CreateRow(Type type)
        {
            if (!typeof(IFieldItem).IsAssignableFrom(type))
            {
                return new Order();
            }
            return new RecordBase();
        }

        /// <summary>
        /// Attaches the target to the session, then copies party details from source onto target,
        /// and returns the same target object.
        /// </summary>
        public static IReportable2 BindRow(INode session, IReportable2 target, IReportable2 source)
        {
            ((IItemVisitor)target).Accept(session);
            PartyDispatcher.CopyPartyDetails(source, target);
            return target;
        }

        /// <summary>
        /// Calls ResolveLeftState through the StatefulRuleSet type on each item before saving.
        /// </summary>
        public static void CommitAll(IEnumerable<RecordBinder> items)
        {
            foreach (RecordBinder item in items)
            {
                ((StatefulRuleSet)item).ResolveLeftState();
            }
        }

        public static void SaveItems(IDocument document, IEnumerable<RecordBinder> items)
        {
            SaveItemsInto(document, items, null, null);
        }

        public static void SaveItemsWith(IDocument document, IEnumerable<RecordBinder> items, IRecordMapper mapper)
        {
            SaveItemsInto(document, items, mapper, null);
        }

        /// <summary>
        /// Commits the typed items first; the cast to IEnumerable then selects the untyped overload
        /// below instead of calling this method again. The untyped overloads skip the commit step.
        /// </summary>
        public static void SaveItemsInto(IDocument document, IEnumerable<RecordBinder> items, IRecordMapper mapper, IList results)
        {
            CommitAll(items);
            SaveItemsInto(document, (IEnumerable)items, mapper, results);
        }

        public static void SaveItems(IDocument document, IEnumerable items)
        {
            SaveItemsInto(document, items, null, null);
        }

        public static void SaveItemsWith(IDocument document, IEnumerable items, IRecordMapper mapper)
        {
            SaveItemsInto(document, items, mapper, null);
        }

        /// <summary>
        /// Every object is created in one session from the document, and session.Run is called once
        /// after the loop, even when items is empty. Only Merge and Create items produce an object;
        /// when results is given, it receives each produced object in item order.
        /// </summary>
        public static void SaveItemsInto(IDocument document, IEnumerable items, IRecordMapper mapper, IList results)
        {
            INode session = ((IItemProvider)document).CreateSession();
            foreach (RecordBinder item in items)
            {
                object obj = null;
                switch (item.State)
                {
                    case ItemKind.Merge:
                        // Maps the left record onto the key record, using the given mapper or the
                        // shared default.
                        obj = (mapper ?? SharedFactory.GetShared()).Map(session, item.SetRightState(), item.SetLeftState());
                        break;
                    case ItemKind.Create:
                        // The key's type decides the kind. An IFieldItem key gets a new document
                        // filled with legal-person data from the renamed right-hand record; any
                        // other key gets a new credit note filled with natural-person data. Each
                        // new object is attached to the session before the copy.
                        if (typeof(IFieldItem).IsAssignableFrom(item.SetRightState().GetErrorCount()))
                        {
                            obj = document.CreateDocument(session);
                            ((IItemVisitor)obj).Accept(session);
                            LegalPersonSerializer.CopyLegalPerson((IFieldItem)item.ResolveLeftState(), (IFieldItem)obj);
                            ProcessingRunner.A(obj as IListProvider, (IRegistryCatalog)document);
                        }
                        else
                        {
                            obj = document.CreateCreditNote(session);
                            ((IItemVisitor)obj).Accept(session);
                            NaturalPersonSerializer.CopyNaturalPerson((IListItem)item.ResolveLeftState(), (IListItem)obj);
                            ProcessingRunner.A(obj as IListProvider, (IRegistryCatalog)document);
                        }
                        break;
                }
                if (obj != null && results != null)
                {
                    results.Add(obj);
                }
            }
            session.Run();
        }
    }
}
