/*
 * Participant models for meeting notifications and for grouping members by role. NotifyMember
 * holds a member's names, status, address and passport, and MemberAddress can render itself as a
 * single line of text. SortedMembers splits CreditorMember objects into creditors,
 * representatives, the СРО entry, the Росреестр entry and others. SortedNotifyMembers carries the
 * same groups plus a court entry as lightweight id-and-checked pairs. The two IDefaultSerializable
 * types supply a DefaultWriteObject and a CompareTo that only ever returns 0 or -1.
 */
using Newtonsoft.Json;
using System;
using System.Linq;

namespace OBVEVO.Domain.CreditorMeetings.Member
{    
    public class NotifyMember
    {
        [JsonProperty("id")]
        public Guid? Id { get; set; }
        [JsonProperty("наименованиеУчастника")]
        public string FullName { get; set; } = string.Empty;
        
        [JsonProperty("краткоеНаименованиеУчастника")]
        public string ShortName { get; set; } = string.Empty;
        
        [JsonProperty("статус")]
        public string Status { get; set; } = string.Empty;
        
        [JsonProperty("адрес")]
        public MemberAddress Address { get; set; } = new MemberAddress();
        
        /// <summary>
        /// Starts as an empty MemberPassport; the key is left out when serializing only if this is
        /// set to null.
        /// </summary>
        [JsonProperty("паспортныеДанные", NullValueHandling = NullValueHandling.Ignore)]
        public MemberPassport Passport { get; set; } = new MemberPassport();

        [JsonProperty("выбран")]
        public bool IsChecked { get; set; }
    }
    public class MemberAddress
    {
        /// <summary>
        /// Builds the address from its non-empty parts in a fixed order: index, subject, area,
        /// city, street, house, building, Housing, joined with ", ". Null AddressField objects and
        /// empty Text values are skipped. For example, Index "123456", City.Text "Town" and House
        /// "5" with the rest empty give "123456, Town, 5".
        /// </summary>
        public override string ToString()
        {
            var memberList = new System.Collections.Generic.List<string>();
            if (!string.IsNullOrEmpty(Index))
            {
                memberList.Add(Index);
            }
            if (this.Subject != null && !string.IsNullOrEmpty(Subject.Text))
            {
                memberList.Add(Subject.Text);
            }
            if (this.Area != null && !string.IsNullOrEmpty(Area.Text))
            {
                memberList.Add(Area.Text);
            }
            if (this.City != null && !string.IsNullOrEmpty(City.Text))
            {
                memberList.Add(City.Text);
            }
            if (this.Street != null && !string.IsNullOrEmpty(Street.Text))
            {
                memberList.Add(Street.Text);
            }
            if (!string.IsNullOrEmpty(House))
            {
                memberList.Add(House);
            }
            if (!string.IsNullOrEmpty(Building))
            {
                memberList.Add(Building);
            }
            if (!string.IsNullOrEmpty(Housing))
            {
                memberList.Add(Housing);
            }
            // When no part was filled in, the free-form AddressString is returned unchanged, which
            // may be empty or null.
            if(!memberList.Any())
            {
                return this.AddressString;
            }

            return string.Join(", ", memberList);
        }
        [JsonProperty("индекс")]
        public string Index { get; set; } = string.Empty;
        
        [JsonProperty("субъект")]
        public AddressField Subject { get; set; } = new AddressField();

        [JsonProperty("район")]
        public AddressField Area { get; set; } = new AddressField();

        [JsonProperty("город")]
        public AddressField City { get; set; } = new AddressField();

        [JsonProperty("улица")]
        public AddressField Street { get; set; } = new AddressField();
        
        [JsonProperty("дом")]
        public string House { get; set; } = string.Empty;

        [JsonProperty("корпус")]
        public string Building { get; set; } = string.Empty;

        [JsonProperty("квартира")]
        public string Housing { get; set; } = string.Empty;

        [JsonProperty("полныйАдрес")]
        public string AddressString { get; set; } = string.Empty;
    }
    public class AddressField
    {
        [JsonProperty("text")]
        public string Text { get; set; } = string.Empty;

        [JsonProperty("id")]
        public string Id { get; set; } = string.Empty;
    }
    public class MemberPassport
    {
        [JsonProperty("серия")]
        public string Serial { get; set; } = string.Empty;
        
        [JsonProperty("номер")]
        public string Number { get; set; } = string.Empty;
        
        [JsonProperty("выдан")]
        public string GivenBy { get; set; } = string.Empty;
        
        [JsonProperty("дата")]
        public string GivenDate { get; set; } = string.Empty;

