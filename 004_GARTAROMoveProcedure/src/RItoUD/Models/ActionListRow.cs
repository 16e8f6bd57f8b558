/*
 * Row shape for one action list entry, with each property tagged by MapToField with the column it
 * pairs with.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ActionListRow
    {
        [MapToField("action_id")]
        public Guid ActionId { get; set; }

        [MapToField("procedure_id")]
        public Guid ProcedureId { get; set; }

        [MapToField("name")]
        public string Name { get; set; }

        [MapToField("description")]
        public string Description { get; set; }

        [MapToField("priority")]
        public int Priority { get; set; }

        /// <summary>
        /// Deadline is a short, while Priority, SkipDays and SkipMonths are int, so a value read
        /// into it must fit in 16 bits.
        /// </summary>
        [MapToField("deadline")]
        public short Deadline { get; set; }

        [MapToField("recommendations")]
        public string Recommendations { get; set; }

        [MapToField("custom")]
        public bool Custom { get; set; }

        /// <summary>
        /// ManprocId is a non-nullable Guid, so it has no way to hold a missing value.
        /// </summary>
        [MapToField("manproc_id")]
        public Guid ManprocId { get; set; }

        [MapToField("deadline_desc")]
        public string DeadlineDesc { get; set; }

        [MapToField("skip_days")]
        public int SkipDays { get; set; }

        [MapToField("skip_months")]
        public int SkipMonths { get; set; }

        /// <summary>
        /// FromDate is held as a string, not a DateTime.
        /// </summary>
        [MapToField("from_date")]
        public string FromDate { get; set; }

        [MapToField("preposition_of_time")]
        public string PrepositionOfTime { get; set; }

        [MapToField("work_days")]
        public bool WorkDays { get; set; }
    }
}
