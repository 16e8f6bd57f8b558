using App.Core2;
using App.CreditorDemands;
using App.Resources;

namespace App.Formats2;

public class IndexMessage : INamedValue
{
    public IndexMessage(long id)
    {
        ib = id;
    }

    private long ib;

    public string GetName()
    {
        // The cast to int overflows for ids above int.MaxValue.
        return string.Format(StringTable.IndexMessageFormat(), ib, PluralForm.QuaternaryForms().Pluralize((int)ib));
    }
}
