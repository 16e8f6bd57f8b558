/*
 * Describes one violation by id and type id, with optional start and finish dates, an optional
 * damage sum, a description and a line number.
 */
using System;

namespace GARTARO.Subsidiary.Data
{
    public class Violation
    {
        public int Id { get; set; }
        public int TypeId { get; set; }
        public DateTime? StartDate { get; set; }
        public DateTime? FinishDate { get; set; }
        public decimal? DamageSum { get; set; }
        public string Description { get; set; }
        public int NumberLine { get; set; }
    }
}
