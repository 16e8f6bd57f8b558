/*
 * Sort direction: ascending, descending or unsorted, numbered 1 to 3.
 */
namespace DebtorProcedures
{
    public enum SortOrder
    {
        Ascending = 1,
        Descending = 2,
        Unsorted = 3,
    }
}
