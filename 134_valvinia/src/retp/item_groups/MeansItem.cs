namespace valvinia.retp.item_groups
{
    /// <summary>
    /// ДС, ОМА
    /// </summary>
    public class MeansItem : PersonalPropertySale
    {
    }
}
