/*
 * Row model for the control-person grid, carried in SubsidiaryContent's controlPersons list; apart
 * from the two integer fields and IsPhysical, every field is text.
 */
namespace GARTARO.Subsidiary.Forms.Models
{
    class GridControlPerson
    {
        public int RowNumber { get; set; }
        public int ControlPersonId { get; set; }
        public string Name { get; set; }
        public string ControlType { get; set; }
        public string ControlPeriod { get; set; }
        public string Violations { get; set; }
        public bool IsPhysical { get; set; }
        public string StartPeriod { get; set; }
    }
}
