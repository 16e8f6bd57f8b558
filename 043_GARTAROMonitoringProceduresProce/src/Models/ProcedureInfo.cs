/*
 * Display form of one procedure row, serialized to JSON for the page. The lower-case property
 * names become the JSON keys. Dates are already formatted strings.
 */
using System;

namespace GARTARO.MonitoringProcedures.ProcedureList.Models
{
    internal class ProcedureInfo
    {
        public Guid manprocId { get; set; }
        public string procedureName { get; set; }
        public string caseNumber { get; set; }
        public string procedureStart { get; set; }
        public string nextSession { get; set; }
        public string region { get; set; }
        public bool isClosed { get; set; }
    }
}
