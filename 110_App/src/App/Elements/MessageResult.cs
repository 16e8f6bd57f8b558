/*
 * Plain data holders for the debtor-procedure calls. MessageResult and DetailResult extend
 * LicenseOptions with one extra string each, and ApiClient fills and returns them. CallInput is a
 * bag of request values kept behind Get/Set method pairs, which ApiClient.BuildDetails reads. The
 * remaining types are DataContract records whose private fields are reached through properties
 * marked DataMember, so a DataContractSerializer reads and writes the properties rather than the
 * fields. No setter checks or copies its value, so nulls pass through, and a list given to a
 * property is the same object the caller holds.
 */
using System;
using System.Collections.Generic;

namespace App.Elements
{
    /// <summary>
    /// Returned by ApiClient.QueryOne and PostPair on top of the Enabled, Label and Mode they set.
    /// QueryOne copies Message from the server only on success, so it stays null on every failure
    /// path. PostPair never sets it.
    /// </summary>
    public class MessageResult : Licensing.LicenseOptions
    {
        private string message;

        public string Message {
            get {
                return message;
            }
            set {
                message = value;
            }
        }
    }
}

namespace App.Elements
{
    /// <summary>
    /// Returned by ApiClient.SubmitRequest. Reference is copied from the response only when Success
    /// is true, so a failed or thrown call leaves it null.
    /// </summary>
    public class DetailResult : Licensing.LicenseOptions
    {
        private string reference;

        public string Reference {
            get {
                return reference;
            }
            set {
                reference = value;
            }
        }
    }
}

namespace DebtorProcedures
{
    /// <summary>
    /// Request values that ApiClient.BuildDetails copies into SubmissionDetails fields with
    /// different names: endpoint to NameAlternate, token to Name, sessionId to Email, userId to
    /// Phone, region to PhoneAlternate and tenantId to EmailAlternate. That pairing is kept in
    /// BuildDetails, not here.
    /// </summary>
    public class CallInput
    {
        /// <summary>
        /// Translated by ApiClient.MapKind. Ascending, Descending and Unsorted each select a named
        /// submission kind, and any other value falls back to that enum's default.
        /// </summary>
        private SortOrder kind;

        /// <summary>
        /// Sent as SubmissionDetails.Name. It is separate from the token that SubmitRequest reads
        /// from disk and passes to the client as its own argument.
        /// </summary>
        private string token;

        private string endpoint;

        private string sessionId;

        private string tenantId;

        private string userId;

        private string region;

        public SortOrder GetKind() {
            return kind;
        }

        public void SetKind(SortOrder value) {
            kind = value;
        }

        public string GetToken() {
            return token;
        }

        public void SetToken(string value) {
            token = value;
        }

        public string GetEndpoint() {
            return endpoint;
        }

        public void SetEndpoint(string value) {
            endpoint = value;
        }

        public string GetSessionId() {
            return sessionId;
        }

        public void SetSessionId(string value) {
            sessionId = value;
        }

        public string GetTenantId() {
            return tenantId;
        }

        public void SetTenantId(string value) {
            tenantId = value;
        }

        public string GetUserId() {
            return userId;
        }

        public void SetUserId(string value) {
            userId = value;
        }

        public string GetRegion() {
            return region;
        }

        public void SetRegion(string value) {
            region = value;
        }
    }
}

namespace DebtorProcedures
{

