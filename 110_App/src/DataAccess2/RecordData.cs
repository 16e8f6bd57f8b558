/*
 * Holds plain data records with no behaviour of their own. RecordData is a public, mutable record
 * made of many optional dates, identifiers, numbers and text fields. ItemClaim is an internal
 * holder whose three auto-properties each carry a MapToField name. AccountRecord is an internal
 * account holder. Every property reads and writes its own storage directly, so nothing is
 * validated, normalized or cross-checked on assignment. The types share no state and need no call
 * order, and each instance is filled and read on its own by its callers.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
using GARTARO.DBHelpers;
using System.Data.Common;
using System.Windows.Forms;
using GARTARO.Settings;
using System.Collections.Concurrent;
using Newtonsoft.Json;
using System.Data.SqlClient;
using GARTARO.EFRSB.DB;
using System.Security.Cryptography;
using Mvp.Xml.Common.Xsl;
namespace DataAccess2
{
    /// <summary>
    /// Mutable record whose backing fields set the starting state of a new instance. Guid ids start
    /// as Guid.Empty, nullable dates and ids start as null, and short and decimal numbers start at
    /// 0. Strings start as null or as string.Empty, depending on the field. To tell whether a plain
    /// id is unset, compare it with Guid.Empty; for a date or optional id, check HasValue.
    /// </summary>
    public class RecordData
    {

        #region Простые атрибуты
        /// <summary>
        /// Non-nullable id, so a new record reports Guid.Empty here until a value is assigned.
        /// Guid.Empty is the only way to tell this id is unset, unlike the Nullable&lt;Guid&gt;
        /// fields further down.
        /// </summary>
        private Guid recordId = Guid.Empty;

        private Guid ownerId = Guid.Empty;

        private Guid parentId = Guid.Empty;

        /// <summary>
        /// Nullable date, where null means no timestamp was set. HasValue tells this apart from
        /// DateTime.MinValue, which a plain DateTime field would hold by default.
        /// </summary>
        private Nullable<DateTime> createdAt = null;

        /// <summary>
        /// Left null by default, unlike subject, detail, type and kind, which start as
        /// string.Empty. Code that calls string methods on this value has to handle null first.
        /// </summary>
        private string createdBy;

        private string modifiedBy;

        private string title;

        private string description;

        private Nullable<DateTime> startDate = null;

        private Nullable<DateTime> endDate = null;

        private Nullable<DateTime> reviewDate = null;

        private Nullable<DateTime> approvedDate = null;

        /// <summary>
        /// Numeric code stored as a 16-bit short, so it ranges from -32768 to 32767. A new record
        /// reports 0 until it is assigned.
        /// </summary>
        private short status;

        /// <summary>
        /// Starts as string.Empty, so Subject on a new record returns an empty string rather than
        /// null. Assigning null through the setter still stores null, because the setter does not
        /// check the value.
        /// </summary>
        private string subject = string.Empty;

        private short priority;

        private string detail = string.Empty;

        private string type = string.Empty;

        private Nullable<DateTime> dueDate = null;

        private short category;

        private Nullable<DateTime> closedDate = null;

        private Nullable<DateTime> archivedDate = null;

        private string kind = string.Empty;

        private Nullable<DateTime> submittedDate = null;

        private Nullable<DateTime> scheduledDate = null;

        /// <summary>
        /// Optional identifier where null means no link at all. That is a different state from
        /// holding Guid.Empty, and both can be stored.
        /// </summary>
        private Nullable<Guid> linkedId = null;

        private string reference;

        private Nullable<Guid> groupId = null;

        private Nullable<Guid> managerId = null;

        private string notes;

        private Nullable<Guid> sourceId = null;

        private string code;

        private string label;

        private string region;

        private Nullable<DateTime> expiryDate = null;

        private Nullable<Guid> targetId = null;

        private string tag;

        private string summary;

        /// <summary>
        /// Decimal that starts at 0 and cannot be null, so a reader cannot tell a zero amount from
        /// one that was never set. Decimal keeps base-10 fractions such as 0.1 exact.
        /// </summary>
        private decimal amount;

        private Nullable<DateTime> paidDate = null;

        private string comment;

        private string address;

        private Nullable<DateTime> releaseDate = null;

        private string email;

        private string phone;

        private string city;

        private string country;

        private string postalCode;

        /// <summary>
        /// Optional count where null means not given and 0 is a real quantity. It is an int, so
        /// values above 2147483647 cannot be stored.
        /// </summary>
        private Nullable<int> quantity = null;

        private Nullable<DateTime> renewalDate = null;

        private Nullable<DateTime> lastSeenDate = null;

        /// <summary>
        /// Starts as Guid.Empty like recordId, ownerId and parentId, so Guid.Empty again marks the
        /// value as unset.
        /// </summary>
        private Guid sessionId = Guid.Empty;

        private string nickname;

        private string website;

        private Nullable<DateTime> startedAt = null;

        private Nullable<DateTime> finishedAt = null;

        private string url;

        private string source;

        #endregion

        #region Простые свойства
        /// <summary>
        /// Each property in this region passes straight through to its field, with no checks,
        /// events or conversions. Reading returns exactly what was last written, or the field's
        /// initial value if nothing was written.
        /// </summary>
        public Guid RecordId
        {
            get
            {
                return recordId;
            }

            set
            {
                recordId = value;
            }
        }

        public Guid OwnerId
        {
            get
            {
                return ownerId;
            }

            set
            {
                ownerId = value;
            }
        }

        public Guid ParentId
        {
            get
            {
                return parentId;
            }

            set
            {
                parentId = value;
            }
        }

        public Nullable<DateTime> CreatedAt
        {
            get
            {
                return createdAt;
            }

            set
            {
                createdAt = value;
            }
        }

        public string CreatedBy
        {
            get
            {
                return createdBy;
            }

            set
            {
                createdBy = value;
            }
        }

        public string ModifiedBy
        {
            get
            {
                return modifiedBy;
            }

            set
            {
                modifiedBy = value;
            }
        }

        public string Title
        {
            get
            {
                return title;
            }

            set
            {
                title = value;
            }
        }

        public string Description
        {
            get
            {
                return description;
            }

            set
            {
                description = value;
            }
        }

        public Nullable<DateTime> StartDate
        {
            get
            {
                return startDate;
            }

            set
            {
                startDate = value;
            }
        }

        public Nullable<DateTime> EndDate
        {
            get
            {
                return endDate;
            }

            set
            {
                endDate = value;
            }
        }

        public Nullable<DateTime> ReviewDate
        {
            get
            {
                return reviewDate;
            }

            set
            {
                reviewDate = value;
            }
        }

        public Nullable<DateTime> ApprovedDate
        {
            get
            {
                return approvedDate;
            }

            set
            {
                approvedDate = value;
            }
        }

        public short Status
        {
            get
            {
                return status;
            }

            set
            {
                status = value;
            }
        }

        public string Subject
        {
            get
            {
                return subject;
            }

            set
            {
                subject = value;
            }
        }

        public short Priority
        {
            get
            {
                return priority;
            }

            set
            {
                priority = value;
            }
        }

        public string Detail
        {
            get
            {
                return detail;
            }

            set
            {
                detail = value;
            }
        }

        public string Type
        {
            get
            {
                return type;
            }

            set
            {
                type = value;
            }
        }

        public Nullable<DateTime> DueDate
        {
            get
            {
                return dueDate;
            }

            set
            {
                dueDate = value;
            }
        }

        public short Category
        {
            get
            {
                return category;
            }

            set
            {
                category = value;
            }
        }

        public Nullable<DateTime> ClosedDate
        {
            get
            {
                return closedDate;
            }

            set
            {
                closedDate = value;
            }
        }

        public Nullable<DateTime> ArchivedDate
        {
            get
            {
                return archivedDate;
            }

            set
            {
                archivedDate = value;
            }
        }

        public string Kind
        {
            get
            {
                return kind;
            }

            set
            {
                kind = value;
            }
        }

        public Nullable<DateTime> SubmittedDate
        {
            get
            {
                return submittedDate;
            }

            set
            {
                submittedDate = value;
            }
        }

        public Nullable<DateTime> ScheduledDate
        {
            get
            {
                return scheduledDate;
            }

            set
            {
                scheduledDate = value;
            }
        }

        public Nullable<Guid> LinkedId
        {
            get
            {
                return linkedId;
            }

            set
            {
                linkedId = value;
            }
        }

        public string Reference
        {
            get
            {
                return reference;
            }

            set
            {
                reference = value;
            }
        }

        public Nullable<Guid> GroupId
        {
            get
            {
                return groupId;
            }

            set
            {
                groupId = value;
            }
        }

        public Nullable<Guid> ManagerId
        {
            get
            {
                return managerId;
            }

            set
            {
                managerId = value;
            }
        }

        public string Notes
        {
            get
            {
                return notes;
            }

            set
            {
                notes = value;
            }
        }

        public Nullable<Guid> SourceId
        {
            get
            {
                return sourceId;
            }

            set
            {
                sourceId = value;
            }
        }

        public string Code
        {
            get
            {
                return code;
            }

            set
            {
                code = value;
            }
        }

        public string Label
        {
            get
            {
                return label;
            }

            set
            {
                label = value;
            }
        }

        public string Region
        {
            get
            {
                return region;
            }

            set
            {
                region = value;
            }
        }

        public Nullable<DateTime> ExpiryDate
        {
            get
            {
                return expiryDate;
            }

            set
            {
                expiryDate = value;
            }
        }

        public Nullable<Guid> TargetId
        {
            get
            {
                return targetId;
            }

            set
            {
                targetId = value;
            }
        }

        public string Tag
        {
            get
            {
                return tag;
            }

            set
            {
                tag = value;
            }
        }

        public string Summary
        {
            get
            {
                return summary;
            }

            set
            {
                summary = value;
            }
        }

        public decimal Amount
        {
            get
            {
                return amount;
            }

            set
            {
                amount = value;
            }
        }

        public Nullable<DateTime> PaidDate
        {
            get
            {
                return paidDate;
            }

            set
            {
                paidDate = value;
            }
        }

        public string Comment
        {
            get
            {
                return comment;
            }

            set
            {
                comment = value;
            }
        }

        public string Address
        {
            get
            {
                return address;
            }

            set
            {
                address = value;
            }
        }

        public Nullable<DateTime> ReleaseDate
        {
            get
            {
                return releaseDate;
            }

            set
            {
                releaseDate = value;
            }
        }

        public string Email
        {
            get
            {
                return email;
            }

            set
            {
                email = value;
            }
        }

        public string Phone
        {
            get
            {
                return phone;
            }

            set
            {
                phone = value;
            }
        }

        public string City
        {
            get
            {
                return city;
            }

            set
            {
                city = value;
            }
        }

        public string Country
        {
            get
            {
                return country;
            }

            set
            {
                country = value;
            }
        }

        public string PostalCode
        {
            get
            {
                return postalCode;
            }

            set
            {
                postalCode = value;
            }
        }

        public Nullable<int> Quantity
        {
            get
            {
                return quantity;
            }

            set
            {
                quantity = value;
            }
        }

        public Nullable<DateTime> RenewalDate
        {
            get
            {
                return renewalDate;
            }

            set
            {
                renewalDate = value;
            }
        }

        public Nullable<DateTime> LastSeenDate
        {
            get
            {
                return lastSeenDate;
            }

            set
            {
                lastSeenDate = value;
            }
        }

        public Guid SessionId
        {
            get
            {
                return sessionId;
            }

            set
            {
                sessionId = value;
            }
        }

        public string Nickname
        {
            get
            {
                return nickname;
            }

            set
            {
                nickname = value;
            }
        }

        public string Website
        {
            get
            {
                return website;
            }

            set
            {
                website = value;
            }
        }

        public Nullable<DateTime> StartedAt
        {
            get
            {
                return startedAt;
            }

            set
            {
                startedAt = value;
            }
        }

        public Nullable<DateTime> FinishedAt
        {
            get
            {
                return finishedAt;
            }

            set
            {
                finishedAt = value;
            }
        }

        public string Url
        {
            get
            {
                return url;
            }

            set
            {
                url = value;
            }
        }

        public string Source
        {
            get
            {
                return source;
            }

            set
            {
                source = value;
            }
        }

        /// <summary>
        /// Declared among the properties instead of with the other fields, but it works the same
        /// way: it starts false and is read and written directly through IsActive.
        /// </summary>
        private bool isActive = false;

        public bool IsActive
        {
            get
            {
                return isActive;
            }

            set
            {
                isActive = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Internal holder of three auto-properties. Each is tagged with MapToField carrying a
    /// lower-case, underscore-separated name that differs from the property name; for example,
    /// ItemId is paired with item_id. The properties start at their type defaults: Guid.Empty for
    /// ItemId and null for ClaimId and Json.
    /// </summary>
    internal class ItemClaim
    {
        #region Простые свойства

        [MapToField("item_id")]
        public Guid ItemId
        {
            get;
            set;
        }

        /// <summary>
        /// Nullable, so null records that there is no claim id. Null stays distinct from a stored
        /// Guid.Empty.
        /// </summary>
        [MapToField("claim_id")]
        public Nullable<Guid> ClaimId
        {
            get;
            set;
        }

        /// <summary>
        /// Kept as a raw string. Nothing in this class parses or checks it, so malformed or empty
        /// text is stored as given.
        /// </summary>
        [MapToField("json")]
        public String Json
        {
            get;
            set;
        }
        #endregion
    }

    /// <summary>
    /// Internal account record with explicit backing fields. Ids start as Guid.Empty, text fields
    /// start as null, isEnabled starts false and level starts at 0. As in RecordData, the setters
    /// store values unchecked, so a negative level or an empty name is accepted.
    /// </summary>
    internal class AccountRecord
    {
        #region Простые атрибуты
        private Guid accountId = Guid.Empty;

        private Guid subjectId = Guid.Empty;

        private string firstName;

        private string lastName;

        private string email;

        private string phone;

        private string city;

        /// <summary>
        /// The default is false, so an account stays disabled until IsEnabled is set to true.
        /// </summary>
        private bool isEnabled = false;

        /// <summary>
        /// Signed int, so negative values are accepted. A new account reports 0.
        /// </summary>
        private int level = 0;

        private string note;
        #endregion

        #region Простые свойства
        public Guid AccountId
        {
            get
            {
                return accountId;
            }

            set
            {
                accountId = value;
            }
        }

        public Guid SubjectId
        {
            get
            {
                return subjectId;
            }

            set
            {
                subjectId = value;
            }
        }

        public string FirstName
        {
            get
            {
                return firstName;
            }

            set
            {
                firstName = value;
            }
        }

        public string LastName
        {
            get
            {
                return lastName;
            }

            set
            {
                lastName = value;
            }
        }

        public string Email
        {
            get
            {
                return email;
            }

            set
            {
                email = value;
            }
        }

        public string Phone
        {
            get
            {
                return phone;
            }

            set
            {
                phone = value;
            }
        }

        public string City
        {
            get
            {
                return city;
            }

            set
            {
                city = value;
            }
        }

        public bool IsEnabled
        {
            get
            {
                return isEnabled;
            }

            set
            {
                isEnabled = value;
            }
        }

        public int Level
        {
            get
            {
                return level;
            }

            set
            {
                level = value;
            }
        }

        public string Note
        {
            get
            {
                return note;
            }

            set
            {
                note = value;
            }
        }
        #endregion
    }
}
