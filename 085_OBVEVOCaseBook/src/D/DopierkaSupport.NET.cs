/*
 * Data-only types pairing a demand record with a message object; both properties of the pairing
 * class start as new empty instances, so neither is null until it is set to null.
 */
using EmailAndPropertyEstimates;
using Interop.Elrolor.Model;
using System;


namespace D
{
    class EfrsbDemandWithMessages
    {
        public EfrsbDemandItem EfrsbDemand { get; set; } = new EfrsbDemandItem();
        public EfrsbMessage ElrolorMessages { get; set; } = new EfrsbMessage();
    }
    class EfrsbDemandItem
    {
        public Guid Id { get; set; }
        public Guid ManagerProcedureId { get; set; }
        public Guid? ItemId { get; set; }
        public MessageType MessageType { get; set; }
        public DateTime DateNeedOccurrence { get; set; }
        public DateTime DateEstimated { get; set; }
    }
}
