/*
 * Six view sizes, from Hidden at 0 to Full at 5.
 */
namespace DebtorProcedures
{
    public enum ViewMode
    {
        Hidden = 0,
        Compact = 1,
        Normal = 2,
        Expanded = 3,
        Wide = 4,
        Full = 5,
    }
}
