/*
 * Describes a prosecution by id, with the ids of its violations and control persons, dates, result
 * text and an optional claim sum.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.Subsidiary.Data
{
    public class Prosecution
    {
        public int ProsecutionId { get; set; }
        /// <summary>
        /// Both id lists start empty rather than null.
        /// </summary>
        public IList<int> ViolationIds { get; set; } = new List<int>();
        public IList<int> ControlPersonIds { get; set; } = new List<int>();
   
        public DateTime? SendDate { get; set; }
        public DateTime? JudActDate { get; set; }
        public string ProsecutionResult { get; set; }
        public decimal? ClaimSum { get; set; }
    }
}
