/*
 * Kinds of datamart export XML, numbered from zero with Registry first.
 */
namespace OBVEVO.DataExchange.DatamartExport
{
  public enum DatamartXmlTypes
  {
    Registry = 0,
    Report = 1,
    KM = 2,
    CurrentClaims = 3,
    ReportPhysical = 4,
    ReportFNS = 5,
  }
}
