/*
 * Registry id with its root id and nullable next and previous ids.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class CreditorRegistryIds
    {
        public Guid RegistryId { get; set; }

        public Guid RootId { get; set; }

        public Guid? NextId { get; set; }

        public Guid? PrevId { get; set; }
    }
}
