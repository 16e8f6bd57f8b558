/*
 * Lists six datamart XML kinds, numbered zero (Registry) through five (ReportFNS).
 */
namespace OBVEVO.CaseBook.DatamartExport
{
    public enum DatamartXmlTypes
    {
        Registry,
        Report,
        KM,
        CurrentClaims,
        ReportPhysical,
        ReportFNS
    }
}
