/*
 * Shapes of the JSON that GetViewContent reads from the page. Dates arrive as strings and sort
 * orders as SortOrder names. MapToDataQuery parses both into ProcedureListQuery.
 */
namespace GARTARO.MonitoringProcedures.ProcedureList.Models
{
    internal class ProcedureListQueryVM
    {
        public int limit { get; set; }
        public int offset { get; set; }
        public string procedureNameSearch { get; set; }
        public string caseNumberSearch { get; set; }
        public string procedureStartSearch { get; set; }
        public string nextSessionDateSearch { get; set; }
        public string regionSearch { get; set; }

        public string sortByProcedureStart { get; set; }
        public string sortByNextSessionDate { get; set; }
    }
}
