namespace AccountCreation
{
    /// <summary>
    /// Sort order of one column in the procedure list query; the page sends the member names.
    /// </summary>
    public enum SortDirection
    {
        None,
        Ascending,
        Descending
    }
}
