/*
 * Runs one ProcessingStep as a node. It drains the step's secondary entries one at a time after
 * letting the optional validator collect rows, and dispatches each entry. Dispatch throws the
 * shared RecoveryException when the step is enabled and the primary source already holds a match,
 * resetting any open session. Otherwise it opens a session from the primary source on first use
 * and passes the entry to the subclass's Process. After the loop Run calls Reset, runs the session
 * and keeps its children, appended after any validator rows, as the results GetChildren returns.
 */
using System.Collections;
using App.Core2;
using App.Import2;
using App.Processing;
using PersonalPropertyReports;

namespace App.Formats2;

public abstract class ProcessingRunner : INode
{
    protected ProcessingStep step;
    protected IEnumerable results;

    public ProcessingRunner(ProcessingStep step)
    {
        this.step = step;
    }

    public INode Copy()
    {
        return null;
    }

    public void Run()
    {
        // Entries are removed front first from the list GetEntries returned as they are
        // dispatched.
        IList list = step.SecondarySource.GetEntries();
        ArrayList arrayList = null;
        if (step.Validator != null)
        {
            foreach (ITypeProvider item in list)
            {
                // Through the ref the validator can create or extend arrayList; if it stays null,
                // results become the session's children alone.
                step.Validator.Select(item, ref arrayList);
            }
        }

        INode session = null;
        while (list.Count > 0)
        {
            ITypeProvider next = (ITypeProvider)list[0];
            list.RemoveAt(0);
            Dispatch(next, ref session);
        }

        // Reset runs before the session does, and results keep their previous value when no
        // session was opened.
        Reset();
        if (session != null)
        {
            session.Run();
            IEnumerable enumerable = session.GetChildren();
            if (arrayList == null)
            {
                results = enumerable;
            }
            else
            {
                if (enumerable != null)
                {
                    foreach (object obj in enumerable)
                    {
                        arrayList.Add(obj);
                    }
                }

                results = arrayList;
            }
        }
    }

    public IEnumerable GetChildren()
    {
        return results;
    }

    public abstract void Reset();

    protected abstract void Process(ITypeProvider item, ref INode session);

    /// <summary>
    /// Rebuilds the provider's processed list in place: each entry is recreated by the catalog's
    /// record factory with the provider and the entry's display and help text, then the old entries
    /// are cleared and the new ones added in the same order. A null provider is ignored, and the
    /// catalog must implement IRecordFactory or the cast throws.
    /// </summary>
    public static void ReplaceItems(IListProvider provider, IRegistryCatalog catalog)
    {
        if (provider != null)
        {
            IList list = new ArrayList();
            foreach (IDisplayTextProvider field in provider.GetProcessedCount())
            {
                list.Add(((IRecordFactory)catalog).Create(provider as ITypeProvider, field.DisplayText(), field.HelpText()));
            }

            provider.GetProcessedCount().Clear();
            foreach (IDisplayTextProvider obj in list)
            {
                provider.GetProcessedCount().Add(obj);
            }
        }
    }

    /// <summary>
    /// One instance is reused for every conflict; its primary and secondary are overwritten before
    /// each throw.
    /// </summary>
    protected RecoveryException recovery = new RecoveryException();

    protected void Dispatch(ITypeProvider item, ref INode session)
    {
        ITypeProvider existing = (!step.Enabled) ? null : step.Find(item);
        if (existing != null)
        {
            recovery.SetPrimary(item);
            recovery.SetSecondary(existing);
            if (session != null)
            {
                session.Reset();
            }

            throw recovery;
        }
        else
        {
            if (session == null)
            {
                session = ((IItemProvider)step.PrimarySource).CreateSession();
            }

            Process(item, ref session);
        }
    }
}
