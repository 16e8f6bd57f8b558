/*
 * Declares adapter contracts only. IEntityFactory and IDocument extend the same four interfaces
 * and turn an INode into typed records. IAddressWriter and EntityHandle extend the same six
 * interfaces and expose their values through paired Get and Set methods rather than properties.
 * App.Import2 and App.Binding each declare an ITypeProvider, and both namespaces are imported, so
 * every use names its namespace to resolve the clash.
 */
using System;
using App.Access;
using App.Binding;
using App.Commit;
using App.Core2;
using App.Forms3;
using App.Formats2;
using App.Import2;

namespace App.Adapters2
{
    public interface IEntityFactory : IItemProvider, IRegistryCatalog, IListProvider, IRecordFactory
    {
        /// <summary>
        /// The income and expense creators both return EntityHandle, so the result type alone does
        /// not tell the two apart.
        /// </summary>
        EntityHandle CreateIncomeRecord(INode node);

        EntityHandle CreateExpenseRecord(INode node);

        IRecordFields CreateTransactionReport(INode node);

        IMetricsRecord CreateScheduleItem(INode node);

        ChangeEventArgs CreateTransactionList(INode node);

        ITextRecord CreateCategory(INode node);
    }

    public interface IAddressWriter : IDataContext, App.Import2.ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        int GetCount();

        void SetCount(int count);

        string GetNotes();

        void SetNotes(string notes);
    }

    public interface IDocument : IItemProvider, IRegistryCatalog, IListProvider, IRecordFactory
    {
        ICreditNote CreateCreditNote(INode node);

        IFieldItem CreateDocument(INode node);

        bool IsAvailable { get; set; }
    }

    public interface EntityHandle : IDataContext, App.Import2.ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        string GetPayee();

        void SetPayee(string payee);

        string GetReference();

        void SetReference(string reference);

        string GetMemo();

        void SetMemo(string memo);

        double GetAmount();

        void SetAmount(double amount);

        DateTime GetDate();

        void SetDate(DateTime date);

        DateTime GetDueDate();

        void SetDueDate(DateTime dueDate);

        string GetReceipt();

        void SetReceipt(string receipt);

        string GetCode();

        void ReplaceCode(string code);

        string GetNotes();

        void SetNotes(string notes);

        /// <summary>
        /// The owner can be reached two ways: typed as SettingsStore through GetOwnerItem and
        /// AssignOwnerItem, and untyped through GetOwner and AssignOwnerKey.
        /// </summary>
        SettingsStore GetOwnerItem();

        void AssignOwnerItem(SettingsStore ownerItem);

        object GetOwner();

        void AssignOwnerKey(object ownerKey);
    }

    public interface IContactBase : IReportable, IPayloadSource, IPersonLink, App.Binding.ITypeProvider
    {
        Status2 Finish();

        void SlotKind(Status2 value);

        IDetailItem PrimarySlotValue { get; }
    }
}
