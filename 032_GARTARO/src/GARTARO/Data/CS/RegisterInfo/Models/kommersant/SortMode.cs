namespace GARTARO.Data.CS.RegisterInfo.Models.kommersant
{
    /// <summary>
    /// Sort direction of a date column of the kommersant publication search (FilterParamsModel); Default
    /// (an omitted value) sorts nothing. MassiveRegisterBO maps the others to ASC and DESC.
    /// </summary>
    public enum SortMode
    {
        Default,
        Ascending,
        Descending
    }
}
