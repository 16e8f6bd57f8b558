/*
 * Six plain data classes, each with a Guid Id and a Guid RecordId plus nullable Guid references
 * and one or two flag or counter properties. They contain no logic or validation. An unset Id or
 * RecordId is Guid.Empty, unset nullable references are null, and flags default to false.
 */
using System;

namespace Contacts
{
    /// <summary>
    /// Holds six optional Guid references and an IsActive flag; nothing here enforces which of them
    /// are set together.
    /// </summary>
    internal class RecordLinks
    {
        public Guid Id { get; set; }
        public Guid RecordId { get; set; }
        public Guid? ParentId { get; set; }
        public Guid? RootId { get; set; }
        public Guid? PreviousId { get; set; }
        public Guid? OriginId { get; set; }
        public Guid? SourceId { get; set; }
        public Guid? TargetId { get; set; }
        public bool IsActive { get; set; }
    }

    internal class RecordReference
    {
        public Guid Id { get; set; }
        public Guid RecordId { get; set; }
        public string Title { get; set; }
    }

    internal class RecordStatus
    {
        public Guid Id { get; set; }
        public Guid RecordId { get; set; }
        public Guid? StatusId { get; set; }
        public Guid? TargetId { get; set; }
        public Guid? ReferenceId { get; set; }
        public bool IsLocked { get; set; }
    }

    /// <summary>
    /// Revision defaults to 0 and is not changed by anything in this class.
    /// </summary>
    internal class RecordAudit
    {
        public Guid Id { get; set; }
        public Guid RecordId { get; set; }
        public Guid? ApprovedById { get; set; }
        public bool IsApproved { get; set; }
        public int Revision { get; set; }
    }

    /// <summary>
    /// Its four optional links and IsRecurring are independent properties with no ordering rules
    /// among them.
    /// </summary>
    internal class RecordSchedule
    {
        public Guid Id { get; set; }
        public Guid RecordId { get; set; }
        public Guid? PreviousId { get; set; }
        public Guid? CurrentId { get; set; }
        public Guid? NextId { get; set; }
        public Guid? FallbackId { get; set; }
        public bool IsRecurring { get; set; }
    }

    internal class RecordOwnership
    {
        public Guid Id { get; set; }
        public Guid RecordId { get; set; }
        public Guid? OwnerGroupId { get; set; }
        public Guid? DelegateGroupId { get; set; }
    }
}
