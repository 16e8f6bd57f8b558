/*
 * Formats a message from a string-table pattern with the id and the word form the plural rules
 * choose for that id.
 */
using App.Core2;
using App.CreditorDemands;
using App.Resources;

namespace App.Formats2;

public class IndexMessage : INamedValue
{
    public IndexMessage(long id)
    {
        this.id = id;
    }

    private long id;

    public string GetName()
    {
        return string.Format(StringTable.IndexMessageFormat(), id, PluralForm.QuaternaryForms().Pluralize((int)id));
    }
}
