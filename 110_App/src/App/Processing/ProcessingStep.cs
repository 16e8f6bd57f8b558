/*
 * Pairs a primary and a secondary catalog for one processing pass, with an optional validator and
 * an Enabled flag that ProcessingRunner.Dispatch reads. Entries are read from the secondary
 * source, while lookups, record creation and context go to the primary source. The primary must
 * therefore also implement IItemProvider and IRecordFactory for those casts to succeed. It also
 * owns the processed and codes lists, which callers fill and read through their getters.
 */
using System.Collections;
using App.Core2;
using App.CreditorDemands;
using App.Formats2;
using App.Import2;

namespace App.Processing;

public abstract class ProcessingStep : IRegistryCatalog, IItemProvider, IListProvider, IRecordFactory
{
    public IRegistryCatalog SecondarySource;
    public IRegistryCatalog PrimarySource;
    public ISelectionHandler Validator;
    /// <summary>
    /// When false, Dispatch skips the duplicate lookup and hands every entry to Process.
    /// </summary>
    public bool Enabled = true;

    private IList processed = new ArrayList();
    private IList codes = new ArrayList();

    public abstract INode CreateSession();

    public IList GetCodes()
    {
        return codes;
    }

    public ProcessingStep(IRegistryCatalog primary, IRegistryCatalog secondary) : this(primary, secondary, null)
    {
    }

    public ProcessingStep(IRegistryCatalog primary, IRegistryCatalog secondary, ISelectionHandler validator)
    {
        PrimarySource = primary;
        SecondarySource = secondary;
        Validator = validator;
    }

    public IList GetProcessedCount()
    {
        return processed;
    }

    public virtual IDisplayTextProvider Create(ITypeProvider item, string text, string help)
    {
        return ((IRecordFactory)PrimarySource).Create(item, text, help);
    }

    public void Apply(ReportRow row)
    {
    }

    public void Store(ITypeProvider item)
    {
    }

    public IList GetEntries()
    {
        return SecondarySource.GetEntries();
    }

    public ITypeProvider Find(ITypeProvider item)
    {
        return PrimarySource.Find(item);
    }

    public IClock GetContext()
    {
        return ((IItemProvider)PrimarySource).GetContext();
    }
}
