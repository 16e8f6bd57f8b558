/*
 * Row model for the violation grid; even the row number is text here, unlike the other grids.
 */
namespace GARTARO.Subsidiary.Forms.Models
{
    internal class GridViolation
    {
        public string RowNumber { get; set; }
        public int ViolationId { get; set; }
        public string Name { get; set; } 
        public string Period { get; set; }
        public string Description { get; set; }
        public string DamageSum { get;  set; }
    }
}
