namespace GARTARO.Data.CS.Subsidiary
{
    /// <summary>
    /// Перечисление вкладок вторичного производства
    /// </summary>
    public enum SubsidiaryTabs
    {
        ControlPerson,
        Violation,
        Prosecution
    }
}