        [JsonProperty("кодПодразделения")]
        public string GivenCode { get; set; } = string.Empty;
    }
    public class RepresentativeMember : NotifyMember
    {
        [JsonProperty("реквизитыДокумента")]
        public string Document { get; set; }
        [JsonProperty("физЛицо")]
        public bool IsPerson { get; set; } = true;
    }
    public class CreditorMemberDefaultSerializable : CreditorMember, Converters.IDefaultSerializable, IComparable
    {
        /// <summary>
        /// Returns a new empty object on every read, so two reads never give the same instance.
        /// </summary>
        [JsonIgnore]
        public object DefaultWriteObject { get { return new object(); } }

        /// <summary>
        /// Works as an equality check, not an ordering, because the result is only 0 or -1. It
        /// returns 0 when Equals holds and -1 when obj is not a CreditorMemberDefaultSerializable,
        /// null included.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (this.Equals(obj))
            {
                return 0;
            }
            if (!(obj is CreditorMemberDefaultSerializable m))
            {
                return -1;
            }
            // Two members without an Id count as the same regardless of their names. If either has
            // an Id, the Ids themselves are never compared and only FullName and ShortName decide,
            // so Ids A and B with matching names still give 0.
            if (!m.Id.HasValue && !Id.HasValue)
            {
                return 0;
            }
            if (m.FullName != FullName || m.ShortName != ShortName)
            {
                return -1;
            }
            return 0;
        }
    }
    public class ShortNotifyMember
    {
        [JsonProperty("id")]
        public Guid? Id { get; set; }

        [JsonProperty("выбран")]
        public bool IsChecked { get; set; }
    }
    public class SortedMembers
    {
        [JsonProperty("кредиторы")]
        public CreditorMember[] Creditors { get; set; }
        [JsonProperty("представители")]
        public CreditorMember[] Representatives { get; set; }

        [JsonProperty("СРО")]
        [JsonConverter(typeof(Converters.EmptyObjToDefaultObjectConverter<CreditorMemberDefaultSerializable>))]
        public CreditorMemberDefaultSerializable SRO { get; set; }

        [JsonProperty("Росреестр")]
        [JsonConverter(typeof(Converters.EmptyObjToDefaultObjectConverter<CreditorMemberDefaultSerializable>))]
        public CreditorMemberDefaultSerializable Rosreestr { get; set; }

        [JsonProperty("иные")]
        public CreditorMember[] AnyMembers { get; set; }

        /// <summary>
        /// Excluded from JSON in both directions, so it exists only in memory.
        /// </summary>
        [JsonIgnore]
        public CreditorMember[] CommCreditorsWithoutVote { get; set; }
        
        /// <summary>
        /// True when any of these four groups is non-null, even if the arrays are empty; AnyMembers
        /// and CommCreditorsWithoutVote are not consulted.
        /// </summary>
        [JsonIgnore]
        public bool HasCreditors => Creditors != null || Representatives != null || SRO != null || Rosreestr != null;
    }
    public class SortedNotifyMembers : Converters.IDefaultSerializable, IComparable
    {
        [JsonProperty("кредиторы")]
        public ShortNotifyMember[] Creditors { get; set; }
        [JsonProperty("представители")]
        public ShortNotifyMember[] Representatives { get; set; }

        [JsonProperty("СРО")]
        public ShortNotifyMember SRO { get; set; }

        [JsonProperty("суд")]
        public ShortNotifyMember Court { get; set; }

        [JsonProperty("Росреестр")]
        public ShortNotifyMember Rosreestr { get; set; }

        [JsonProperty("иные")]
        public NotifyMember[] AnyMembers { get; set; }

        /// <summary>
        /// Returns a new empty object array on every read.
        /// </summary>
        [JsonIgnore]
        public object DefaultWriteObject { get { return new object[] { }; } }

        /// <summary>
        /// Like the creditor version, it yields only 0 or -1. It returns 0 when Equals holds or
        /// when every group is the same reference as in obj.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (this.Equals(obj))
            {
                return 0;
            }
            if (!(obj is SortedNotifyMembers m))
            {
                return -1;
            }
            // These != checks on arrays and on ShortNotifyMember and NotifyMember, which declare
            // no operator overloads, compare references. Two instances holding separately built
            // arrays with identical contents therefore still give -1.
            if (Creditors != m.Creditors || Representatives != m.Representatives || SRO != m.SRO || Court != m.Court || Rosreestr != m.Rosreestr || AnyMembers != m.AnyMembers)
            {
                return -1;
            }
            return 0;
        }
    }
}
