/*
 * Declares a sort direction that can also be left unset through None.
 */
namespace GARTARO.MonitoringProcedures.Seed.Enums
{
  public enum SortOrder
  {
    None,
    Ascending,
    Descending
  }
}
