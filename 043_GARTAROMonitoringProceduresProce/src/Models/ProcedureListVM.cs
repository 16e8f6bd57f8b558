/*
 * Reply that GetViewContent serializes for the page. It holds one page of rows, the offset the
 * page requested and the total row count.
 */
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.MonitoringProcedures.ProcedureList.Models
{
    internal class ProcedureListVM
    {
        public IEnumerable<ProcedureInfo> procedures { get; set; } = Enumerable.Empty<ProcedureInfo>();
        public int offset { get; set; }
        public int count { get; set; }
    }
}
