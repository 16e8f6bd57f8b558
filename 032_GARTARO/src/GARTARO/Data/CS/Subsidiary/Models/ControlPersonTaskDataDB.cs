/*
 * Carries a nullable task id, an InnOgrnHash string and an optional load date.
 */
namespace GARTARO.Data.CS.Subsidiary.Models
{
    using System;

    public class ControlPersonTaskDataDB
    {
        public uint? TaskId { get; set; }

        public string InnOgrnHash { get; set; }

        public DateTime? LoadDate { get; set; }
    }
}
