/*
 * Holds the three forms of a word that go with a count (one, few, many) and picks the right one
 * for an integer. Seven preset instances are built from StringTable when the type is first used
 * and are exposed through read-only static properties. Pluralize on an instance and the static
 * ChooseForm apply the same rule.
 */
using App.Resources;

namespace App.CreditorDemands;

public class PluralForm
{
    /// <summary>
    /// The presets are shared by all callers. Because One, Few and Many have public setters,
    /// assigning one of them on a preset changes the result for every later caller.
    /// </summary>
    private static readonly PluralForm primaryForms = new PluralForm(StringTable.CachedString975(), StringTable.CachedString976(), StringTable.CachedString977());
    private static readonly PluralForm secondaryForms = new PluralForm(StringTable.CachedString978(), StringTable.CachedString979(), StringTable.CachedString980());
    private static readonly PluralForm tertiaryForms = new PluralForm(StringTable.CachedString981(), StringTable.CachedString982(), StringTable.CachedString983());
    private static readonly PluralForm quaternaryForms = new PluralForm(StringTable.CachedString984(), StringTable.CachedString985(), StringTable.CachedString986());
    private static readonly PluralForm quinaryForms = new PluralForm(StringTable.CachedString987(), StringTable.CachedString988(), StringTable.CachedString989());
    private static readonly PluralForm senaryForms = new PluralForm(StringTable.CachedString990(), StringTable.CachedString991(), StringTable.CachedString992());
    private static readonly PluralForm septenaryForms = new PluralForm(StringTable.CachedString993(), StringTable.CachedString994(), StringTable.CachedString995());

    public string One { get; set; }
    public string Few { get; set; }

    public string Many { get; set; }

    public PluralForm(string первЭлемент, string второйЭлемент, string третийЭлемент)
    {
        One = первЭлемент;
        Few = второйЭлемент;
        Many = третийЭлемент;
    }

    public string Pluralize(int значение)
    {
        return ChooseForm(значение, One, Few, Many);
    }

    /// <summary>
    /// A count whose remainder by 100 is 11 to 19 takes the third form. Otherwise a last digit of 1
    /// takes the first form, 2 to 4 the second, and anything else the third. So 1 and 21 give the
    /// first form, 3 and 104 the second, and 12 and 25 the third. Negative counts always get the
    /// third form, because C# remainders keep the sign.
    /// </summary>
    public static string ChooseForm(int значение, string первЭлемент, string второйЭлемент, string третийЭлемент)
    {
        int остаток = значение % 100;
        if (остаток > 10 && остаток < 20)
            return третийЭлемент;
        switch (значение % 10)
        {
            case 1:
                {
                    return первЭлемент;
                }
            case 2:
            case 3:
            case 4:
                {
                    return второйЭлемент;
                }
            default:
                {
                    return третийЭлемент;
                }
        }
    }

    #region Определенные единицы измерения

    public static PluralForm PrimaryForms
    {
        get { return primaryForms; }
    }

    public static PluralForm SecondaryForms
    {
        get { return secondaryForms; }
    }

    public static PluralForm TertiaryForms
    {
        get { return tertiaryForms; }
    }

    public static PluralForm QuaternaryForms
    {
        get { return quaternaryForms; }
    }

    public static PluralForm QuinaryForms
    {
        get { return quinaryForms; }
    }

    public static PluralForm SenaryForms
    {
        get { return senaryForms; }
    }

    public static PluralForm SeptenaryForms
    {
        get { return septenaryForms; }
    }
    #endregion
}
