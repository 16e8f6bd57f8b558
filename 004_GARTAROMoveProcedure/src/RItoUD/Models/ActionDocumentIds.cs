/*
 * Pairs one action id with one document id, as ActionDocumentDAO reads and returns them.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ActionDocumentIds
    {
        public Guid ActionId { get; set; }

        public Guid DocumentId { get; set; }
    }
}