    /// <summary>
    /// Flag-and-counter record in which only the three properties are data members. RetryCount
    /// accepts any int, including negatives, because the setter does no check.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class RetryPolicy
    {
        private bool isEnabled;

        private bool isActive;

        private int retryCount;

        public void Reset() {
        }

        [System.Runtime.Serialization.DataMember]
        public bool IsEnabled {
            get {
                return isEnabled;
            }
            set {
                isEnabled = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public bool IsActive {
            get {
                return isActive;
            }
            set {
                isActive = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public int RetryCount {
            get {
                return retryCount;
            }
            set {
                retryCount = value;
            }
        }
    }
}

namespace DebtorProcedures
{

    [System.Runtime.Serialization.DataContract]
    public class SessionRecord
    {

        /// <summary>
        /// Set to local time when the object is built with new. DataContractSerializer does not run
        /// field initializers when it deserializes, so a read-back record has the stored value, or
        /// DateTime.MinValue if the data lacks this member.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        public System.DateTime CreatedAt = System.DateTime.Now;

        /// <summary>
        /// Evaluated on every construction with new, so each new SessionRecord calls
        /// LicenseManager.GetLicenseInfo(), and an exception from that call escapes the
        /// constructor. Like CreatedAt, it is not recomputed on deserialization.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        public int Revision = Licensing.LicenseManager.GetLicenseInfo().Version;

        private Address2 owner;

        private ProcedureRecord profile;

        /// <summary>
        /// Starts as null and holds whatever list is assigned, so readers must check for null
        /// before enumerating, and later changes by the caller show through.
        /// </summary>
        private System.Collections.Generic.List<ClaimBatch> history;

        /// <summary>
        /// Unlike CreatedAt it has no initializer, so it stays at DateTime.MinValue until something
        /// assigns it.
        /// </summary>
        private System.DateTime updatedAt;

        public void Reset() {
        }

        [System.Runtime.Serialization.DataMember]
        public Address2 Owner {
            get {
                return owner;
            }
            set {
                owner = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public ProcedureRecord Profile {
            get {
                return profile;
            }
            set {
                profile = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public System.Collections.Generic.List<ClaimBatch> History {
            get {
                return history;
            }
            set {
                history = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public System.DateTime UpdatedAt {
            get {
                return updatedAt;
            }
            set {
                updatedAt = value;
            }
        }
    }
}

namespace DebtorProcedures
{
    /// <summary>
    /// Flat record of descriptive strings, a ClaimBatch list and an archived flag. Every property
    /// is a DataMember and none validates, so any string may be null and IsArchived is false unless
    /// set.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class ItemRecord
    {
        private string title;

        private string subtitle;

        private string summary;

        private string description;

        private string category;

        private string tag;

        private string reference;

        private string note;

        /// <summary>
        /// Null until assigned. The setter keeps the caller's list itself rather than a copy.
        /// </summary>
        private System.Collections.Generic.List<ClaimBatch> items;

        private string remarks;

        private string owner;

        private string contact;

        private string location;

        private string region;

        private string zone;

        private string channel;

        private string source;

        private bool isArchived;

        public void Reset() {
        }

        [System.Runtime.Serialization.DataMember]
        public string Title {
            get {
                return title;
            }
            set {
                title = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Subtitle {
            get {
                return subtitle;
            }
            set {
                subtitle = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Summary {
            get {
                return summary;
            }
            set {
                summary = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Description {
            get {
                return description;
            }
            set {
                description = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Category {
            get {
                return category;
            }
            set {
                category = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Tag {
            get {
                return tag;
            }
            set {
                tag = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Reference {
            get {
                return reference;
            }
            set {
                reference = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Note {
            get {
                return note;
            }
            set {
                note = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public System.Collections.Generic.List<ClaimBatch> Items {
            get {
                return items;
            }
            set {
                items = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Remarks {
            get {
                return remarks;
            }
            set {
                remarks = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Owner {
            get {
                return owner;
            }
            set {
                owner = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Contact {
            get {
                return contact;
            }
            set {
                contact = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Location {
            get {
                return location;
            }
            set {
                location = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Region {
            get {
                return region;
            }
            set {
                region = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Zone {
            get {
                return zone;
            }
            set {
                zone = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Channel {
            get {
                return channel;
            }
            set {
                channel = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Source {
            get {
                return source;
            }
            set {
                source = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public bool IsArchived {
            get {
                return isArchived;
            }
            set {
                isArchived = value;
            }
        }
    }
}

namespace DebtorProcedures
{
    /// <summary>
    /// Pairs a key and value with a label, an Address2 and a ProcedureRecord. Both nested objects
    /// are null until assigned and are serialized as nested contracts.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class KeyValueRecord
    {
        private string key;

        private string value;

        private string label;

        private Address2 detail;

        private ProcedureRecord meta;

        public void Reset() {
        }

        [System.Runtime.Serialization.DataMember]
        public string Key {
            get {
                return key;
            }
            set {
                key = value;
            }
        }

        /// <summary>
        /// The field shares its name with the setter's implicit parameter, so this.value is needed
        /// to reach the field. A bare value in the setter would only assign the parameter to
        /// itself.
        /// </summary>
        [System.Runtime.Serialization.DataMember]
        public string Value {
            get {
                return this.value;
            }
            set {
                this.value = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Label {
            get {
                return label;
            }
            set {
                label = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public Address2 Detail {
            get {
                return detail;
            }
            set {
                detail = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public ProcedureRecord Meta {
            get {
                return meta;
            }
            set {
                meta = value;
            }
        }
    }
}

namespace DebtorProcedures
{

    /// <summary>
    /// Three address parts serialized separately. Nothing here joins or checks them, so any part
    /// may be null or empty.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class Address2
    {
        private string line1;

        private string line2;

        private string city;

        public void Reset() {
        }

        [System.Runtime.Serialization.DataMember]
        public string Line1 {
            get {
                return line1;
            }
            set {
                line1 = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Line2 {
            get {
                return line2;
            }
            set {
                line2 = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string City {
            get {
                return city;
            }
            set {
                city = value;
            }
        }
    }
}

namespace DebtorProcedures
{
    /// <summary>
    /// Identifier and body pair. Both are free strings with no check for null or format.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class Note
    {
        private string identifier;

        private string body;

        public void Reset() {
        }

        [System.Runtime.Serialization.DataMember]
        public string Identifier {
            get {
                return identifier;
            }
            set {
                identifier = value;
            }
        }

        [System.Runtime.Serialization.DataMember]
        public string Body {
            get {
                return body;
            }
            set {
                body = value;
            }
        }
    }
}
