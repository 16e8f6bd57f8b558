/*
 * Item id and its group id, plus a claim id that may be null.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ItemListIds
    {
        public Guid ItemId { get; set; }

        public Guid GroupId { get; set; }

        public Guid? ClaimId { get; set; }
    }
}
