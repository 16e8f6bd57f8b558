/*
 * Group id with an optional parent group id and an optional manproc id.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ItemGroupIds
    {
        public Guid GroupId { get; set; }

        public Guid? ParentGroupId { get; set; }

        public Guid? ManprocId { get; set; }
    }
}
