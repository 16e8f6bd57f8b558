/*
 * Base for processor steps that holds the accessor source, a title and an item list, and builds
 * the messages for start and finish reports. CreateNumberMessage gives just the id in angle
 * brackets unless a subclass overrides it. CreatePairMessage combines two counts into an
 * error-style text that includes the pluralized first count.
 */
using System.Collections;
using App.Core2;
using App.CreditorDemands;
using App.Schema;
using PersonalPropertyReports;

namespace App.Processing;

public abstract class ProcessorBase : StepBase
{
    public IAccessorSource Context;
    public string Title = string.Empty;
    public ArrayList items;

    public ProcessorBase(IAccessorSource context)
    {
        items = new ArrayList();
        Context = context;
    }

    protected virtual INamedValue CreateNumberMessage(long id)
    {
        return new NumberMessage(id);
    }

    protected INamedValue CreatePairMessage(int id, int index)
    {
        return new PairMessage(id, index);
    }

    public abstract override void Execute();
    public bool IsEnabled = true;

    private class NumberMessage : INamedValue
    {
        private readonly long _id;

        public NumberMessage(long id)
        {
            _id = id;
        }

        public string GetName()
        {
            return $"<{_id}>";
        }
    }

    private class PairMessage : INamedValue
    {
        private readonly int _id;
        private readonly int _mathIdID;

        public PairMessage(int id, int mathId)
        {
            _id = id;
            _mathIdID = mathId;
        }

        public string GetName()
        {
            // CollectionProcessor passes its resolved and processed counts here, e.g. 5 and 3 give
            // "Id:(5)" and "<3>".
            return $"Ошибка в параметре '{PluralForm.QuaternaryForms().Pluralize(_id)}'; Id:({_id}); <{_mathIdID}>";
        }
    }
}
