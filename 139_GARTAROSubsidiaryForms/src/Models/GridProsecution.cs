/*
 * Row model for the prosecution grid, carried in SubsidiaryContent's prosecutions list; the dates
 * and the claim sum are held as text.
 */
using System.Text; using System.Threading.Tasks;

namespace GARTARO.Subsidiary.Forms.Models
{ 
    internal class GridProsecution
    {
        public int RowNumber { get; set; }
        /// <summary>
        /// Unlike the other grid ids, this id is a string.
        /// </summary>
        public string ProsecutionId { get; set; }
        public string Name { get; set; }
        public string Violations { get; set; }
        public string LawsuitSendDate { get; set; }
        public string ProsecutionResult { get; set; }
        public string ClaimSum { get; set; }
        public bool IsOld { get; set; }
        public string JudActDate { get; set; }
        public int ControlPersonCount { get; set; }
    }
}
