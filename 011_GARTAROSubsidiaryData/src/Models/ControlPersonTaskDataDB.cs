/*
 * Records an optional task id, an InnOgrnHash string and an optional load date.
 */
using System;

namespace GARTARO.Subsidiary.Data.Models
{
    public class ControlPersonTaskDataDB
    {
        public uint? TaskId { get; set; }
        public string InnOgrnHash { get; set; }
        public DateTime? LoadDate { get; set; }
    }
}
