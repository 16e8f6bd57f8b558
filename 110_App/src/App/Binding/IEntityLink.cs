/*
 * Declares the binding contracts: small interfaces that expose record, contact, address, job and
 * text fields as properties, plus the RecordKind enum. The types refer to each other. IEntityLink
 * joins two IKeyedValue ends, ISettingsNode looks up IRecordView instances through a details
 * provider, IKindProvider reports a RecordKind, and IGroupedItems holds INameInfo items. Members
 * with only a getter let consumers read a value but not replace it. Members with a setter let a
 * binder write values back.
 */
namespace App.Binding {
    using System;
    using System.Collections.Generic;
    
    
    public interface IEntityLink {
        
        global::App.Controls.IKeyedValue Source { get; }
        
        global::App.Controls.IKeyedValue Target { get; }
    }
    
    public interface IRecordInfo {
        
        string Title { get; }
        
        /// <summary>
        /// Nullable, so "no priority" stays distinct from a priority of 0.
        /// </summary>
        int? Priority { get; }
        
        object Payload { get; }
        
        bool IsActive { get; }
    }
    
    public interface ITypeProvider {
        
        global::App.Adapters2.IPartyRecord ResolvedType { get; }
    }
    
    public interface IContactDetails {
        
        string Email { get; set; }
        
        string Phone { get; set; }
        
        string Fax { get; set; }
    }
    
    /// <summary>
    /// Members start at 1, so default(RecordKind), the value of an unassigned field, is 0 and
    /// matches no named member.
    /// </summary>
    public enum RecordKind {
        
        Primary = 1,
        
        Secondary = 2,
        
        Tertiary = 3,
    }
    
    public interface IKindProvider {
        
        RecordKind Kind { get; }
    }
    
    public interface IGroupedItems {
        
        string GroupName { get; }
        
        /// <summary>
        /// The property has no setter, but the IList it returns is mutable, so callers can add or
        /// remove items without replacing the list.
        /// </summary>
        global::System.Collections.Generic.IList<INameInfo> Items { get; }
    }
    
    public interface IPersonRecord {
        
        string Surname { get; set; }
        
        string GivenName { get; set; }
        
        string MiddleName { get; set; }
        
        DateTime? BirthDate { get; set; }
    }
    
    public interface IPostalAddress {
        
        string Street { get; set; }
        
        string City { get; set; }
        
        string Region { get; set; }
    }
    
    public interface ISettingsNode {
        
        IRecordView Lookup(global::App.Formats.IDetailsProvider provider);
        
        IRecordView Current { get; set; }
        
        /// <summary>
        /// A non-generic IList, so elements come back as object and must be cast before use.
        /// </summary>
        global::System.Collections.IList Children { get; }
    }
    
    public interface IJobState {
        
        string Label { get; set; }
        
        /// <summary>
        /// A class implementing both IJobState and ITextFields satisfies both Notes members with
        /// one public property, unless it implements one of them explicitly.
        /// </summary>
        string Notes { get; set; }
        
        global::App.Controls.ProcessStatus Status { get; set; }
        
        bool IsLocked { get; set; }
        
        void Reset();
    }
    
    public interface IMeetingInfo {
        
        string Caption { get; set; }
        
        DateTime? Deadline { get; set; }
    }
    
    public interface ITimestamps {
        
        /// <summary>
        /// Not nullable, unlike BirthDate and Deadline, so an unset value reads as
        /// DateTime.MinValue rather than null.
        /// </summary>
        DateTime CreatedAt { get; set; }
        
        string Code { get; set; }
    }
    
    public interface IAnnotation {
        
        string Comment { get; set; }
    }
    
    public interface ILabelPair {
        
        string FirstLabel { get; }
        
        string SecondLabel { get; }
    }
    
    public interface ITextFields {
        
        string Header { get; set; }
        
        string Footer { get; set; }
        
        string Subtitle { get; set; }
        
        string Remarks { get; set; }
        
        string Notes { get; set; }
    }
    
    public interface IMarkable {
        
        string Marker { get; set; }
    }
    
    public interface IFlagHolder2 {
        
        bool IsFlagged { get; set; }
    }
    
    public interface IStatusPair {
        
        bool IsApproved { get; }
        
        string ApprovalNote { get; }
    }
    
    public interface IRangeHolder {
        
        int? MinValue { get; }
        
        /// <summary>
        /// A bool? has three states: true, false and null for not set.
        /// </summary>
        bool? Enabled { get; }
        
        global::App.Lists.ControlAction Owner { get; }
    }
}
